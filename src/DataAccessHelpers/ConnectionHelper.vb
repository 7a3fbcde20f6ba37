' Builds SQL Server connection strings from the settings held in App.Configuration and works out a
' data folder under the machine-wide application data directory. GetConnectionString passes those
' settings to BuildConnectionString, which callers can also use directly with other values.
Imports RenroVo.Selsario.Dashboard

Namespace DataAccessHelpers
Module ConnectionHelper

    Friend Function GetDataFolder() As String
        ' Static keeps the path between calls, so the folder is worked out on the first call only
        ' and each later call returns the same cached string.
        Static sPath As String = Nothing
        If sPath Is Nothing Then
            sPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            ' Trim strips invalid path characters only from the ends of the company name, not from
            ' inside it; the product name below is handled the same way.
            sPath = IO.Path.Combine(sPath, My.Application.Info.CompanyName.Trim(IO.Path.GetInvalidPathChars))
            sPath = IO.Path.Combine(sPath, My.Application.Info.ProductName.Trim(IO.Path.GetInvalidPathChars))
        End If
        Return sPath
    End Function

    Friend Function GetConnectionString() As String
        Return BuildConnectionString(App.Configuration.RenroVoDataSource, App.Configuration.RenroVoInitialCatalog, App.Configuration.RenroVoIntegratedSecurity, App.Configuration.RenroVoUser, App.Configuration.RenroVoPassword)
    End Function

    Friend Function BuildConnectionString(dataSource As String, initialCatalog As String, intSecurity As Boolean, usr As String, pwd As String) As String
        Dim sql As New Data.SqlClient.SqlConnectionStringBuilder()
        sql.ApplicationName = My.Application.Info.ProductName
        ' Opening the connection gives up after 5 seconds.
        sql.ConnectTimeout = 5
        sql.DataSource = dataSource
        sql.InitialCatalog = initialCatalog
        ' The user and password are only set when integrated security is off; otherwise they are
        ' ignored.
        If intSecurity Then
            sql.IntegratedSecurity = True
        Else
            sql.IntegratedSecurity = False
            sql.UserID = usr
            sql.Password = pwd
        End If

        Return sql.ConnectionString
    End Function

End Module
End Namespace
