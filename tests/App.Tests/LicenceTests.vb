Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports IntelliLock.Licensing
Imports Licensing
Imports RenroVo.Selsario.Dashboard

Public Class LicenceTests

    <Fact>
    Public Sub StartWithNoLicenceShowsTheKeyAndClosesTheWindow()
        UseNoDatabase()
        ' Not ShowMain: nothing cancels the closing, so the refused licence check is free to close
        ' and dispose the window.
        Dim frm As New frmMain()
        Using dialogs As New Dialogs()
            frm.Show()
            ' The steps after the check still ran: the database was tried.
            Assert.StartsWith("Configuration Error: RenroVo is unable to connect", Assert.Single(dialogs.Texts))
        End Using
        Assert.True(frm.IsDisposed)
        ' No licence file is present, so validation reports it missing and keeps the message the
        ' about box shows.
        Assert.Equal(LicenseStatus.LicenseFileNotFound, IntelliLockLicense.ValidateLicense())
        Assert.Equal("Your license file could not be found.", clsIntelliLockLicense.mMessage)
        Dim box = Application.OpenForms.OfType(Of illAboutBox)().Single()
        ' The about box shows the hardware key built with these six flags.
        Assert.Equal(HardwareKey.Generate(True, False, True, True, True, False), box.txtHardwareKey.Text)
        Assert.Equal(clsIntelliLockLicense.mMessage, box.lblMessage.Text)
        ' Closed so the box does not stay among the open forms for later tests.
        CloseLicenceBox()
    End Sub

    <Fact>
    Public Sub HardwareKeyHasSixGroupsAndFollowsItsFlags()
        Dim key As String = HardwareKey.Generate(True, True, True, True, True, True)
        ' Six groups of four upper-case hex digits joined by dashes, and the same flags give the
        ' same key.
        Assert.Matches("^[0-9A-F]{4}(-[0-9A-F]{4}){5}$", key)
        Assert.Equal(key, HardwareKey.Generate(True, True, True, True, True, True))
        ' The first flag drives the second group.
        Dim withoutFirst As String = HardwareKey.Generate(False, True, True, True, True, True)
        ' Characters 5 to 8 are the second group, after the first group and its dash; removing
        ' them leaves the other five groups equal.
        Assert.NotEqual(key.Substring(5, 4), withoutFirst.Substring(5, 4))
        Assert.Equal(key.Remove(5, 4), withoutFirst.Remove(5, 4))
    End Sub

    <Fact>
    Public Sub HardwareMatchCountsMismatchedGroupsAgainstItsLimit()
        Dim machineKey As String = ProtectedLicenseProvider.BuildFingerprint(True, True, True, True, True, True, True)
        ' All six groups are asked to match and one mismatched group is allowed.
        Dim checker As New ProtectedLicenseProvider.LicenseChecker With {
            .MatchPart1 = True, .MatchPart2 = True, .MatchPart3 = True, .MatchPart4 = True, .MatchPart5 = True, .MatchPart6 = True,
            .AllowableMatches = 1}
        Dim matches = Function(key As String)
                          Dim a, b, c, d, e, f As Boolean
                          checker.LicenseKey = key
                          Return ProtectedLicenseProvider.ValidateFeatures(checker.AllowableMatches, checker, a, b, c, d, e, f)
                      End Function
        ' ZZZZ can never appear in a hex key, so oneOff differs in the first group only, and
        ' twoOff, which also replaces the dash and the second group, differs in the first two.
        Dim oneOff As String = "ZZZZ" & machineKey.Substring(4)
        Dim twoOff As String = "ZZZZ-ZZZZ" & machineKey.Substring(9)
        Assert.True(matches(machineKey))
        Assert.True(matches(oneOff))
        Assert.False(matches(twoOff))
        ' A group whose match is not asked for is not counted.
        checker.MatchPart1 = False
        ' With the first group not checked only the second counts, one mismatch, within the limit
        ' of 1.
        Assert.True(matches(twoOff))
    End Sub

    <Fact>
    Public Sub SignatureCheckRefusesBytesWithoutAValidSignature()
        Dim content As Byte() = Text.Encoding.UTF8.GetBytes("licence content")
        ' No key can be loaded here, so every licence is refused.
        Assert.False(ProtectedLicenseProvider.LicenseChecker.Validate(SignedLicence(content, New RSACryptoServiceProvider(1024))))
        Using rsa As New RSACryptoServiceProvider(1024)
            Dim data As New ProtectedLicenseProvider.LicenseData(1024)
            data.ImportParameters(rsa.ExportParameters(False))
            ' Data is shared, so it is reset in Finally to leave the no-key state for the other
            ' tests.
            ProtectedLicenseProvider.LicenseChecker.Data = data
            Try
                Dim signed As Byte() = SignedLicence(content, rsa)
                Assert.True(ProtectedLicenseProvider.LicenseChecker.Validate(signed))
                ' The last byte belongs to the content, which follows the signature, so flipping
                ' its low bit breaks the signature.
                signed(signed.Length - 1) = signed(signed.Length - 1) Xor CByte(1)
                Assert.False(ProtectedLicenseProvider.LicenseChecker.Validate(signed))
                ' The bare content has no length prefix or signature in front of it.
                Assert.False(ProtectedLicenseProvider.LicenseChecker.Validate(content))
            Finally
                ProtectedLicenseProvider.LicenseChecker.Data = Nothing
            End Try
        End Using
    End Sub

    ''' <summary>The signature's length, the signature, then the content.</summary>
    Private Shared Function SignedLicence(content As Byte(), rsa As RSACryptoServiceProvider) As Byte()
        Dim signature As Byte() = rsa.SignData(content, New MD5CryptoServiceProvider())
        ' BitConverter gives a 4-byte length; a 1024-bit key signs in 128 bytes, so the content
        ' starts at offset 132.
        Return BitConverter.GetBytes(signature.Length).Concat(signature).Concat(content).ToArray()
    End Function

End Class
