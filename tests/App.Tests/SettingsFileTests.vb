Imports Westwind.Utilities.Configuration
Imports RenroVo.Selsario.Dashboard

Public Class SettingsFileTests

    <Fact>
    Public Sub FileThatFailsToLoadIsMovedAsideEvenOnTheSameDayAndDefaultsAreUsed()
        Dim settingsFile As String = CType(App.Configuration.Provider, ConfigurationFileConfigurationProvider(Of AppConfig)).ConfigurationFile
        ' The backup name is the settings path plus an underscore and today's date, so the earlier
        ' file of that name must be replaced.
        Dim backup As String = settingsFile & "_" & Now.ToString("yyyyMMdd")
        Dim logFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RenroVo.log")
        ' A file that failed earlier the same day is already saved under the backup name.
        IO.File.WriteAllText(backup, "earlier")
        IO.File.Delete(logFile)
        ' An add element with no value attribute, which makes the load fail.
        Const broken As String = "<configuration><AppConfig><add key=""RenroVoDataSource"" /></AppConfig></configuration>"
        IO.File.WriteAllText(settingsFile, broken)

        ' App reads its settings once in a process, so a fresh application domain starts it again.
        Dim domain As AppDomain = AppDomain.CreateDomain("settings", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            ' The value read in the new domain comes back through SetData and GetData.
            domain.DoCallBack(AddressOf ReadDataSource)
            Assert.Equal(New AppConfig().RenroVoDataSource, domain.GetData("RenroVoDataSource"))
        Finally
            AppDomain.Unload(domain)
        End Try
        ' The broken file replaced the earlier backup.
        Assert.Equal(broken, IO.File.ReadAllText(backup))
        ' The settings file now holds the defaults.
        Assert.Equal(New AppConfig().RenroVoDataSource, SavedSettings().RenroVoDataSource)
        ' The failure is logged next to the program, in the log deleted above.
        Assert.Contains("Error reading configuration", IO.File.ReadAllText(logFile))
    End Sub

    Private Shared Sub ReadDataSource()
        AppDomain.CurrentDomain.SetData("RenroVoDataSource", App.Configuration.RenroVoDataSource)
    End Sub

End Class
