Imports System.Data.SqlClient
Imports DataAccessHelpers
Imports RenroVo.Selsario.Dashboard

''' <summary>
''' The SQL Server stand-in that tests/run starts, and the rows a test puts in it.
''' </summary>
Friend Module Db

    Public Const Server As String = "127.0.0.1,14330"
    Public Const Catalog As String = "RenroVo"
    Public Const User As String = "renrovo"
    Public Const Password As String = "Badge#2026"

    Sub UseStandIn()
        App.Configuration.RenroVoDataSource = Server
        App.Configuration.RenroVoInitialCatalog = Catalog
        App.Configuration.RenroVoIntegratedSecurity = False
        App.Configuration.RenroVoUser = User
        App.Configuration.RenroVoPassword = Password
    End Sub

    ''' <summary>
    ''' Creates the ObservationLog table afresh from the program's schema file and puts the rows
    ''' in it, in this order.
    ''' </summary>
    Sub CreateObservationLog(ParamArray rows()() As Object)
        UseStandIn()
        Using con As New SqlConnection(ConnectionHelper.GetConnectionString())
            con.Open()
            Execute(con, "DROP TABLE IF EXISTS ObservationLog")
            Execute(con, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ObservationLog.sql")))
            For Each row In rows
                Execute(con, "INSERT INTO ObservationLog VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)", row)
            Next
        End Using
    End Sub

    ''' <summary>An observation's row: badge, time, station, Time In or Time Out, error code, alias.</summary>
    Function Observation(recordId As Integer, time As Date, badge As Integer, station As String, action As String, errorCode As Integer, stationAlias As String) As Object()
        Return {recordId, time, badge, station, 1, "RFID", action, errorCode, stationAlias}
    End Function

    Private Sub Execute(con As SqlConnection, sql As String, ParamArray values() As Object)
        Using cmd As SqlCommand = con.CreateCommand()
            cmd.CommandText = sql
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The values of the rows the grid shows, column by column.</summary>
    Function GridRows(grid As DataGridView) As List(Of Object())
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value).ToArray()).ToList()
    End Function

End Module
