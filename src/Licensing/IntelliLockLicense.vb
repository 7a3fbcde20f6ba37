' The IntelliLock.Licensing members that clsIntelliLockLicense calls: the front of the
' program's own licence runtime (ProtectedLicenseProvider and the types beside it in
' src/Licensing). No registry serves a library of that name.

Namespace IntelliLock.Licensing

    Public Enum LicenseStatus
        None
        Licensed
        HardwareNotMatched
        LicenseFileNotFound
        EvaluationExpired
        FullVersionExpired
    End Enum

    Public Enum LicenseLocation
        HDD
        ExternalAssembly
    End Enum

    Public NotInheritable Class IntelliLockLicense

        ''' <summary>
        ''' Has the licence runtime look for and check the licence, the first time in a process, and
        ''' returns the status it arrived at. Later calls return the status recorded since, which
        ''' the expiry timers may have changed.
        ''' </summary>
        Public Shared Function ValidateLicense() As LicenseStatus
            Return Global.Licensing.ProtectedLicenseProvider.CheckLicense()
        End Function

    End Class

    Public NotInheritable Class HardwareKey

        ''' <summary>
        ''' The runtime's hardware fingerprint: six groups of four hex digits, dash separated. The
        ''' flags go to ProtectedLicenseProvider.BuildFingerprint in the same order.
        ''' </summary>
        Public Shared Function Generate(ByVal e As Boolean, ByVal p As Boolean, ByVal q As Boolean, _
                ByVal r As Boolean, ByVal s As Boolean, ByVal t As Boolean) As String
            Return Global.Licensing.ProtectedLicenseProvider.BuildFingerprint(e, p, q, r, s, t, True)
        End Function

    End Class

End Namespace
