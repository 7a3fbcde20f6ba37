Imports Westwind.Utilities.Configuration
Imports RenleTro.Logger

Namespace RenroVo.Selsario.Dashboard
Public Class App
    Public Shared Configuration As AppConfig

    ''' <summary>
    ''' Runs once, before App.Configuration is first used.
    ''' </summary>
    Shared Sub New()
        ' ** Override all implicit settings
        Configuration = New AppConfig()

        Try
            Configuration.Initialize()
        Catch ex As Exception
            ' The settings file that failed to load is moved aside as its name plus _yyyyMMdd,
            ' replacing a backup from the same day.
            Dim settingsFile As String = CType(Configuration.Provider, ConfigurationFileConfigurationProvider(Of AppConfig)).ConfigurationFile
            ' ** Rename the file to save it for debugging purpose
            Dim backupFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(settingsFile),
                                        String.Format("{0}_{1}", IO.Path.GetFileName(settingsFile), Now.ToString("yyyyMMdd")))
            If IO.File.Exists(backupFile) Then IO.File.Delete(backupFile)
            IO.File.Move(settingsFile, backupFile)

            ' ** Re-create the file using default values
            Configuration = New AppConfig()
            Configuration.Initialize()
            AppLogger.LogMsgUncond(LogLevel.Fatal, "Error reading configuration at the first time, using default settings {0}", New Object() {ex})
        End Try
    End Sub

End Class
End Namespace
