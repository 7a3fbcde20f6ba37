' Collects hardware identifiers from WMI queries, the .NET network-interface list and a native
' adapter call, and builds a formatted machine identity string from the first source that yields
' text. Each reader runs its query at most once per process: a pair of shared fields (a cached
' string and a flag) records the first result, including an empty one, and later calls return that
' cached value. Two readers also fill hash tables of short hex digests, which ContainsMacHash and
' ContainsAdapterKey then look up. Helpers read and write ASCII text in named streams of a file,
' whole files as bytes, and check RSA signatures.
Imports System.Runtime.InteropServices

Namespace Licensing
    Partial Friend Class ProtectedLicenseProvider

        Inherits System.ComponentModel.LicenseProvider


        ''' <summary>
        ''' The only instance field here; every other field in this class is Shared or Const, so
        ''' cached hardware values are common to all instances.
        ''' </summary>
        Private _instanceVersion As UInteger = 1

        ''' <summary>
        ''' Passed as the desired-access argument of CreateFile: Bit31 when a stream is opened for
        ''' reading, Bit30 when one is opened for writing.
        ''' </summary>
        Private Const Bit30 As UInteger = &H40000000
        Private Const Bit31 As UInteger = &H80000000UI
        ''' <summary>
        ''' Placed in front of the identity text in BuildIdentity. It must be assigned before
        ''' BuildIdentity runs, because its Length is read without a Nothing check.
        ''' </summary>
        Friend Shared IdentityPrefix As String
        ''' <summary>
        ''' Used verbatim as the identity source by BuildIdentity when it holds at least 29
        ''' characters; otherwise the hardware readers are tried.
        ''' </summary>
        Private Shared ProductRegion As String
        ''' <summary>
        ''' Each Is* flag below marks that its reader has already run, and the string beside it
        ''' holds that reader's result. Once a flag is True, the reader returns the cached string
        ''' even when it is empty, so hardware changes after the first call are not seen within the
        ''' process.
        ''' </summary>
        Private Shared ChecksumText As String
        Private Shared IsChecksumValid As Boolean
        Private Shared SessionToken As String
        Private Shared IsSessionOpen As Boolean
        Private Shared ClientId As String
        Private Shared IsClientRegistered As Boolean
        Private Shared MacAddressText As String
        Private Shared IsProfileLoaded As Boolean
        ''' <summary>
        ''' Filled with two-byte hex digests by ReadMacAddressHash and queried by ContainsMacHash;
        ''' it must hold a Hashtable before either runs, since both use it directly.
        ''' </summary>
        Private Shared ProductTable As Hashtable
        Private Shared KeyTag As String
        Private Shared IsTagValid As Boolean
        Private Shared ActivationCode As String
        Private Shared IsActivationPending As Boolean
        Private Shared UsageNote As String
        Private Shared IsUsageLogged As Boolean
        ''' <summary>
        ''' Filled by ReadAdapterKey and queried by ContainsAdapterKey; the same precondition
        ''' applies as for ProductTable.
        ''' </summary>
        Private Shared FeatureTable As Hashtable
        Private Shared FeatureKey As String
        Private Shared IsFeatureEnabled As Boolean
        Private Shared DeviceNameText As String
        Private Shared IsRevoked As Boolean

        ''' <summary>
        ''' Produces the identity as "GT", sixteen hex-formatted bytes and "NA", split into
        ''' dash-separated groups. The result is also left in ComputedIdentity after the call.
        ''' </summary>
        Friend Shared Function BuildIdentity() As String
            ComputedIdentity = ""
            ' A stored value of 29 or more characters bypasses every hardware query.
            If (ProductRegion IsNot Nothing AndAlso ProductRegion.Length >= 29) Then
                ComputedIdentity = ProductRegion
            Else
                ' Only an exception moves the chain on to the next source. An empty string
                ' returned by ReadSystemSerial is accepted as is, and the suffix and prefix are
                ' still applied to it.
                Try
                    ComputedIdentity = ReadSystemSerial()
                Catch
                    Try
                        ComputedIdentity = ReadDiskSerial()
                    Catch
                        Try
                            ComputedIdentity = ReadSerialFromManagementClass()
                        Catch
                            ComputedIdentity = ""
                        End Try
                    End Try
                End Try
            End If
            ' The suffix is added before the prefix, so IdentityPrefix ends up in front of both
            ' the source text and the suffix.
            ComputedIdentity += "-P58"
            If (IdentityPrefix.Length > 0) Then
                ComputedIdentity = IdentityPrefix + ComputedIdentity
            End If
            ComputedIdentity = EncryptToBase64(ComputedIdentity)
            ' UTF-16 bytes are used. If the encoded text is plain ASCII, every second byte is
            ' zero, so the sixteen bytes cover only the first eight characters.
            Dim identityBytes As Byte() = System.Text.Encoding.Unicode.GetBytes(ComputedIdentity)
            ComputedIdentity = ""
            ' Each byte is formatted with "X", which adds no zero padding. For example, the bytes
            ' 51 00 55 00 become "51" "0" "55" "0". The encoded text must give at least 16 bytes,
            ' or the index goes out of range.
            For i As Integer = 0 To 16 - 1
                ComputedIdentity += identityBytes(i).ToString("X")
            Next

            ' With 24 hex digits, the string is 28 characters long. The four inserts at 9, 14, 19
            ' and 24 then give groups of 9, 4, 4 and 4 characters, then the rest, for 32
            ' characters in total. Each index counts the dashes already inserted.
            ComputedIdentity = "GT" + ComputedIdentity + "NA"
            ComputedIdentity = ComputedIdentity.Insert(9, "-")
            ComputedIdentity = ComputedIdentity.Insert(14, "-")
            ComputedIdentity = ComputedIdentity.Insert(19, "-")
            ComputedIdentity = ComputedIdentity.Insert(24, "-")
            Return ComputedIdentity
        End Function

        ''' <summary>
        ''' Returns 0 if writing throws. Otherwise it passes on the value from WriteAsciiToPath,
        ''' which is the byte count, or 33 when WriteFile reports failure.
        ''' </summary>
        Friend Shared Function WriteAsciiSafe(ByVal path As String, ByVal streamName As String, ByVal text As String) As UInteger
            Try
                Dim written As UInteger = WriteAsciiToPath(text, path, streamName)

                Return written

            Catch
                Return 0
            End Try

        End Function

        ''' <summary>
        ''' Any failure, including a stream that does not exist, comes back as an empty string, so
        ''' callers cannot tell a missing stream from an empty one.
        ''' </summary>
        Friend Shared Function ReadAsciiSafe(ByVal path As String, ByVal streamName As String) As String
            Try
                Return ReadAsciiFromPath(path, streamName)
            Catch
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Builds a key object of the given size and loads its parameters from the XML. Nothing is
        ''' caught here, so parse errors reach the caller.
        ''' </summary>
        Friend Shared Function CreateRsaFromXml(ByVal xml As String, ByVal keySize As Integer) As LicenseData
            Dim rsa As LicenseData
            rsa = New LicenseData(keySize)
            rsa.FromXmlString(xml)

            Return rsa
        End Function

        ''' <summary>
        ''' The data array is passed unchanged as the first argument of VerifyHash; no hashing is
        ''' done here.
        ''' </summary>
        Friend Shared Function VerifyRsaSignature(ByVal rsa As LicenseData, ByVal data As Byte(), ByVal signature As Byte()) As Boolean
            Return rsa.VerifyHash(data, signature)

        End Function

        Friend Shared Function ReadAllBytesFromFile(ByVal path As String) As Byte()

            Dim data As Byte()

            ' FileShare.Read lets other readers keep the file open while it is read.
            Using stream = New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                Dim offset As Integer = 0
                Dim length As Long = stream.Length
                ' Implicit Long-to-Integer conversion throws OverflowException for files larger
                ' than Integer.MaxValue bytes. An empty file gives a zero-length array and skips
                ' the loop.
                Dim remaining As Integer = length
                data = New Byte(remaining - 1) {}
                ' Read may return fewer bytes than requested, so the loop advances the offset
                ' until the whole length has been filled.
                While remaining > 0
                    Dim count As Integer = stream.Read(data, offset, remaining)
                    offset += count
                    remaining -= count
                End While
            End Using

            Return data
        End Function

        Public Shared Sub WriteAllBytesToFile(ByVal path As String, ByVal data As Byte())

            ' FileMode.Create replaces any existing file, truncating it to the written data.
            Using stream = New IO.FileStream(path, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Read)
                stream.Write(data, 0, data.Length)
            End Using

        End Sub

        Private Shared Function ReadAsciiFromPath(ByVal path As String, ByVal streamName As String) As String
            ' Joining the path and stream name with a colon opens a named stream of the file
            ' instead of its main content. A handle equal to UInteger.MaxValue signals a failed
            ' open.
            Dim handle As UInteger = CreateFile(path + ":" + streamName, Bit31, 1, IntPtr.Zero, 3, 0, IntPtr.Zero)
            If (handle <> UInteger.MaxValue) Then
                Dim fileSize As UInteger = GetFileSize(handle, IntPtr.Zero)
                ' The buffer is sized from GetFileSize, so a zero-length stream gives an empty
                ' array and an empty string.
                Dim buffer As Byte() = New Byte(CLng(fileSize) - 1) {}
                Dim bytesRead As UInteger = 0
                ReadFile(handle, buffer, fileSize, bytesRead, IntPtr.Zero)
                CloseHandle(handle)
                ' The whole buffer is decoded, not just bytesRead bytes, and ASCII decoding turns
                ' any byte above 127 into "?".
                Return System.Text.Encoding.ASCII.GetString(buffer, 0, buffer.Length)
            Else
                ' The exception message is only the path; ReadAsciiSafe turns this case into an
                ' empty string.
                Throw New Exception(path)
            End If
        End Function

        Private Shared Function WriteAsciiToPath(ByVal text As String, ByVal path As String, ByVal streamName As String) As UInteger
            Dim written As UInteger = 0
            ' ASCII encoding replaces characters outside the ASCII range with "?", so such text
            ' does not round-trip through ReadAsciiFromPath.
            Dim buffer As Byte() = System.Text.Encoding.ASCII.GetBytes(text)
            Dim handle As UInteger = CreateFile(path + ":" + streamName, Bit30, 2, IntPtr.Zero, 2, 0, IntPtr.Zero)
            Dim succeeded As Boolean = WriteFile(handle, buffer, CType(buffer.Length, UInteger), written, IntPtr.Zero)
            CloseHandle(handle)
            If (Not succeeded) Then
                Return 33
            End If
            Return written
        End Function

        ''' <summary>
        ''' Returns the first non-empty MACAddress value from Win32_NetworkAdapterConfiguration,
        ''' cached after the first call.
        ''' </summary>
        Private Shared Function ReadSerialFromManagementClass() As String
            If (Not IsChecksumValid) Then
                Try
                    Dim address As String = String.Empty
                    Dim adapterClass As New Management.ManagementClass("Win32_NetworkAdapterConfiguration")
                    Dim adapters As Management.ManagementObjectCollection = adapterClass.GetInstances()
                    For Each adapter As Management.ManagementObject In adapters
                        If (address = String.Empty) Then
                            Try
                                ' An adapter with no address has a Nothing value, so ToString
                                ' throws; the empty Catch skips that adapter and the loop moves
                                ' on.
                                address = adapter.Properties("MACAddress").Value.ToString()
                                If (address.Length = 0) Then
                                    address = String.Empty
                                    Continue For
                                End If
                                Exit For
                            Catch
                            End Try
                        End If
                    Next
                    ChecksumText = address
                Catch
                End Try
                ' The flag is set even when the query failed, so a failure is cached and not
                ' retried.
                IsChecksumValid = True
            End If
            ' In Visual Basic, Nothing compares equal to String.Empty, so this normalizes a
            ' never-assigned cache to "" before returning.
            If (ChecksumText = String.Empty) Then
                ChecksumText = ""
            End If
            Return ChecksumText
        End Function

        ''' <summary>
        ''' Concatenates three properties of the first Win32_Processor instance. The flag is set
        ''' before the query, so a failure is cached as "".
        ''' </summary>
        Private Shared Function ReadSystemSerial() As String
            If (Not IsSessionOpen) Then
                IsSessionOpen = True
                Try
                    Dim processors As Management.ManagementObjectCollection = QueryWmiClass("Win32_Processor")
                    ' Each property comes from the first instance that has it; a missing property
                    ' contributes "" and does not stop the concatenation.
                    SessionToken = ReadFirstPropertyValue(processors, "ProcessorId") + ReadFirstPropertyValue(processors, "MaxClockSpeed") + ReadFirstPropertyValue(processors, "SocketDesignation")
                Catch
                End Try
                If (SessionToken = String.Empty) Then
                    SessionToken = ""
                End If
            End If
            Return SessionToken
        End Function

        ''' <summary>
        ''' Prefers ReadFirmwareTableId. Only when that returns "" does it fall back to the first
        ''' IP-enabled adapter with a non-empty MacAddress.
        ''' </summary>
        Private Shared Function ReadProcessorId() As String
            If (Not IsClientRegistered) Then
                Try
                    Dim id = ReadFirmwareTableId()
                    If (id.Length = 0) Then
                        id = String.Empty
                        Dim adapterClass As New Management.ManagementClass("Win32_NetworkAdapterConfiguration")
                        Dim adapters As Management.ManagementObjectCollection = adapterClass.GetInstances()
                        For Each adapter As Management.ManagementObject In adapters
                            If (id <> String.Empty) Then
                                Exit For
                            End If
                            Try
                                If (adapter("IPEnabled") IsNot Nothing AndAlso CBool(adapter("IPEnabled")) AndAlso adapter("MacAddress") IsNot Nothing AndAlso adapter("MacAddress").ToString().Length > 0) Then
                                    ' The address is uppercased and its colons are removed, so
                                    ' "00:1a:2b:3c:4d:5e" becomes "001A2B3C4D5E".
                                    id = adapter("MacAddress").ToString().ToUpper()
                                    id = id.Replace(":", "")
                                End If
                            Catch
                            End Try
                        Next
                    End If
                    ClientId = id
                Catch
                End Try
                IsClientRegistered = True
            End If
            If (ClientId = String.Empty) Then
                ClientId = ""
            End If
            Return ClientId
        End Function

        ''' <summary>
        ''' Lookup by digest key. It finds entries only after ReadMacAddressHash has filled
        ''' ProductTable.
        ''' </summary>
        Friend Shared Function ContainsMacHash(ByVal hash As String) As Boolean
            If (ProductTable.Contains(hash)) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Runs once. It hashes the address of every IPv4-capable Ethernet interface into
        ''' ProductTable, and caches in dashed form the address of one interface chosen from those
        ''' listed in deviceIds.
        ''' </summary>
        Private Shared Function ReadMacAddressHash() As String
            If (Not IsProfileLoaded) Then
                Try
                    Dim deviceIds = New List(Of String)()
                    ' Collects PNPDeviceID values, with their colons removed, from the devices in
                    ' this class whose DeviceID contains the vendor text. They are used later only
                    ' for exact string matching.
                    Dim searcher As Management.ManagementObjectSearcher = New Management.ManagementObjectSearcher("SELECT * FROM Win32_PnPEntity WHERE ClassGuid='{4d36e972-e325-11ce-bfc1-08002be10318}'")
                    For Each device As Management.ManagementObject In searcher.Get()
                        If device("DeviceID").ToString().Contains("PCI\VEN_14E4") Then
                            Dim deviceId = device("PNPDeviceID").ToString().Replace(":", "")
                            deviceIds.Add(deviceId)
                        End If
                    Next

                    Dim bestAddress As String = ""
                    Dim bestIndex As Integer = Integer.MaxValue
                    Dim formatted As String = ""
                    For Each nic As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                        If nic.NetworkInterfaceType = System.Net.NetworkInformation.NetworkInterfaceType.Ethernet OrElse nic.NetworkInterfaceType = System.Net.NetworkInformation.NetworkInterfaceType.FastEthernetFx OrElse nic.NetworkInterfaceType = System.Net.NetworkInformation.NetworkInterfaceType.FastEthernetT Then
                            If nic.Supports(System.Net.NetworkInformation.NetworkInterfaceComponent.IPv4) Then
                                ' PhysicalAddress.ToString gives uppercase hex with no separators,
                                ' which is why the loop below inserts a dash after every two
                                ' characters.
                                Dim physicalAddress As String = nic.GetPhysicalAddress().ToString()
                                If physicalAddress IsNot Nothing AndAlso physicalAddress.Length > 0 Then
                                    formatted = ""
                                    If physicalAddress.Length > 0 Then
                                        Dim i As Integer = 0
                                        ' Pairs are formed with integer division, so
                                        ' "001A2B3C4D5E" becomes "00-1A-2B-3C-4D-5E". An odd
                                        ' trailing character is dropped.
                                        While i < physicalAddress.Length \ 2
                                            If i > 0 Then
                                                formatted += "-"
                                            End If
                                            formatted += physicalAddress.Substring(i * 2, 2)
                                            i += 1
                                        End While

                                        Dim hashBytes As Byte() = Resources2.StringTable.MixBytes(System.Text.Encoding.Unicode.GetBytes(formatted))
                                        ' The digest key is bytes 3 and 11 of MixBytes' output,
                                        ' each formatted with "X" and no padding, so a key is two
                                        ' to four characters long.
                                        Dim hashText As String = hashBytes(3).ToString("X")
                                        hashText += hashBytes(11).ToString("X")
                                        ' Hashtable.Add throws on a duplicate key. The outer Catch
                                        ' then stops the scan and sets MacAddressText to "",
                                        ' keeping only the entries added so far.
                                        ProductTable.Add(hashText, hashText)
                                    End If
                                End If
                                ' Only interfaces whose raw address string appears exactly in
                                ' deviceIds compete. Among them, the lowest IPv4 interface index
                                ' wins, because bestIndex starts at Integer.MaxValue.
                                If deviceIds.Contains(physicalAddress) Then
                                    Dim iPv4Properties As System.Net.NetworkInformation.IPv4InterfaceProperties = nic.GetIPProperties().GetIPv4Properties()
                                    If iPv4Properties IsNot Nothing AndAlso iPv4Properties.Index < bestIndex Then
                                        bestIndex = iPv4Properties.Index
                                        bestAddress = physicalAddress
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' formatted is reused here, so it is reset before the chosen address is
                    ' formatted into the same dashed form.
                    formatted = ""
                    If bestAddress.Length > 0 Then
                        Dim j As Integer = 0
                        While j < bestAddress.Length \ 2
                            If j > 0 Then
                                formatted += "-"
                            End If
                            formatted += bestAddress.Substring(j * 2, 2)
                            j += 1
                        End While
                        MacAddressText = formatted
                    Else
                        MacAddressText = ""
                    End If
                Catch
                    MacAddressText = ""
                End Try
                IsProfileLoaded = True
                If MacAddressText = String.Empty Then
                    MacAddressText = ""
                End If
            End If
            Return MacAddressText
        End Function

        ''' <summary>
        ''' Returns the first instance's value of the property. An instance whose value is Nothing
        ''' makes ToString throw, so the next instance is tried. Any failure to query the class
        ''' yields "".
        ''' </summary>
        Friend Shared Function ReadWmiProperty(ByVal className As String, ByVal propertyName As String) As String
            Dim value As String = ""
            Try
                Dim wmiClass As Management.ManagementClass = New Management.ManagementClass(className)
                Dim instances As Management.ManagementObjectCollection = wmiClass.GetInstances()
                For Each instance As Management.ManagementObject In instances
                    If (value = "") Then
                        Try
                            value = instance(propertyName).ToString()
                            Exit For
                        Catch
                            value = ""
                        End Try
                    End If
                Next
            Catch
                value = ""
            End Try

            Return value
        End Function

        ''' <summary>
        ''' Same first-non-failing-value rule as ReadWmiProperty, but over a collection the caller
        ''' already holds, so one query can serve several properties.
        ''' </summary>
        Friend Shared Function ReadFirstPropertyValue(ByVal instances As Management.ManagementObjectCollection, ByVal propertyName As String) As String
            Dim value As String = ""
            Try
                For Each instance As Management.ManagementObject In instances
                    If (value = "") Then
                        Try
                            value = instance(propertyName).ToString()
                            Exit For
                        Catch
                            value = ""
                        End Try
                    End If
                Next
            Catch
                value = ""
            End Try

            Return value
        End Function

        ''' <summary>
        ''' Does no exception handling; callers wrap it in their own Try blocks.
        ''' </summary>
        Friend Shared Function QueryWmiClass(ByVal className As String) As Management.ManagementObjectCollection
            Dim wmiClass As Management.ManagementClass = New Management.ManagementClass(className)
            Dim instances As Management.ManagementObjectCollection = wmiClass.GetInstances()
            Return instances
        End Function

        ''' <summary>
        ''' Concatenates four properties of the first Win32_BaseBoard instances; missing ones add
        ''' "". An exception can only come from QueryWmiClass, and it caches "".
        ''' </summary>
        Private Shared Function ReadMotherboardId() As String
            If (Not IsTagValid) Then
                Try
                    IsTagValid = True
                    Dim boards As Management.ManagementObjectCollection = QueryWmiClass("Win32_BaseBoard")
                    KeyTag = ReadFirstPropertyValue(boards, "MaxClockSpeed") + ReadFirstPropertyValue(boards, "Manufacturer") + ReadFirstPropertyValue(boards, "Name") + ReadFirstPropertyValue(boards, "SerialNumber")
                Catch
                    KeyTag = ""
                End Try
            End If
            Return KeyTag
        End Function

        ''' <summary>
        ''' Caches one property of Win32_BIOS. ReadWmiProperty already turns failures into "", so
        ''' the Catch here rarely changes the result.
        ''' </summary>
        Private Shared Function ReadBiosSerial() As String
            If (Not IsActivationPending) Then
                Try
                    IsActivationPending = True
                    ActivationCode = ReadWmiProperty("Win32_BIOS", "SocketDesignation")
                Catch
                    ActivationCode = ""
                End Try
            End If
            Return ActivationCode
        End Function

        ''' <summary>
        ''' The cache check comes first. On the first call, the flag is set and the cache is cleared
        ''' before the query, so an exception still leaves "" cached.
        ''' </summary>
        Private Shared Function ReadDiskSerial() As String
            If (IsUsageLogged) Then
                Return UsageNote
            Else
                IsUsageLogged = True
                UsageNote = ""
            End If

            Try
                Dim addresses As ArrayList
                Dim searcher As Management.ManagementObjectSearcher
                Dim adapters As Management.ManagementObjectCollection
                addresses = New ArrayList()
                searcher = New Management.ManagementObjectSearcher("Select * from Win32_NetworkAdapterConfiguration")
                For Each config As Management.ManagementObject In searcher.Get()
                    ' Adapters whose MacAddress equals either listed literal are left out.
                    If config("IPAddress") IsNot Nothing AndAlso config("MacAddress") IsNot Nothing AndAlso config("MacAddress").ToString() <> "Realtek" AndAlso config("MacAddress").ToString() <> "To Be Filled" Then
                        addresses.Add(config("IPAddress").ToString())
                    End If
                Next

                searcher = New Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapter")
                adapters = searcher.Get()

                ' Each collected IPAddress string is compared with each adapter's MacAddress, in
                ' collection order; the first match with a usable SocketDesignation is trimmed,
                ' cached and returned.
                For Each address As String In addresses
                    For Each adapter As Management.ManagementObject In adapters
                        If adapter("MacAddress") IsNot Nothing Then
                            Dim adapterAddress As String = adapter("MacAddress").ToString()
                            If adapterAddress = address AndAlso adapter("SocketDesignation") IsNot Nothing Then
                                Dim deviceValue As Object = adapter("SocketDesignation")
                                ' An empty value, or one starting with the character of code 31,
                                ' abandons the current address and moves on to the next collected
                                ' one.
                                If deviceValue Is Nothing OrElse deviceValue.ToString() = String.Empty OrElse deviceValue.ToString().Chars(0) = Convert.ToChar(31) Then
                                    Exit For
                                End If
                                UsageNote = deviceValue.ToString().Trim()
                                Return UsageNote
                            End If
                        End If
                    Next
                Next
            Catch
                UsageNote = ""
            End Try

            ' The first-call path returns "" when nothing matched; later calls return the cached
            ' UsageNote, which is also "" in that case.
            Return ""
        End Function

        ''' <summary>
        ''' Lookup by digest key. It finds entries only after ReadAdapterKey has filled
        ''' FeatureTable.
        ''' </summary>
        Friend Shared Function ContainsAdapterKey(ByVal hash As String) As Boolean
            If (FeatureTable.Contains(hash)) Then
                Return True
            End If

            Return False
        End Function


        ''' <summary>
        ''' Hashes every matching adapter's trimmed SocketDesignation into FeatureTable, and caches
        ''' the first one as FeatureKey. Later calls return FeatureKey without querying again.
        ''' </summary>
        Private Shared Function ReadAdapterKey() As String
            If (IsFeatureEnabled) Then
                Return FeatureKey
            Else
                IsFeatureEnabled = True
                FeatureKey = ""
            End If

            Dim found As Boolean = False
            Try
                Dim addresses As ArrayList = New ArrayList()
                Dim keysByAddress As New Dictionary(Of String, String)()
                Dim searcher As Management.ManagementObjectSearcher = New Management.ManagementObjectSearcher("Select * from Win32_NetworkAdapterConfiguration")
                For Each config As Management.ManagementObject In searcher.Get()
                    If config("IPAddress") IsNot Nothing AndAlso config("MacAddress") IsNot Nothing AndAlso config("MacAddress").ToString() <> "Realtek" AndAlso config("MacAddress").ToString() <> "To Be Filled" Then
                        addresses.Add(config("IPAddress").ToString())
                        If config("SocketDesignation") IsNot Nothing AndAlso config("SocketDesignation").ToString().Trim().Length > 0 Then
                            ' Indexer assignment overwrites, so when two configurations share an
                            ' IPAddress string, the last one's value is kept.
                            keysByAddress(config("IPAddress").ToString()) = config("SocketDesignation").ToString().Trim()
                        End If
                    End If
                Next

                searcher = New Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapter")
                Dim adapters As Management.ManagementObjectCollection = searcher.Get()

                For Each address As String In addresses
                    For Each adapter As Management.ManagementObject In adapters
                        If adapter("MacAddress") IsNot Nothing Then
                            Dim adapterAddress As String = adapter("MacAddress").ToString()
                            If adapterAddress = address AndAlso keysByAddress.ContainsKey(adapterAddress) Then
                                ' The digest uses the same bytes 3 and 11 rule as
                                ' ReadMacAddressHash. A duplicate key makes Add throw, and the
                                ' empty Catch ends the scan while keeping FeatureKey if it was
                                ' already found.
                                Dim hashBytes As Byte() = Resources2.StringTable.MixBytes(System.Text.Encoding.Unicode.GetBytes(keysByAddress(adapterAddress)))
                                Dim hashText As String = hashBytes(3).ToString("X")
                                hashText += hashBytes(11).ToString("X")
                                FeatureTable.Add(hashText, hashText)
                                If Not found Then
                                    found = True
                                    FeatureKey = keysByAddress(adapterAddress)
                                End If
                            End If
                        End If
                    Next
                Next

            Catch
            End Try
            If found Then
                Return FeatureKey
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Takes the serialNumber of the first disk drive that passes the filters, and caches the
        ''' part after its last backslash. The flag is set before the query, so failures are cached
        ''' as "".
        ''' </summary>
        Private Shared Function ReadDeviceName() As String
            If (Not IsRevoked) Then
                IsRevoked = True

                Try
                    Dim serial As String = String.Empty
                    Dim driveClass As New Management.ManagementClass("win32_diskdrive")
                    Dim drives As Management.ManagementObjectCollection = driveClass.GetInstances()
                    For Each drive As Management.ManagementObject In drives
                        Try
                            If (serial = String.Empty AndAlso drive.Properties("serialNumber") IsNot Nothing AndAlso drive.Properties("serialNumber").Value IsNot Nothing) Then
                                serial = drive.Properties("serialNumber").Value.ToString()
                                ' A serial containing "HD_" is blanked. The MacAddress checks
                                ' below blank it for the two literals, and the loop then continues
                                ' to the next drive.
                                If serial.Length > 0 AndAlso serial.IndexOf("HD_") >= 0 Then serial = ""
                                If drive.Properties("MacAddress") IsNot Nothing AndAlso drive.Properties("MacAddress").Value IsNot Nothing Then
                                    If drive.Properties("MacAddress").Value.ToString() = "Realtek" Then serial = ""
                                    If drive.Properties("MacAddress").Value.ToString() = "To Be Filled" Then serial = ""
                                End If
                                If serial.Length = 0 Then
                                    serial = String.Empty
                                    Continue For
                                End If
                                Exit For
                            End If
                        Catch
                        End Try
                    Next
                    If serial = String.Empty Then serial = ""
                    DeviceNameText = serial
                    If DeviceNameText.Length > 0 Then
                        ' Only the text after the last backslash is kept, so "ABC\XYZ123" becomes
                        ' "XYZ123"; a serial without a backslash is kept whole.
                        Dim parts() As String = DeviceNameText.Split("\"c)
                        DeviceNameText = parts(parts.Length - 1)
                    End If
                Catch
                    DeviceNameText = ""
                End Try


            End If
            Return DeviceNameText
        End Function

        ''' <summary>
        ''' Reads the first record returned by GetAdaptersInfo and hex-formats its first Attributes
        ''' bytes of Signature. Any failure, or a non-zero result, yields "".
        ''' </summary>
        Friend Shared Function ReadFirmwareTableId() As String
            Dim tableId As String = String.Empty
            Try
                Dim bufferSize As Int64 = Marshal.SizeOf(GetType(DeviceRecord))
                Dim buffer As IntPtr = Marshal.AllocHGlobal(New IntPtr(bufferSize))
                ' The buffer first holds exactly one DeviceRecord. A result of 111 leads to one
                ' reallocation to bufferSize and a second call.
                Dim result As Integer = GetAdaptersInfo(buffer, bufferSize)
                If result = 111 Then
                    buffer = Marshal.ReAllocHGlobal(buffer, New IntPtr(bufferSize))
                    result = GetAdaptersInfo(buffer, bufferSize)
                End If
                If result = 0 Then
                    Dim recordPointer As IntPtr = buffer
                    Dim record As DeviceRecord = CType(Marshal.PtrToStructure(recordPointer, GetType(DeviceRecord)), DeviceRecord)
                    ' Bytes are formatted with "X" and no padding, so the bytes 00 1A 2B give
                    ' "01A2B". Only the first record is read, even if more follow it.
                    For ix As Int64 = 0 To CLng(record.Attributes) - 1
                        tableId += record.Signature(ix).ToString("X")
                    Next
                    Marshal.FreeHGlobal(buffer)
                Else
                    Marshal.FreeHGlobal(buffer)
                End If
            Catch
            End Try
            If tableId = String.Empty Then tableId = ""
            Return tableId
        End Function

        ''' <summary>
        ''' Does no setup; the shared caches are filled lazily by the reader functions, not here.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' This and the five functions below read no state: the ones named with On return True, and
        ''' the ones named with Off return False.
        ''' </summary>
        Friend Shared Function FlagOneOn() As Boolean
            Return True
        End Function

        Friend Shared Function FlagTwoOff() As Boolean
            Return False
        End Function

        Friend Shared Function FlagThreeOn() As Boolean
            Return True
        End Function

        Friend Shared Function FlagFourOff() As Boolean
            Return False
        End Function

        Friend Shared Function FlagFiveOn() As Boolean
            Return True
        End Function

        Friend Shared Function FlagSixOff() As Boolean
            Return False
        End Function

        Partial Friend Class CachedStrings
            ''' <summary>
            ''' Forty shared String fields with no initializer, so each is Nothing until assigned;
            ''' no code in this nested class reads or writes them.
            ''' </summary>
            Friend Shared CachedValue01 As String
            Friend Shared CachedValue02 As String
            Friend Shared CachedValue03 As String
            Friend Shared CachedValue04 As String
            Friend Shared CachedValue05 As String
            Friend Shared CachedValue06 As String
            Friend Shared CachedValue07 As String
            Friend Shared CachedValue08 As String
            Friend Shared CachedValue09 As String
            Friend Shared CachedValue10 As String
            Friend Shared CachedValue11 As String
            Friend Shared CachedValue12 As String
            Friend Shared CachedValue13 As String
            Friend Shared CachedValue14 As String
            Friend Shared CachedValue15 As String
            Friend Shared CachedValue16 As String
            Friend Shared CachedValue17 As String
            Friend Shared CachedValue18 As String
            Friend Shared CachedValue19 As String
            Friend Shared CachedValue20 As String
            Friend Shared CachedValue21 As String
            Friend Shared CachedValue22 As String
            Friend Shared CachedValue23 As String
            Friend Shared CachedValue24 As String
            Friend Shared CachedValue25 As String
            Friend Shared CachedValue26 As String
            Friend Shared CachedValue27 As String
            Friend Shared CachedValue28 As String
            Friend Shared CachedValue29 As String
            Friend Shared CachedValue30 As String
            Friend Shared CachedValue31 As String
            Friend Shared CachedValue32 As String
            Friend Shared CachedValue33 As String
            Friend Shared CachedValue34 As String
            Friend Shared CachedValue35 As String
            Friend Shared CachedValue36 As String
            Friend Shared CachedValue37 As String
            Friend Shared CachedValue38 As String
            Friend Shared CachedValue39 As String
            Friend Shared CachedValue40 As String
        End Class

    End Class
End Namespace
