' Checks a license key against this machine's fingerprints, and loads and saves encrypted license
' documents across several stores. ValidateFeatures splits a 29-character fingerprint into six
' four-character groups at offsets 0, 5, 10, 15, 20 and 25, and counts mismatches in the groups
' whose MatchPart flag is set. While that count exceeds AllowableMatches, it retries with the
' alternate, legacy and fallback keys in turn. The loaders read from the HKCU registry, the
' assembly folder, ProgramData-style folders under My Documents and FAT32 fixed drives, and
' CommonApplicationData, keeping the document with the highest Revision. SaveLicense writes to the
' same places, and every load or save uses the shared key, IV and names.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.ComponentModel
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.ObjRef
Imports Microsoft.Win32
Imports System.Management
Imports System.Security.Cryptography


Namespace Licensing
Partial Class ProtectedLicenseProvider
    Inherits LicenseProvider

    ''' <summary>
    ''' Used with EncryptionIv by every LoadEncrypted and ToEncryptedString call here, so a document
    ''' saved under one key/IV pair can only be loaded under the same pair.
    ''' </summary>
    Friend Shared EncryptionKey As Byte()

    Friend Shared EncryptionIv As Byte()

    ''' <summary>
    ''' Default name for the registry subkey and license file, used whenever a caller passes no name
    ''' of its own.
    ''' </summary>
    Friend Shared HostName As String

    ''' <summary>
    ''' Second name, read and written only when the caller's Boolean flag is set.
    ''' </summary>
    Friend Shared ComputedIdentity As String


    ''' <summary>
    ''' Returns True when e minus the final mismatch count is not negative. The outputs u, q, r, s,
    ''' t and v report equality of groups 1 through 6, whatever the MatchPart flags say, and only
    ''' the first fingerprint sets them. LicenseKey needs at least 29 characters or Substring
    ''' throws. Example: with all MatchPart flags set, AllowableMatches 1, and a key differing in
    ''' groups 2 and 4, x is 2; 1 - 2 &lt; 0, so the alternate fingerprint is tried.
    ''' </summary>
    Friend Shared Function ValidateFeatures(ByVal e As Int32, ByVal p As LicenseChecker, ByRef q As Boolean, _
            ByRef r As Boolean, ByRef s As Boolean, ByRef t As Boolean, ByRef u As Boolean, _
            ByRef v As Boolean) As Boolean
        '	Compares the license key with keys generated for this machine. The key
        '	is valid if the number of mismatched components stays within the
        '	AllowableMatches setting and within e.
        Dim w As String

        '	Clear flags
        q = False
        r = False
        s = False
        t = False
        u = False
        v = False

        '	Generate a possible key, and keep count of # mismatches as x.
        w = BuildFingerprint(p.MatchPart2, p.MatchPart3, p.MatchPart4, p.MatchPart5, p.MatchPart1, p.MatchPart6, True)

        ' 29 is six four-character groups plus five separators; any other length goes straight to
        ' the False at the end.
        If w.Length = 29 Then

            Dim x As Integer = 0

            ' A mismatch counts only when the group's MatchPart flag is set, while the u flag
            ' below depends on equality alone.
            If p.MatchPart1 AndAlso p.LicenseKey.Substring(0, 4) <> w.Substring(0, 4) Then
                x += 1
            End If

            If p.LicenseKey.Substring(0, 4) = w.Substring(0, 4) Then
                u = True
            End If


            If p.MatchPart2 AndAlso p.LicenseKey.Substring(5, 4) <> w.Substring(5, 4) Then
                x += 1
            End If

            If p.LicenseKey.Substring(5, 4) = w.Substring(5, 4) Then
                q = True
            End If


            ' A group 3 mismatch is excused when ContainsMacHash accepts the key's group, and the
            ' same check also sets r.
            If p.MatchPart3 AndAlso p.LicenseKey.Substring(10, 4) <> w.Substring(10, 4) _
                    AndAlso Not ProtectedLicenseProvider.ContainsMacHash(p.LicenseKey.Substring(10, 4)) Then
                x += 1
            End If

            If p.LicenseKey.Substring(10, 4) = w.Substring(10, 4) Then
                r = True
            ElseIf ProtectedLicenseProvider.ContainsMacHash(p.LicenseKey.Substring(10, 4)) Then
                r = True
            End If


            If p.MatchPart4 AndAlso p.LicenseKey.Substring(15, 4) <> w.Substring(15, 4) Then
                x += 1
            End If

            If p.LicenseKey.Substring(15, 4) = w.Substring(15, 4) Then
                s = True
            End If


            ' Group 5 is likewise excused when ContainsAdapterKey accepts it.
            If p.MatchPart5 AndAlso p.LicenseKey.Substring(20, 4) <> w.Substring(20, 4) _
                    AndAlso Not ProtectedLicenseProvider.ContainsAdapterKey(p.LicenseKey.Substring(20, 4)) Then
                x += 1
            End If

            If p.LicenseKey.Substring(20, 4) = w.Substring(20, 4) Then
                t = True
            ElseIf ProtectedLicenseProvider.ContainsAdapterKey(p.LicenseKey.Substring(20, 4)) Then
                t = True
            End If


            If p.MatchPart6 AndAlso p.LicenseKey.Substring(25, 4) <> w.Substring(25, 4) Then
                x += 1
            End If

            If p.LicenseKey.Substring(25, 4) = w.Substring(25, 4) Then
                v = True
            End If


            ' Each later pass runs only while the count still exceeds AllowableMatches.
            If p.AllowableMatches - x < 0 Then

                w = BuildAlternateFingerprint(p.MatchPart2, p.MatchPart3, p.MatchPart4, p.MatchPart5, p.MatchPart1, p.MatchPart6, True)

                If w.Length = 29 Then

                    ' The alternate and legacy passes reset x and recount without the
                    ' ContainsMacHash or ContainsAdapterKey exemptions, and they leave the output
                    ' flags alone. If a pass's string is not 29 characters long, x keeps the
                    ' previous pass's count.
                    x = 0

                    If p.MatchPart1 AndAlso p.LicenseKey.Substring(0, 4) <> w.Substring(0, 4) Then
                        x += 1
                    End If


                    If p.MatchPart2 AndAlso p.LicenseKey.Substring(5, 4) <> w.Substring(5, 4) Then
                        x += 1
                    End If


                    If p.MatchPart3 AndAlso p.LicenseKey.Substring(10, 4) <> w.Substring(10, 4) Then
                        x += 1
                    End If


                    If p.MatchPart4 AndAlso p.LicenseKey.Substring(15, 4) <> w.Substring(15, 4) Then
                        x += 1
                    End If


                    If p.MatchPart5 AndAlso p.LicenseKey.Substring(20, 4) <> w.Substring(20, 4) Then
                        x += 1
                    End If


                    If p.MatchPart6 AndAlso p.LicenseKey.Substring(25, 4) <> w.Substring(25, 4) Then
                        x += 1
                    End If

                End If

                If p.AllowableMatches - x < 0 Then

                    w = BuildLegacyFingerprint(p.MatchPart2, p.MatchPart3, p.MatchPart4, p.MatchPart5, p.MatchPart1, p.MatchPart6, True)

                    If w.Length = 29 Then

                        x = 0

                        If p.MatchPart1 AndAlso p.LicenseKey.Substring(0, 4) <> w.Substring(0, 4) Then
                            x += 1
                        End If


                        If p.MatchPart2 AndAlso p.LicenseKey.Substring(5, 4) <> w.Substring(5, 4) Then
                            x += 1
                        End If


                        If p.MatchPart3 AndAlso p.LicenseKey.Substring(10, 4) <> w.Substring(10, 4) Then
                            x += 1
                        End If


                        If p.MatchPart4 AndAlso p.LicenseKey.Substring(15, 4) <> w.Substring(15, 4) Then
                            x += 1
                        End If


                        If p.MatchPart5 AndAlso p.LicenseKey.Substring(20, 4) <> w.Substring(20, 4) Then
                            x += 1
                        End If


                        If p.MatchPart6 AndAlso p.LicenseKey.Substring(25, 4) <> w.Substring(25, 4) Then
                            x += 1
                        End If


                    End If

                    If p.AllowableMatches - x < 0 Then

                        ' Last resort: x becomes 0 only when the whole key equals
                        ' BuildFallbackKey's result and that result is not the one excluded
                        ' literal.
                        w = BuildFallbackKey()

                        If p.LicenseKey = w AndAlso w <> "44DA-5EC4-BBDA-46DB-15000000000000" Then
                            x = 0
                        End If

                    End If

                End If

            End If

            ' The final test uses e, not AllowableMatches, so a count the retries could not bring
            ' within AllowableMatches still passes when e allows it.
            If e - x < 0 Then
                Return False
            End If

        Else
            Return False
        End If

        Return True

    End Function


    ''' <summary>
    ''' The ComputedIdentity entry is read first when q is set. Because replacement needs a strictly
    ''' higher Revision, a tie keeps that first document.
    ''' </summary>
    Friend Shared Sub LoadFromRegistry(ByRef e As LicenseDocument, ByVal p As String, ByVal q As Boolean)

        If q Then ProtectedLicenseProvider.ReadRegistryLicense(e, p, ProtectedLicenseProvider.ComputedIdentity)
        ProtectedLicenseProvider.ReadRegistryLicense(e, p, ProtectedLicenseProvider.HostName)

    End Sub

    ''' <summary>
    ''' Opens HKCU at prefix &amp; name &amp; "\key". With no prefix it tries CachedValue01 and then
    ''' CachedValue03. Value "s" is decrypted into a new document. Any exception is swallowed and
    ''' leaves e unchanged.
    ''' </summary>
    Friend Shared Sub ReadRegistryLicense(ByRef e As LicenseDocument, ByVal p As String, ByVal q As String)

        Try

            Dim r As String = CachedStrings.CachedValue01
            Dim s As String = CachedStrings.CachedValue03
            Dim t As String = q & "\key"

            Dim u As RegistryKey = Nothing
            u = Registry.CurrentUser

            Dim v As RegistryKey = Nothing
            If p Is Nothing Then
                v = u.OpenSubKey(r & t, False)
                If v Is Nothing Then v = u.OpenSubKey(s & t, False)
            Else
                v = u.OpenSubKey(p & t, False)
            End If

            If Not v Is Nothing Then
                Dim w As New LicenseDocument

                w.LoadEncrypted(CStr(v.GetValue("s")), ProtectedLicenseProvider.EncryptionKey, ProtectedLicenseProvider.EncryptionIv)

                ' Adopts the new document when there is none yet, otherwise only when its Revision
                ' is strictly greater. Every loader here follows this rule.
                If e Is Nothing Then e = w
                If w.Revision > e.Revision Then e = w
            End If

        Catch
        End Try

    End Sub


    ''' <summary>
    ''' Merges documents from the assembly's folder and from the drive searches into e. A non-empty
    ''' q replaces HostName as the file name.
    ''' </summary>
    Friend Shared Sub LoadLicenseFromAllLocations(ByRef e As LicenseDocument, ByVal p As System.Type, ByVal q As String)

        Dim r As String = HostName

        If q IsNot Nothing AndAlso q.Length > 0 Then r = q

        Try

            If Resources2.StringTable.GetAssemblyLocation(p.Assembly).ToString.Length > 0 Then

                If File.Exists(Resources2.StringTable.GetAssemblyLocation(p.Assembly).ToString) Then

                    Dim s As New LicenseDocument
                    Dim t As String = ProtectedLicenseProvider.ReadAsciiSafe(Path.GetDirectoryName(Resources2.StringTable.GetAssemblyLocation(p.Assembly).ToString), r)

                    If Not t Is Nothing AndAlso t.Length > 0 Then

                        s.LoadEncrypted(t, ProtectedLicenseProvider.EncryptionKey, ProtectedLicenseProvider.EncryptionIv)

                        If e Is Nothing Then e = s
                        If s.Revision > e.Revision Then e = s

                    End If

                End If

            End If

        Catch
        End Try

        Try

            ' Derives the letter just before the first one tried from the name's first UTF-8 byte.
            ' Bytes above 26 are masked to their low 4 bits, then shifted so 1 maps to "A".
            ' Example: "P" is 80, 80 And 15 is 0, and 0 + 65 - 1 gives 64, so the search starts at
            ' "A". An empty or Nothing name throws here and skips every drive search.
            Dim u As Integer = Encoding.UTF8.GetBytes(r)(0)
            u = u And &HFF
            If u > 26 Then u = u And &HF
            u = u + Asc("A") - 1
            ProtectedLicenseProvider.SearchDriveForLicense(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), r, u, e)
            Dim v As DriveInfo() = DriveInfo.GetDrives
            For Each w As DriveInfo In v
                Try
                    ' Only ready FAT32 fixed drives are searched, and each drive has its own Try
                    ' so one failing drive does not stop the loop.
                    If w.IsReady AndAlso w.DriveFormat = "FAT32" AndAlso w.DriveType.ToString.ToUpper = "FIXED" Then ProtectedLicenseProvider.SearchDriveForLicense(w.Name, r, u, e)
                Catch
                End Try
            Next

        Catch
        End Try

    End Sub


    ''' <summary>
    ''' Walks up to 26 letters starting after q, wrapping from Z to A, looking under e for the
    ''' pattern letter &amp; "\ProgramData". q is at most 90, so s never goes past 91 before
    ''' wrapping.
    ''' </summary>
    Private Shared Sub SearchDriveForLicense(ByVal e As String, ByVal p As String, ByVal q As Integer, ByRef r As LicenseDocument)
        Try
            Dim s As Byte = CByte(q)
            For t As Int32 = 0 To 25
                s += CByte(1)
                If s > Asc("Z") Then s = CByte(Asc("A"))

                Dim u As String() = Directory.GetDirectories(e, Encoding.ASCII.GetString(New Byte() {s}) & "\ProgramData")

                If Not u Is Nothing AndAlso u.Length > 0 Then

                    Try

                        Dim v As LicenseDocument = New LicenseDocument

                        Dim w As String = ProtectedLicenseProvider.ReadAsciiSafe(u(0), p)

                        If Not w Is Nothing AndAlso w.Length > 0 Then

                            v.LoadEncrypted(w, ProtectedLicenseProvider.EncryptionKey, ProtectedLicenseProvider.EncryptionIv)

                            If r Is Nothing Then r = v
                            If v.Revision > r.Revision Then r = v

                        End If

                        ' The search stops at the first letter with a matching directory, whether
                        ' or not a document was read, and a read failure stops it too.
                        Exit For

                    Catch
                        Exit For
                    End Try

                End If
            Next

        Catch
        End Try
    End Sub


    ''' <summary>
    ''' HostName is loaded before ComputedIdentity, the reverse of LoadFromRegistry, so a Revision
    ''' tie keeps the HostName document here.
    ''' </summary>
    Friend Shared Sub LoadFromFileSystem(ByRef e As LicenseDocument, ByVal p As String, ByVal q As Boolean)

        ProtectedLicenseProvider.LoadFromCommonAppData(e, p, ProtectedLicenseProvider.HostName)
        If q Then ProtectedLicenseProvider.LoadFromCommonAppData(e, p, ProtectedLicenseProvider.ComputedIdentity)

    End Sub


    ''' <summary>
    ''' The path joins CommonApplicationData, the prefix (CachedValue04 unless p is given) and the
    ''' name with no separator added. The file holds the encrypted string as UTF-16 bytes.
    ''' </summary>
    Friend Shared Sub LoadFromCommonAppData(ByRef e As LicenseDocument, ByVal p As String, ByVal q As String)

        Try

            Dim r As String = CachedStrings.CachedValue04

            If Not p Is Nothing Then r = p

            If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & r & q) Then

                Dim s As New LicenseDocument

                s.LoadEncrypted(Encoding.Unicode.GetString(ReadAllBytesFromFile(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & r & q)), ProtectedLicenseProvider.EncryptionKey, ProtectedLicenseProvider.EncryptionIv)

                If e Is Nothing Then e = s
                If s.Revision > e.Revision Then e = s

            End If

        Catch
        End Try

    End Sub


    ''' <summary>
    ''' Writes e to every store the loaders read, each in its own Try so one failure does not block
    ''' the rest. Registry writes always use the CachedValue01 prefix, and the CommonApplicationData
    ''' file always uses CachedValue04.
    ''' </summary>
    Friend Shared Sub SaveLicense(ByRef e As LicenseDocument, ByVal p As System.Type, ByVal q As Boolean, ByVal r As String)

        Dim s As String = HostName

        If r IsNot Nothing AndAlso r.Length > 0 Then s = r

        If q Then

            Try
                Dim t As String = CachedStrings.CachedValue01
                Dim u As String = ProtectedLicenseProvider.ComputedIdentity & "\key"
                Dim v As RegistryKey = Registry.CurrentUser
                Dim w As RegistryKey = v.OpenSubKey(t & u, False)
                ' A missing subkey is created, and the key is then reopened writable before value
                ' "s" is set.
                If w Is Nothing Then
                    v = Registry.CurrentUser
                    w = v.CreateSubKey(t & u)
                End If
                v = Registry.CurrentUser
                w = v.OpenSubKey(t & u, True)
                If Not w Is Nothing Then
                    Dim x As String = e.ToEncryptedString(ProtectedLicenseProvider.EncryptionKey, ProtectedLicenseProvider.EncryptionIv)
                    w.SetValue("s", x)
                    w.Close()
                End If
            Catch
            End Try

        End If

        Try
            Dim t As String = CachedStrings.CachedValue01
            Dim u As String = s & "\key"
            Dim v As RegistryKey = Registry.CurrentUser
            Dim w As RegistryKey = v.OpenSubKey(t & u, False)
            If w Is Nothing Then
                v = Registry.CurrentUser
                w = v.CreateSubKey(t & u)
            End If
            v = Registry.CurrentUser
            w = v.OpenSubKey(t & u, True)
            If Not w Is Nothing Then
                Dim x As String = e.ToEncryptedString(ProtectedLicenseProvider.EncryptionKey, ProtectedLicenseProvider.EncryptionIv)
                w.SetValue("s", x)
                w.Close()
            End If
        Catch
        End Try

        Try

            If Resources2.StringTable.GetAssemblyLocation(p.Assembly).ToString.Length > 0 Then

                If File.Exists(Resources2.StringTable.GetAssemblyLocation(p.Assembly).ToString) Then

                    WriteAsciiSafe(Path.GetDirectoryName(Resources2.StringTable.GetAssemblyLocation(p.Assembly).ToString), s, e.ToEncryptedString(EncryptionKey, EncryptionIv))

                End If

            End If

        Catch
        End Try

        Try

            ' Same letter derivation as LoadLicenseFromAllLocations, so saved copies land where
            ' SearchDriveForLicense looks.
            Dim t As Integer = Encoding.UTF8.GetBytes(s)(0)

            t = t And &HFF

            If t > 26 Then t = t And &HF

            t += Asc("A") - 1

            ' Encrypted once and reused for My Documents and every drive.
            Dim u As String = e.ToEncryptedString(EncryptionKey, EncryptionIv)

            SaveToDrive(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), s, u, t)

            Dim v As DriveInfo() = DriveInfo.GetDrives
            For Each w As DriveInfo In v
                Try
                    If w.IsReady AndAlso w.DriveFormat = "FAT32" AndAlso w.DriveType.ToString.ToUpper = "FIXED" Then SaveToDrive(w.Name, s, u, t)
                Catch
                End Try
            Next
        Catch
        End Try

        Try

            ' FileMode.Create truncates any earlier file. The Unicode bytes match the
            ' Encoding.Unicode decode in LoadFromCommonAppData.
            Dim t As New FileStream(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & ProtectedLicenseProvider.CachedStrings.CachedValue04 & s, FileMode.Create, FileAccess.ReadWrite)

            Dim u As Byte() = Encoding.Unicode.GetBytes(e.ToEncryptedString(EncryptionKey, EncryptionIv))

            t.Write(u, 0, u.Length)

            t.Close()

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same letter walk as SearchDriveForLicense and writes to the first matching
    ''' directory. When a write throws, it moves on to the next letter, whereas the search stops
    ''' instead.
    ''' </summary>
    Private Shared Sub SaveToDrive(ByVal e As String, ByVal p As String, ByVal q As String, ByVal r As Integer)
        Try
            Dim s As Byte = CByte(r)
            For t As Int32 = 0 To 25
                s += CByte(1)
                If s > Asc("Z") Then s = CByte(Asc("A"))

                Dim u As String() = Directory.GetDirectories(e, Encoding.ASCII.GetString(New Byte() {s}) & "\ProgramData")

                If Not u Is Nothing AndAlso u.Length > 0 Then

                    Try
                        WriteAsciiSafe(u(0), p, q)
                        Exit For
                    Catch
                    End Try

                End If
            Next

        Catch
        End Try
    End Sub

End Class
End Namespace
