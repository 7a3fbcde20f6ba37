Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text
Imports IntelliLock.Licensing

Namespace Licensing
    Partial Friend Class ProtectedLicenseProvider

        Friend Shared SyncRoot As New Object

        ''' <summary>
        ''' Milliseconds from an expiry message to the end of the program, if the message is still
        ''' open by then.
        ''' </summary>
        Friend Const MessageTimerDelay As Integer = 30000

        Private Shared IsChecked As Boolean

        Shared Sub New()
            ' The readers add to the two tables, and BuildIdentity reads the prefix's Length.
            ProductTable = New Hashtable
            FeatureTable = New Hashtable
            IdentityPrefix = ""
        End Sub

        ''' <summary>
        ''' True when a user can see the expiry message, so the message timer is needed to end the
        ''' program if the message is left open.
        ''' </summary>
        Friend Shared ReadOnly Property IsReady As Boolean
            Get
                Return Environment.UserInteractive
            End Get
        End Property

        Friend Shared Sub ShowMessage(ByVal e As String)
            MessageBox.Show(e)
        End Sub

        Friend Class TimerHolder

            Friend Shared MessageTimer As Threading.Timer

            ''' <summary>
            ''' Ends the program while the expiry message is still open.
            ''' </summary>
            Friend Sub OnMessageTimer(ByVal e As Object)
                Try
                    TerminateProcess(GetCurrentProcess(), 1)
                Catch
                End Try
            End Sub

        End Class

        ''' <summary>
        ''' Runs the check through LicenseManager the first time in a process (LicenseValidator
        ''' carries the attribute that names this provider) and returns the status recorded.
        ''' </summary>
        Friend Shared Function CheckLicense() As LicenseStatus
            SyncLock SyncRoot
                If Not IsChecked Then
                    Try
                        LicenseValidator.ValidateLicense()
                    Catch ex As LicenseException
                        ' GetLicense found no valid licence; the status it recorded says why.
                    End Try
                    IsChecked = True
                End If
                Return LicenseHost.LicenseManagerHolder.GetInstance().GetStatus()
            End SyncLock
        End Function

        ''' <summary>
        ''' Loads the licence state, reads and checks the signed licence and the hardware match,
        ''' starts the expiry checkers the licence asks for, and records the status. Returns Nothing
        ''' when there is no valid licence, so LicenseManager refuses.
        ''' </summary>
        Public Overrides Function GetLicense(ByVal e As LicenseContext, ByVal p As Type, ByVal q As Object, ByVal r As Boolean) As License
            SyncLock SyncRoot
                Dim s As LicenseHost.LicenseManagerHolder = LicenseHost.LicenseManagerHolder.GetInstance()
                If ComputedIdentity Is Nothing Then BuildIdentity()

                Dim t As LicenseDocument = Nothing
                LoadFromRegistry(t, Nothing, True)
                LoadFromFileSystem(t, Nothing, True)
                LoadLicenseFromAllLocations(t, p, Nothing)

                Dim u As Byte() = s.LoadLicense(p)
                If u Is Nothing Then
                    s.SetStatus(LicenseStatus.LicenseFileNotFound)
                ElseIf Not LicenseChecker.Validate(u) Then
                    s.SetStatus(LicenseStatus.None)
                Else
                    Dim v As LicenseChecker = LicenseChecker.FromLicense(u)
                    Dim w, x, y, z, a, b As Boolean
                    If Not ValidateFeatures(v.AllowableMatches, v, w, x, y, z, a, b) Then
                        s.SetStatus(LicenseStatus.HardwareNotMatched)
                    Else
                        s.SetStatus(LicenseStatus.Licensed)
                        If t Is Nothing Then
                            t = New LicenseDocument
                            t.LastSeenDate = DateTime.Now
                            t.LastCheckDate = DateTime.Today
                        End If
                        s.SetDaysUsed(t.DaysUsed)
                        s.SetRunsUsed(t.RunsUsed)
                        StartExpiryCheckers(v, t, p)
                        Return New ProtectedLicense(q, v.LicenseKey)
                    End If
                End If
                Return Nothing
            End SyncLock
        End Function

        ''' <summary>
        ''' One checker for each limit the licence sets: a date, a number of days, a number of
        ''' runs. They share one UsageCounter, so RequireAllExpired can wait for all of them. A run
        ''' is counted once per start; date and days are checked every minute.
        ''' </summary>
        Private Shared Sub StartExpiryCheckers(ByVal e As LicenseChecker, ByVal p As LicenseDocument, ByVal q As Type)
            Dim r As New UsageCounter
            If e.ExpirationDate > Date.MinValue Then
                TimeExpiryChecker.Instance = New TimeExpiryChecker(e, p, q)
                TimeExpiryChecker.Instance.Usage = r
                r.RequiredCount += 1
            End If
            If e.ExpirationDays > 0 Then
                DayExpiryChecker.Instance = New DayExpiryChecker(e, p, q, EncryptionKey, EncryptionIv)
                DayExpiryChecker.Instance._usage = r
                r.RequiredCount += 1
            End If
            If e.ExpirationRuns > 0 Then
                UsageExpiryChecker.Instance = New UsageExpiryChecker(e, p, q, EncryptionKey, EncryptionIv)
                UsageExpiryChecker.Instance._usage = r
                r.RequiredCount += 1
            End If
            If TimeExpiryChecker.Instance IsNot Nothing Then TimeExpiryChecker.Instance.CheckTimer = New Threading.Timer(AddressOf TimeExpiryChecker.Instance.OnTimerTick, Nothing, 0, 60000)
            If DayExpiryChecker.Instance IsNot Nothing Then DayExpiryChecker.Instance.CheckTimer = New Threading.Timer(AddressOf DayExpiryChecker.Instance.OnTimerTick, Nothing, 0, 60000)
            If UsageExpiryChecker.Instance IsNot Nothing Then UsageExpiryChecker.Instance.CheckTimer = New Threading.Timer(AddressOf UsageExpiryChecker.Instance.OnTimerTick, Nothing, 0, Threading.Timeout.Infinite)
        End Sub

        ''' <summary>
        ''' The hardware key. Each flag switches one group on; an off group is "0000". The flags come
        ''' in the order ValidateFeatures passes them (MatchPart2, 3, 4, 5, 1, 6), so e to t drive
        ''' groups 2, 3, 4, 5, 1 and 6: group 1 the processor (ReadSystemSerial), 2 the board
        ''' (ReadMotherboardId), 3 the network address (ReadMacAddressHash), 4 the BIOS
        ''' (ReadBiosSerial), 5 the adapter key (ReadAdapterKey), 6 the disk (ReadDeviceName).
        ''' With u the groups are dash separated, 29 characters in all.
        ''' </summary>
        Friend Shared Function BuildFingerprint(ByVal e As Boolean, ByVal p As Boolean, ByVal q As Boolean, _
                ByVal r As Boolean, ByVal s As Boolean, ByVal t As Boolean, ByVal u As Boolean) As String
            Return BuildKey(e, p, q, r, s, t, u, ReadMacAddressHash())
        End Function

        ''' <summary>
        ''' As BuildFingerprint, with group 3 from the address ReadProcessorId reports.
        ''' </summary>
        Friend Shared Function BuildAlternateFingerprint(ByVal e As Boolean, ByVal p As Boolean, ByVal q As Boolean, _
                ByVal r As Boolean, ByVal s As Boolean, ByVal t As Boolean, ByVal u As Boolean) As String
            Return BuildKey(e, p, q, r, s, t, u, ReadProcessorId())
        End Function

        ''' <summary>
        ''' As BuildFingerprint, with group 3 from the address ReadSerialFromManagementClass reports.
        ''' </summary>
        Friend Shared Function BuildLegacyFingerprint(ByVal e As Boolean, ByVal p As Boolean, ByVal q As Boolean, _
                ByVal r As Boolean, ByVal s As Boolean, ByVal t As Boolean, ByVal u As Boolean) As String
            Return BuildKey(e, p, q, r, s, t, u, ReadSerialFromManagementClass())
        End Function

        Private Shared Function BuildKey(ByVal e As Boolean, ByVal p As Boolean, ByVal q As Boolean, _
                ByVal r As Boolean, ByVal s As Boolean, ByVal t As Boolean, ByVal u As Boolean, ByVal v As String) As String
            ' Every reader runs, whatever the flags, so the tables ContainsMacHash and
            ' ContainsAdapterKey look in are filled.
            Dim w As String() = New String() {KeyGroup(s, ReadSystemSerial()), KeyGroup(e, ReadMotherboardId()), _
                KeyGroup(p, v), KeyGroup(q, ReadBiosSerial()), KeyGroup(r, ReadAdapterKey()), KeyGroup(t, ReadDeviceName())}
            Return String.Join(If(u, "-", ""), w)
        End Function

        ''' <summary>
        ''' Bytes 3 and 11 of the MixBytes hash of the value, two hex digits each: the hash the
        ''' readers put in ProductTable and FeatureTable, whenever both bytes are 16 or more.
        ''' </summary>
        Private Shared Function KeyGroup(ByVal e As Boolean, ByVal p As String) As String
            If Not e Then Return "0000"
            Dim q As Byte() = Resources2.StringTable.MixBytes(Encoding.Unicode.GetBytes(p))
            Return q(3).ToString("X2") & q(11).ToString("X2")
        End Function

        ''' <summary>
        ''' A key for a machine the readers cannot tell apart: six groups from the hash of what
        ''' the system reports of itself.
        ''' </summary>
        Friend Shared Function BuildFallbackKey() As String
            Dim e As Byte() = Resources2.StringTable.MixBytes(Encoding.Unicode.GetBytes(Environment.MachineName & Environment.ProcessorCount & Environment.OSVersion.ToString))
            Dim p As String() = New String(5) {}
            For q As Integer = 0 To 5
                p(q) = e(q * 2).ToString("X2") & e(q * 2 + 1).ToString("X2")
            Next
            Return String.Join("-", p)
        End Function

        ''' <summary>
        ''' One-way: Base64 of the MixBytes hash of e's UTF-16 bytes, 24 characters. The same
        ''' text always gives the same result.
        ''' </summary>
        Friend Shared Function EncryptToBase64(ByVal e As String) As String
            Return Convert.ToBase64String(Resources2.StringTable.MixBytes(Encoding.Unicode.GetBytes(e)))
        End Function

        ' Windows calls. Elsewhere they throw (DllNotFoundException, EntryPointNotFoundException)
        ' and the callers' Try blocks take over.
        Friend Declare Function EnableWindow Lib "user32" (ByVal e As IntPtr, ByVal p As Boolean) As Boolean
        Friend Declare Function TerminateProcess Lib "kernel32" (ByVal e As IntPtr, ByVal p As UInteger) As Boolean
        Friend Declare Function GetCurrentProcess Lib "kernel32" () As IntPtr
        Friend Declare Unicode Function CreateFile Lib "kernel32" Alias "CreateFileW" (ByVal e As String, ByVal p As UInteger, _
            ByVal q As UInteger, ByVal r As IntPtr, ByVal s As UInteger, ByVal t As UInteger, ByVal u As IntPtr) As UInteger
        Friend Declare Function ReadFile Lib "kernel32" (ByVal e As UInteger, ByVal p As Byte(), ByVal q As UInteger, _
            ByRef r As UInteger, ByVal s As IntPtr) As Boolean
        Friend Declare Function WriteFile Lib "kernel32" (ByVal e As UInteger, ByVal p As Byte(), ByVal q As UInteger, _
            ByRef r As UInteger, ByVal s As IntPtr) As Boolean
        Friend Declare Function GetFileSize Lib "kernel32" (ByVal e As UInteger, ByVal p As IntPtr) As UInteger
        Friend Declare Function CloseHandle Lib "kernel32" (ByVal e As UInteger) As Boolean
        Friend Declare Function GetAdaptersInfo Lib "iphlpapi" (ByVal e As IntPtr, ByRef p As UInteger) As Integer

        ''' <summary>
        ''' The start of IP_ADAPTER_INFO, up to the address: Attributes is its length, Signature
        ''' its bytes. GetAdaptersInfo asks for the whole record's size and ReadFirmwareTableId
        ''' retries with it.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
        Friend Structure DeviceRecord
            Friend NextRecord As IntPtr
            Friend ComboIndex As UInteger
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>
            Friend AdapterName As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=132)>
            Friend Description As String
            Friend Attributes As UInteger
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)>
            Friend Signature As Byte()
        End Structure

    End Class
End Namespace
