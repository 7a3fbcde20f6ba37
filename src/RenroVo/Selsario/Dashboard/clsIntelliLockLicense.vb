' Wraps IntelliLock licensing: CheckLicense turns the license status into a message and reports
' whether the software is licensed, and GetValidationCode produces a hardware-based code. Both
' results are also kept in shared fields, so mMessage and ValidationCode show the latest values to
' every instance. Exceptions in either method are swallowed, leaving False or an empty string as
' the result.
Imports IntelliLock.Licensing

Namespace RenroVo.Selsario.Dashboard
Public Class clsIntelliLockLicense
    Private Shared m_ValidCode As String = String.Empty
    Public Shared mMessage As String = String.Empty

    ''' <summary>
    ''' Returns an empty string until GetValidationCode has succeeded at least once.
    ''' </summary>
    Public Shared ReadOnly Property ValidationCode()
        Get
            Return m_ValidCode
        End Get
    End Property

    ''' <summary>
    ''' True only for the Licensed status; every other status sets a message and returns False.
    ''' </summary>
    Public Function CheckLicense(ByRef Msg As String) As Boolean
        Dim result As Boolean = False
        Try
            If IntelliLockLicense.ValidateLicense() = LicenseStatus.Licensed Then
                Msg = "Your software is licensed."
                mMessage = Msg
                result = True
            ElseIf IntelliLockLicense.ValidateLicense() = LicenseStatus.None Then
                Msg = "Trial copy"
                mMessage = Msg
            ElseIf IntelliLockLicense.ValidateLicense() = LicenseStatus.HardwareNotMatched Then
                Msg = "Your license file and hardware id do not match."
                mMessage = Msg
            ElseIf IntelliLockLicense.ValidateLicense() = LicenseStatus.LicenseFileNotFound Then
                Msg = "Your license file could not be found."
                mMessage = Msg
            Else
                Msg = "Not activated"
                mMessage = Msg
            End If
        Catch ex As Exception
        End Try
        Return result
    End Function
    Public Sub DisplayHardwareKey()
        ' The code is generated first so ValidationCode is already filled when illAboutBox is
        ' shown.
        GetValidationCode()
        illAboutBox.Show()
    End Sub
    'The HardwareKey class generates a unique ID based on the machine hardware
    Public Function GetValidationCode() As String
        Dim code As String = String.Empty
        Try
            ' If Generate throws, m_ValidCode keeps its earlier value while this call returns an
            ' empty string.
            m_ValidCode = HardwareKey.Generate(True, False, True, True, True, False)
            code = m_ValidCode
        Catch ex As Exception
        End Try
        Return code
    End Function

End Class
End Namespace
