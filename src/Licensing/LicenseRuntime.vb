Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports IntelliLock.Licensing

Namespace Licensing.Resources2

    Friend NotInheritable Class StringTable

        ''' <summary>
        ''' The runtime keeps its own strings encoded in a table that these numbers address. That
        ''' table is not part of this source, so nothing is decoded and no text comes back.
        ''' </summary>
        Friend Shared Function DecodeString(ByVal e As Integer) As String
            Return Nothing
        End Function

        ''' <summary>
        ''' The cipher for the embedded key and the licence state: a 32-byte key and a 16-byte IV,
        ''' the sizes LicenseChecker.Validate uses.
        ''' </summary>
        Friend Shared Function CreateAlgorithm() As SymmetricAlgorithm
            Return Aes.Create()
        End Function

        Friend Shared Function GetAssemblyLocation(ByVal e As Assembly) As String
            Return e.Location
        End Function

        ''' <summary>
        ''' A 16-byte MD5 hash of e.
        ''' </summary>
        Friend Shared Function MixBytes(ByVal e As Byte()) As Byte()
            Using p As MD5 = MD5.Create()
                Return p.ComputeHash(e)
            End Using
        End Function

    End Class

End Namespace

Namespace Licensing.Metadata

    Friend NotInheritable Class MetadataResolver

        ''' <summary>
        ''' Resolves a type's metadata token in this assembly. A token with no type here throws.
        ''' </summary>
        Friend Shared Function GetTypeHandle(ByVal e As Integer) As RuntimeTypeHandle
            Return GetType(MetadataResolver).Assembly.ManifestModule.ResolveType(e).TypeHandle
        End Function

    End Class

End Namespace

Namespace Licensing.LicenseHost

    ''' <summary>
    ''' Keeps for the whole process what the licence check arrived at: the status, where the licence
    ''' lies and its bytes, and the trial counts.
    ''' </summary>
    Friend NotInheritable Class LicenseManagerHolder

        Private Shared _instance As LicenseManagerHolder

        Private _status As LicenseStatus = LicenseStatus.None
        Private _location As LicenseLocation = LicenseLocation.HDD
        Private _licenseFile As String
        Private _license As Byte()
        Private _daysUsed As Integer
        Private _runsUsed As Integer

        Friend Shared Function GetInstance() As LicenseManagerHolder
            SyncLock ProtectedLicenseProvider.SyncRoot
                If _instance Is Nothing Then _instance = New LicenseManagerHolder
                Return _instance
            End SyncLock
        End Function

        ''' <summary>
        ''' Reads the licence file beside the assembly of e. Its name is one of the runtime's hidden
        ''' strings, so where that is unknown only the folder itself is looked at and nothing is
        ''' found. Returns Nothing when there is no licence file.
        ''' </summary>
        Friend Function LoadLicense(ByVal e As Type) As Byte()
            _location = LicenseLocation.HDD
            _license = Nothing
            Try
                _licenseFile = Path.GetDirectoryName(Resources2.StringTable.GetAssemblyLocation(e.Assembly)) & Path.DirectorySeparatorChar & ProtectedLicenseProvider.CachedStrings.CachedValue02
                If File.Exists(_licenseFile) Then _license = ProtectedLicenseProvider.ReadAllBytesFromFile(_licenseFile)
            Catch
            End Try
            Return _license
        End Function

        Friend Function GetStatus() As LicenseStatus
            Return _status
        End Function

        Friend Sub SetStatus(ByVal e As LicenseStatus)
            _status = e
        End Sub

        Friend Function GetLocation() As LicenseLocation
            Return _location
        End Function

        Friend Function GetLicenseFile() As String
            Return _licenseFile
        End Function

        ''' <summary>
        ''' Writes the licence as loaded back to e. Being signed it is not changed; the expiry
        ''' itself is kept by the licence state that SaveLicense writes.
        ''' </summary>
        Friend Sub SaveToFile(ByVal e As String)
            If e IsNot Nothing AndAlso _license IsNot Nothing Then ProtectedLicenseProvider.WriteAllBytesToFile(e, _license)
        End Sub

        ''' <summary>
        ''' LoadLicense only finds licence files on disk, so the location is never ExternalAssembly
        ''' here and the licence is written as a file.
        ''' </summary>
        Friend Sub SaveToAssembly(ByVal e As String)
            SaveToFile(e)
        End Sub

        Friend Sub SetDaysUsed(ByVal e As Integer)
            _daysUsed = e
        End Sub

        Friend Sub SetRunsUsed(ByVal e As Integer)
            _runsUsed = e
        End Sub

    End Class

End Namespace
