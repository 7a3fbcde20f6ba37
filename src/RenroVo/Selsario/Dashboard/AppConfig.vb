Imports Westwind.Utilities.Configuration
Imports DataAccessHelpers

Namespace RenroVo.Selsario.Dashboard
''' <summary>
''' The program's settings, kept in a settings file in ConnectionHelper.GetDataFolder(). The
''' defaults are used when the file is new.
''' </summary>
Public Class AppConfig
    Inherits AppConfiguration

    Public Property RenroVoDataSource As String = "localhost"
    Public Property RenroVoInitialCatalog As String = "RenroVo"
    Public Property RenroVoIntegratedSecurity As Boolean = True
    Public Property RenroVoUser As String = ""
    Public Property RenroVoPassword As String = ""
    ' The SHA-256 hash of the Options password; by default the hash of an empty password.
    Public Property InstalledResourceCode As String = NorthernApex.Utility.Security.EncryptStringSHA256("")

    Protected Overrides Function OnCreateDefaultProvider(ByVal sectionName As String, ByVal configData As Object) As IConfigurationProvider
        IO.Directory.CreateDirectory(ConnectionHelper.GetDataFolder())
        Dim provider As New ConfigurationFileConfigurationProvider(Of AppConfig)()
        provider.ConfigurationFile = IO.Path.Combine(ConnectionHelper.GetDataFolder(), "Settings.config")
        provider.ConfigurationSection = sectionName
        Return provider
    End Function

End Class
End Namespace
