Imports System.ComponentModel
Imports System.Threading

Namespace Licensing
Partial Friend Class ProtectedLicenseProvider
    Inherits LicenseProvider


    Partial Private Class TimeExpiryChecker

        ''' <summary>
        ''' The timer whose ticks reach OnTimerTick. It is disposed once expiry is enforced, but it
        ''' keeps running while expiry is still waiting on other checkers.
        ''' </summary>
        Friend CheckTimer As Threading.Timer
        ''' <summary>
        ''' The counter this checker adds to on expiry. With RequireAllExpired, ExpiredCount must
        ''' reach RequiredCount before anything is enforced.
        ''' </summary>
        Friend Usage As UsageCounter
        ''' <summary>
        ''' Set on the first expired tick, so later ticks of the same checker do not add to
        ''' ExpiredCount again.
        ''' </summary>
        Private _hasCounted As Boolean
        Private _options As LicenseChecker
        Private _state As LicenseDocument
        Private _licenseType As Type

        ''' <summary>
        ''' Runs under ProtectedLicenseProvider.SyncRoot. It advances the recorded LastSeenDate,
        ''' saves the state, then checks it against ExpirationDate. Expiry is enforced only when the
        ''' UsageCounter rule allows it. Enforcing means setting the expired status in
        ''' LicenseManagerHolder, writing the licence back, stopping the timer, and optionally
        ''' showing the date message and ending the process.
        ''' </summary>
        Friend Sub OnTimerTick(e As Object)
            Dim stMessage As String
            Dim locker As Object = ProtectedLicenseProvider.SyncRoot
            Dim lockTaken As Boolean = False

            Try
                ' The lockTaken overload lets the Finally release the lock only if it was really
                ' acquired. LicenseManagerHolder.GetInstance takes the same lock, which Monitor
                ' allows because the lock is re-entrant on this thread.
                Monitor.Enter(locker, lockTaken)

                ' LastSeenDate only moves forward. If it is 10 March and the clock now reads 5
                ' March, Compare gives a negative value, so nothing is changed or saved.
                If Date.Compare(DateTime.Now, _state.LastSeenDate) >= 0 Then
                    _state.LastSeenDate = DateTime.Now
                    SaveLicense(_state, _licenseType, True, Nothing)
                End If
                ' The test uses the recorded date, not Now. A licence that once passed
                ' ExpirationDate stays expired even if the clock is later set back.
                If _state.LastSeenDate >= _options.ExpirationDate Then

                    If _hasCounted = False Then
                        Usage.ExpiredCount += 1
                        _hasCounted = True
                    End If
                    ' Suppose RequiredCount is 2. With RequireAllExpired, the first checker to
                    ' expire makes ExpiredCount 1 and nothing happens; the second makes it 2 and
                    ' expiry is enforced. Without RequireAllExpired, any single expired checker is
                    ' enough.
                    If (_options.RequireAllExpired AndAlso Usage.RequiredCount <= Usage.ExpiredCount) OrElse (Not _options.RequireAllExpired AndAlso Usage.ExpiredCount > 0) Then
                        Try
                            ' The status set here is what IntelliLockLicense.ValidateLicense
                            ' reports from then on: FullVersionExpired for a full licence,
                            ' EvaluationExpired otherwise.
                            If _options IsNot Nothing AndAlso _options.IsFullVersion Then
                                LicenseHost.LicenseManagerHolder.GetInstance().SetStatus(IntelliLock.Licensing.LicenseStatus.FullVersionExpired)
                            Else
                                LicenseHost.LicenseManagerHolder.GetInstance().SetStatus(IntelliLock.Licensing.LicenseStatus.EvaluationExpired)
                            End If

                            ' LoadLicense always sets the location to HDD, so for licences it
                            ' loaded, the file branch is the one taken.
                            If LicenseHost.LicenseManagerHolder.GetInstance().GetLocation() = IntelliLock.Licensing.LicenseLocation.HDD Then
                                LicenseHost.LicenseManagerHolder.GetInstance().SaveToFile(LicenseHost.LicenseManagerHolder.GetInstance().GetLicenseFile())
                            End If
                            If LicenseHost.LicenseManagerHolder.GetInstance().GetLocation() = IntelliLock.Licensing.LicenseLocation.ExternalAssembly Then
                                LicenseHost.LicenseManagerHolder.GetInstance().SaveToAssembly(LicenseHost.LicenseManagerHolder.GetInstance().GetLicenseFile())
                            End If

                            ' Disposing the timer here means enforcement, including the message
                            ' and the process exit, is reached once per checker.
                            CheckTimer.Dispose()

                            If _options.ShowDateMessage Then ' Show Message
                                stMessage = _options.DateMessage

                                ' The two placeholders become the expiry date and the current
                                ' time, both in the default ToString form of the current culture.
                                stMessage = stMessage.Replace(CachedStrings.CachedValue19, _options.ExpirationDate.ToString)
                                stMessage = stMessage.Replace(CachedStrings.CachedValue20, DateTime.Now.ToString)

                                ' With CloseOnExpiry, a repeating message timer (period 30000 ms)
                                ' is started when IsReady is set. The main window is then disabled
                                ' so it cannot be used while the message is up; failures there are
                                ' ignored.
                                If _options.CloseOnExpiry Then
                                    If IsReady Then
                                        TimerHolder.MessageTimer = New Threading.Timer(New TimerCallback(AddressOf (New TimerHolder()).OnMessageTimer), Nothing, MessageTimerDelay, 30000)
                                    End If
                                    Try
                                        Dim tempT As Process = System.Diagnostics.Process.GetCurrentProcess
                                        EnableWindow(tempT.MainWindowHandle, False)
                                    Catch
                                    End Try
                                End If
                                ' The process exit below runs only after ShowMessage returns.
                                ShowMessage(stMessage)
                            End If
                            If _options.CloseOnExpiry Then
                                Try
                                    ' Ends the process with exit code 1 at once. Win32
                                    ' TerminateProcess runs no managed cleanup, so the Finally
                                    ' below does not run on this path.
                                    TerminateProcess(GetCurrentProcess(), 1)
                                Catch
                                End Try
                            End If
                        Catch
                        End Try

                    End If
                End If
            Finally
                ' Releases SyncRoot on every path that returns normally or throws, but only if
                ' Enter succeeded.
                If lockTaken Then Monitor.Exit(locker)
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' The class for trialversions. This class gets initialized when a license provider with trial is being used
    ''' </summary>
    Private Class DayExpiryChecker


        ''' <summary>
        ''' Cleared by Stop, which is the only member shown here that writes it.
        ''' </summary>
        Friend Shared Instance As DayExpiryChecker

        Friend CheckTimer As Threading.Timer

        Private _options As LicenseChecker
        Private _state As LicenseDocument
        ''' <summary>
        ''' Holds ExpiredCount and RequiredCount, compared the same way as in TimeExpiryChecker.
        ''' </summary>
        Friend _usage As UsageCounter

        Private _hasCounted As Boolean

        Private _licenseType As Type

        Private _keyPart1 As Byte() = New Byte() {}
        Private _keyPart2 As Byte() = New Byte() {}

        ''' <summary>
        ''' Keeps the settings (e), the state (p), the licence type (q) and the two key parts (r, s)
        ''' for later ticks.
        ''' </summary>
        Public Sub New(e As LicenseChecker, p As LicenseDocument, q As Type, r As Byte(), s As Byte())
            _options = e
            _state = p
            _licenseType = q
            _keyPart1 = r
            _keyPart2 = s
        End Sub

        ''' <summary>
        ''' Safe to call when no timer was ever set; it then only clears Instance.
        ''' </summary>
        Public Sub [Stop]()
            If CheckTimer IsNot Nothing Then
                CheckTimer.Dispose()
            End If
            Instance = Nothing
        End Sub

        ''' <summary>
        ''' Counts whole days elapsed since LastCheckDate into DaysUsed and saves the state. Expiry
        ''' is enforced once DaysUsed passes ExpirationDays and the UsageCounter rule allows it.
        ''' </summary>
        Friend Sub OnTimerTick(e As Object)
            Dim stMessage As String
            Dim locker As Object = ProtectedLicenseProvider.SyncRoot
            Dim lockTaken As Boolean = False

            Try
                Monitor.Enter(locker, lockTaken)

                With _options
                    ' The recount runs whenever at least one whole day lies between Now and
                    ' LastCheckDate, in either direction. Example: LastCheckDate is 1 March 00:00
                    ' and Now is 3 March 10:00; the difference is 2 days 10 hours, Days gives 2,
                    ' and the condition holds.
                    Dim revalCnt As Integer = _state.DaysUsed  'Last revalidation count
                    'check recount
                    If revalCnt <> _state.DaysUsed + Math.Abs(System.DateTime.Now.Subtract(_state.LastCheckDate).Days) Then
                        With DateTime.Now
                            ' Days are added only when the clock is ahead of LastCheckDate. If the
                            ' clock moved back a day or more, nothing is added and only
                            ' LastCheckDate is reset.
                            If .CompareTo(_state.LastCheckDate) > 0 Then
                                _state.DaysUsed += Math.Abs(System.DateTime.Now.Subtract(_state.LastCheckDate).Days)
                            End If

                            ' LastCheckDate is truncated to midnight today. A check at 23:00
                            ' followed by one the next day at 01:00 sees 1 day 1 hour and counts
                            ' one day.
                            _state.LastCheckDate = New Date(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day)

                            ' Mirrors the new count into the process-wide holder before the state
                            ' is saved.
                            LicenseHost.LicenseManagerHolder.GetInstance().SetDaysUsed(_state.DaysUsed)

                            SaveLicense(_state, _licenseType, True, Nothing)


                        End With
                    End If
                    ' Strictly greater: with ExpirationDays 30, day 30 is still allowed and day 31
                    ' expires.
                    If _state.DaysUsed > .ExpirationDays Then

                        If _hasCounted = False Then
                            _usage.ExpiredCount += 1
                            _hasCounted = True
                        End If
                        If (.RequireAllExpired AndAlso _usage.RequiredCount <= _usage.ExpiredCount) OrElse (Not .RequireAllExpired AndAlso _usage.ExpiredCount > 0) Then
                            Try
                                If _options IsNot Nothing AndAlso _options.IsFullVersion Then
                                    LicenseHost.LicenseManagerHolder.GetInstance().SetStatus(IntelliLock.Licensing.LicenseStatus.FullVersionExpired)
                                Else
                                    LicenseHost.LicenseManagerHolder.GetInstance().SetStatus(IntelliLock.Licensing.LicenseStatus.EvaluationExpired)
                                End If

                                If LicenseHost.LicenseManagerHolder.GetInstance().GetLocation() = IntelliLock.Licensing.LicenseLocation.HDD Then
                                    LicenseHost.LicenseManagerHolder.GetInstance().SaveToFile(LicenseHost.LicenseManagerHolder.GetInstance().GetLicenseFile())
                                End If
                                If LicenseHost.LicenseManagerHolder.GetInstance().GetLocation() = IntelliLock.Licensing.LicenseLocation.ExternalAssembly Then
                                    LicenseHost.LicenseManagerHolder.GetInstance().SaveToAssembly(LicenseHost.LicenseManagerHolder.GetInstance().GetLicenseFile())
                                End If

                                CheckTimer.Dispose()

                                If .ShowDaysMessage Then ' Show Message
                                    ' Inside this branch DaysUsed is larger than ExpirationDays,
                                    ' so the difference is negative and the shown remainder is
                                    ' clamped to 0.
                                    Dim days As Integer = .ExpirationDays - _state.DaysUsed
                                    If days < 0 Then
                                        days = 0
                                    End If

                                    stMessage = .DaysMessage

                                    ' The three placeholders become days used, days allowed and
                                    ' days remaining.
                                    stMessage = stMessage.Replace(CachedStrings.CachedValue15, _state.DaysUsed.ToString)
                                    stMessage = stMessage.Replace(CachedStrings.CachedValue18, .ExpirationDays.ToString)
                                    stMessage = stMessage.Replace(CachedStrings.CachedValue16, days.ToString)

                                    ' Same close-down sequence as the date checker: start the
                                    ' message timer when IsReady is set, disable the main window,
                                    ' show the message, then end the process.
                                    If .CloseOnExpiry Then
                                        If IsReady Then
                                            TimerHolder.MessageTimer = New Threading.Timer(New TimerCallback(AddressOf (New TimerHolder()).OnMessageTimer), Nothing, MessageTimerDelay, 30000)
                                        End If
                                        Try
                                            Dim tempT As Process = System.Diagnostics.Process.GetCurrentProcess
                                            EnableWindow(tempT.MainWindowHandle, False)


                                        Catch
                                        End Try
                                    End If
                                    ShowMessage(stMessage)
                                End If
                                If .CloseOnExpiry Then
                                    Try
                                        TerminateProcess(GetCurrentProcess(), 1)
                                    Catch
                                    End Try

                                End If
                            Catch
                            End Try

                        End If
                    End If
                End With
            Finally
                If lockTaken Then Monitor.Exit(locker)
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' The class for trialversions. This class gets initialized when a license provider with trial is being used
    ''' </summary>
    Private Class UsageExpiryChecker

        ''' <summary>
        ''' Cleared by Stop, as in DayExpiryChecker.
        ''' </summary>
        Friend Shared Instance As UsageExpiryChecker

        Friend CheckTimer As Threading.Timer

        Private _options As LicenseChecker
        Private _state As LicenseDocument
        Friend _usage As UsageCounter

        Private _hasCounted As Boolean

        Private _licenseType As Type

        Private _keyPart1 As Byte() = New Byte() {}
        Private _keyPart2 As Byte() = New Byte() {}

        ''' <summary>
        ''' Disposes the timer only if one was set, then clears the shared Instance.
        ''' </summary>
        Public Sub [Stop]()
            If CheckTimer IsNot Nothing Then
                CheckTimer.Dispose()
            End If
            Instance = Nothing
        End Sub

        Public Sub New(e As LicenseChecker, p As LicenseDocument, q As Type, r As Byte(), s As Byte())
            _options = e
            _state = p
            _licenseType = q
            _keyPart1 = r
            _keyPart2 = s
        End Sub


        ''' <summary>
        ''' Each tick counts one run, mirrors it into LicenseManagerHolder and saves the state
        ''' before testing the limit. The saved RunsUsed therefore grows by one for every tick
        ''' handled.
        ''' </summary>
        Friend Sub OnTimerTick(e As Object)

            Dim stMessage As String
            Dim locker As Object = ProtectedLicenseProvider.SyncRoot
            Dim lockTaken As Boolean = False

            Try
                Monitor.Enter(locker, lockTaken)

                _state.RunsUsed += 1

                LicenseHost.LicenseManagerHolder.GetInstance().SetRunsUsed(_state.RunsUsed)
                SaveLicense(_state, _licenseType, True, Nothing)
                ' Greater or equal, unlike the day check: with ExpirationRuns 10, the tenth
                ' counted run expires.
                If _state.RunsUsed >= _options.ExpirationRuns Then

                    If _hasCounted = False Then
                        _usage.ExpiredCount += 1
                        _hasCounted = True
                    End If


                    ' The same UsageCounter rule as the other checkers decides whether this expiry
                    ' is enforced now.
                    If (_options.RequireAllExpired AndAlso _usage.RequiredCount <= _usage.ExpiredCount) OrElse (Not _options.RequireAllExpired AndAlso _usage.ExpiredCount > 0) Then

                        If _options IsNot Nothing AndAlso _options.IsFullVersion Then
                            LicenseHost.LicenseManagerHolder.GetInstance().SetStatus(IntelliLock.Licensing.LicenseStatus.FullVersionExpired)
                        Else
                            LicenseHost.LicenseManagerHolder.GetInstance().SetStatus(IntelliLock.Licensing.LicenseStatus.EvaluationExpired)
                        End If

                        If LicenseHost.LicenseManagerHolder.GetInstance().GetLocation() = IntelliLock.Licensing.LicenseLocation.HDD Then
                            LicenseHost.LicenseManagerHolder.GetInstance().SaveToFile(LicenseHost.LicenseManagerHolder.GetInstance().GetLicenseFile())
                        End If
                        If LicenseHost.LicenseManagerHolder.GetInstance().GetLocation() = IntelliLock.Licensing.LicenseLocation.ExternalAssembly Then
                            LicenseHost.LicenseManagerHolder.GetInstance().SaveToAssembly(LicenseHost.LicenseManagerHolder.GetInstance().GetLicenseFile())
                        End If

                        CheckTimer.Dispose()


                        If _options.ShowRunsMessage Then ' Show Message

                            ' Here RunsUsed is at least ExpirationRuns, so the difference is zero
                            ' or negative and the remainder shown is 0.
                            Dim runs As Integer = _options.ExpirationRuns - _state.RunsUsed

                            If runs < 0 Then
                                runs = 0
                            End If

                            stMessage = _options.RunsMessage

                            ' The placeholders become runs used, runs allowed and runs remaining.
                            stMessage = stMessage.Replace(CachedStrings.CachedValue25, _state.RunsUsed.ToString)
                            stMessage = stMessage.Replace(CachedStrings.CachedValue26, _options.ExpirationRuns.ToString)
                            stMessage = stMessage.Replace(CachedStrings.CachedValue17, runs.ToString)

                            If _options.CloseOnExpiry Then
                                If IsReady Then
                                    TimerHolder.MessageTimer = New Threading.Timer(New TimerCallback(AddressOf (New TimerHolder()).OnMessageTimer), Nothing, MessageTimerDelay, 30000)
                                End If
                                Try
                                    Dim tempT As Process = System.Diagnostics.Process.GetCurrentProcess
                                    EnableWindow(tempT.MainWindowHandle, False)

                                Catch
                                End Try
                            End If
                            ShowMessage(stMessage)
                        End If
                        ' Runs whether or not the message was shown, so CloseOnExpiry alone is
                        ' enough to end the process.
                        If _options.CloseOnExpiry Then
                            Try
                                TerminateProcess(GetCurrentProcess(), 1)
                            Catch
                            End Try

                        End If
                    End If
                End If
            Finally
                If lockTaken Then Monitor.Exit(locker)
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' License Type for Assembly Licensing
    ''' </summary>
    <LicenseProvider(GetType(ProtectedLicenseProvider))>
    Private Class LicenseValidator

        ''' <summary>
        ''' The LicenseProvider attribute on this class makes LicenseManager ask
        ''' ProtectedLicenseProvider for a licence. LicenseManager.Validate throws a
        ''' LicenseException when no valid licence is returned.
        ''' </summary>
        Friend Shared Sub ValidateLicense()
            LicenseManager.Validate(GetType(LicenseValidator))
        End Sub

    End Class


    ''' <summary>
    ''' The License object handed back to LicenseManager. It only carries the owner and the key
    ''' string, so Dispose has nothing to release.
    ''' </summary>
    Private Class ProtectedLicense
        Inherits License
        Private _owner As Object
        Private _licenseKey As String
        Public Sub New(ByVal instance As Object, ByVal value As String)
            _owner = instance
            _licenseKey = value
        End Sub

        ''' <summary>
        ''' Returns the key string given to the constructor, unchanged.
        ''' </summary>
        Public Overrides ReadOnly Property LicenseKey() As String
            Get
                Return _licenseKey
            End Get
        End Property
        Public Overrides Sub Dispose()
        End Sub

    End Class


#Region "RSA Things"

    Partial Friend Class LicenseData
        Inherits Security.Cryptography.RSA

        Private Const FormatPublic As Integer = 1
        Private Const FormatPrivate As Integer = 2

        ''' <summary>
        ''' 18 bytes matched against the DigestInfo part of a decrypted signature block in
        ''' VerifyPkcs1Signature.
        ''' </summary>
        Friend Shared DigestInfoPrefix As Byte()

        ''' <summary>
        ''' The length in bytes that every input block must have and that every output is padded to.
        ''' </summary>
        Friend KeySizeBytes As Integer
        ''' <summary>
        ''' Modulus and Exponent form the public key. The fields after them are private parts and
        ''' stay Nothing when the key does not supply them.
        ''' </summary>
        Friend Modulus As BigNumber
        Friend Exponent As BigNumber
        Friend PrimeP As BigNumber
        Friend PrimeQ As BigNumber
        Friend ExponentP As BigNumber
        Friend ExponentQ As BigNumber
        Friend Coefficient As BigNumber
        Friend PrivateExponent As BigNumber


        Public Sub New()
            ' 256 bytes is a 2048-bit key.
            KeySizeBytes = 256
        End Sub

        Public Sub New(n As Integer)
            ' The key size n is given in bits and divided with integer division; 1024 gives 128
            ' bytes.
            KeySizeBytes = n \ 8
        End Sub

        ''' <summary>
        ''' Clears every key part, then walks the XML. Each element whose name matches one of the
        ''' runtime's string-table names is read as Base64 into its field, and any other element's
        ''' text is skipped. End tags are consumed. Any other node type throws ArgumentException,
        ''' and the loop stops when the reader reports no more content.
        ''' </summary>
        Public Overrides Sub FromXmlString(value As String)
            Dim sr As New System.IO.StringReader(value)
            Dim xr As New System.Xml.XmlTextReader(sr)

            Dim propName As String

            PrivateExponent = Nothing
            Modulus = Nothing
            Exponent = Nothing
            PrimeP = Nothing
            PrimeQ = Nothing
            ExponentP = Nothing
            ExponentQ = Nothing
            Coefficient = Nothing

            While True
                Select Case xr.MoveToContent()
                    Case System.Xml.XmlNodeType.None
                        Exit While
                    Case System.Xml.XmlNodeType.Element
                        propName = xr.Name
                        If ReadBigInteger(xr, propName, Resources2.StringTable.DecodeString(21856), Modulus) Then
                            Continue While
                        ElseIf ReadBigInteger(xr, propName, Resources2.StringTable.DecodeString(21874), Exponent) Then
                            Continue While
                        ElseIf ReadBigInteger(xr, propName, Resources2.StringTable.DecodeString(21894), PrimeP) Then
                            Continue While
                        ElseIf ReadBigInteger(xr, propName, Resources2.StringTable.DecodeString(21900), PrimeQ) Then
                            Continue While
                        ElseIf ReadBigInteger(xr, propName, Resources2.StringTable.DecodeString(21906), ExponentP) Then
                            Continue While
                        ElseIf ReadBigInteger(xr, propName, Resources2.StringTable.DecodeString(21914), ExponentQ) Then
                            Continue While
                        ElseIf ReadBigInteger(xr, propName, Resources2.StringTable.DecodeString(21922), Coefficient) Then
                            Continue While
                        ElseIf ReadBigInteger(xr, propName, Resources2.StringTable.DecodeString(16770), PrivateExponent) Then
                            Continue While
                        Else
                            xr.ReadString()
                        End If
                    Case System.Xml.XmlNodeType.EndElement
                        xr.ReadEndElement()
                    Case Else
                        Throw New System.ArgumentException
                End Select
            End While
        End Sub

        ''' <summary>
        ''' Modulus and Exponent are always converted. Each private part is converted only when
        ''' present, so a public-only import leaves PrivateExponent Nothing and ApplyPrivateKey then
        ''' throws.
        ''' </summary>
        Public Overrides Sub ImportParameters(parameters As Security.Cryptography.RSAParameters)
            Modulus = New BigNumber(parameters.Modulus)
            Exponent = New BigNumber(parameters.Exponent)
            PrimeP = If(Not [Object].ReferenceEquals(parameters.P, Nothing), New BigNumber(parameters.P), Nothing)
            PrimeQ = If(Not [Object].ReferenceEquals(parameters.Q, Nothing), New BigNumber(parameters.Q), Nothing)
            ExponentP = If(Not [Object].ReferenceEquals(parameters.DP, Nothing), New BigNumber(parameters.DP), Nothing)
            ExponentQ = If(Not [Object].ReferenceEquals(parameters.DQ, Nothing), New BigNumber(parameters.DQ), Nothing)
            Coefficient = If(Not [Object].ReferenceEquals(parameters.InverseQ, Nothing), New BigNumber(parameters.InverseQ), Nothing)
            PrivateExponent = If(Not [Object].ReferenceEquals(parameters.D, Nothing), New BigNumber(parameters.D), Nothing)
        End Sub

        ''' <summary>
        ''' Private parts are copied out only when includePrivateParameters is True.
        ''' </summary>
        Public Overrides Function ExportParameters(includePrivateParameters As Boolean) As Security.Cryptography.RSAParameters
            Dim p = New Security.Cryptography.RSAParameters()
            p.Modulus = Modulus.GetBytes()
            p.Exponent = Exponent.GetBytes()
            If includePrivateParameters Then
                p.P = PrimeP.GetBytes()
                p.Q = PrimeQ.GetBytes()
                p.DP = ExponentP.GetBytes()
                p.DQ = ExponentQ.GetBytes()
                p.InverseQ = Coefficient.GetBytes()
                p.D = PrivateExponent.GetBytes()
            End If
            Return p
        End Function

        ''' <summary>
        ''' Raw RSA with the public exponent and no padding. The input must be exactly KeySizeBytes
        ''' long and numerically below the modulus.
        ''' </summary>
        Public Function ApplyPublicKey(ByVal dwa As Byte()) As Byte()
            If dwa.Length <> KeySizeBytes Then
                Throw New ArgumentException(Resources2.StringTable.DecodeString(21942))
            End If

            If [Object].ReferenceEquals(Modulus, Nothing) Then
                Throw New ArgumentException(Resources2.StringTable.DecodeString(22014))
            End If

            Dim m As BigNumber = New BigNumber(dwa)

            If m >= Modulus Then
                Throw New ArgumentException(Resources2.StringTable.DecodeString(22040))
            End If


            m = m.ModPow(Exponent, Modulus)

            Dim numArray As Byte() = m.GetBytes()

            ' GetBytes drops leading zero bytes. A 256-byte block starting 00 01 comes back as 255
            ' bytes, and padding restores the leading zero.
            Return PadToLength(numArray, KeySizeBytes)

        End Function

        ''' <summary>
        ''' The same raw operation using the private exponent. It throws when the key was loaded
        ''' without D.
        ''' </summary>
        Public Function ApplyPrivateKey(dwa As Byte()) As Byte()
            If dwa.Length <> KeySizeBytes Then
                Throw New ArgumentException(Resources2.StringTable.DecodeString(21942))
            End If

            If [Object].ReferenceEquals(PrivateExponent, Nothing) Then
                Throw New ArgumentException(Resources2.StringTable.DecodeString(22086))
            End If

            Dim m As BigNumber = New BigNumber(dwa)

            If m >= Modulus Then
                Throw New ArgumentException(Resources2.StringTable.DecodeString(22040))
            End If


            m = m.ModPow(PrivateExponent, Modulus)


            Dim numArray As Byte() = m.GetBytes()

            Return PadToLength(numArray, KeySizeBytes)
        End Function

        ''' <summary>
        ''' Expects the decrypted block to be 00 01, a run of FF bytes, 00, an 18-byte DigestInfo,
        ''' then the 16-byte message. Any other layout returns False.
        ''' </summary>
        Public Function VerifyPkcs1Signature(message As Byte(), signature As Byte()) As Boolean
            Dim length As Integer = signature.Length

            If length <> KeySizeBytes Then
                Return False
            End If

            Dim decryptedSig As Byte() = ApplyPublicKey(signature)

            ' The block must start with 00 01, the PKCS#1 type 1 marker.
            If decryptedSig(0) <> 0 OrElse decryptedSig(1) <> 1 Then
                Return False
            End If

            Dim i As Integer = 2
            While i < decryptedSig.Length - 1
                Dim current As Byte = decryptedSig(i)

                ' The first 00 after the FF run ends the padding. For a 256-byte key with 219 FF
                ' bytes, the separator sits at index 221, i becomes 222, and 34 bytes remain.
                If current = 0 Then
                    i += 1
                    Dim paddingLength As Integer = decryptedSig.Length - i
                    ' 34 is the 18-byte DigestInfo plus the 16-byte hash; any other remainder is
                    ' rejected.
                    If paddingLength = 34 Then
                        If decryptedSig(i + 13) <> 5 Then
                            Return False
                        End If
                        ' The byte must be 5 and is then zeroed, so the whole 18-byte prefix can
                        ' be compared in one call.
                        decryptedSig(i + 13) = 0

                        If Not CompareBytes(decryptedSig, i, DigestInfoPrefix, 0, 18) Then
                            Return False
                        End If

                        ' The last 16 bytes must equal the message, which VerifyHash supplies as
                        ' an MD5 hash.
                        Return CompareBytes(decryptedSig, i + 18, message, 0, 16)
                    Else
                        Return False
                    End If

                ElseIf current <> 255 Then
                    ' Any byte other than FF or 00 in the padding ends the scan, and the method
                    ' returns False.
                    Exit While
                End If

                i += 1
            End While

            Return False
        End Function

    End Class


#End Region


End Class
End Namespace
