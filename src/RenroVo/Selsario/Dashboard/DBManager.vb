' Reads observation log records for a date range from SQL Server into typed ObservationLogRow
' objects, and tests whether a connection string can be opened. Both public methods open their
' connection through OpenSqlConnection, which logs a failed open and returns False instead of
' throwing. GetObsvByDate builds a fresh connection from ConnectionHelper.GetConnectionString on
' every call and hands its rows back through a ByRef list, reporting success as its Boolean
' result.
Imports System.Data.SqlClient
Imports RenleTro.Logger
Imports RenroVo.Selsario.Dashboard.dsRenroVo
Imports RenleTro.Data
Imports DataAccessHelpers

Namespace RenroVo.Selsario.Dashboard
Public Class DBManager

    Private observationLog As ObservationLogRow

    ''' <summary>
    ''' Returns True only when the query runs and every row is read; on any failure it returns False
    ''' and leaves ObservationList as the caller passed it.
    ''' </summary>
    Public Function GetObsvByDate(ByVal Begin_Dte As Date, ByVal End_Dte As Date, ByRef ObservationList As List(Of ObservationLogRow)) As Boolean
        Dim bResult As Boolean = False
        Dim startDate As Date
        Dim stopDate As Date
        ' The begin value is cut to midnight and the end value is moved to 23:59:59 of its day, so
        ' a begin at 14:30 and an end at 08:00 both cover their whole days.
        startDate = New Date(Begin_Dte.Year, Begin_Dte.Month, Begin_Dte.Day)
        stopDate = New Date(End_Dte.Year, End_Dte.Month, End_Dte.Day, 23, 59, 59)
        Dim Observation As ObservationLogRow = Nothing
        Dim lstObsList As List(Of ObservationLogRow) = Nothing
        Try
            Using sqlConnection = New SqlConnection(ConnectionHelper.GetConnectionString())
                ' If the connection cannot be opened no query is run and the method returns False.
                If OpenSqlConnection(sqlConnection) Then
                    Using cmd As SqlCommand = sqlConnection.CreateCommand
                        ' Table and column names are joined into the text from
                        ' ObservationLogTable, while both dates go in as parameters.
                        cmd.CommandText = "SELECT * FROM " & ObservationLogTable.TableName & " WHERE " & ObservationLogTable.ObservationTime & " BETWEEN @startDate AND @stopDate"
                        cmd.Parameters.AddWithValue("@startDate", startDate)
                        cmd.Parameters.AddWithValue("@stopDate", stopDate)
                        Using sqlReader As SqlDataReader = cmd.ExecuteReader
                            Try
                                If sqlReader.HasRows Then
                                    lstObsList = New List(Of ObservationLogRow)
                                    While sqlReader.Read
                                        ' Each row is created from its own new
                                        ' ObservationLogDataTable rather than one shared table.
                                        Dim ObservLog As New ObservationLogDataTable()
                                        Observation = ObservLog.NewObservationLogRow
                                        With Observation
                                            .RecordId = SqlConnectionManager.GetIntegerValue(sqlReader(ObservationLogTable.RecordId), 0)
                                            .ObservationTime = SqlConnectionManager.GetDateValue(sqlReader(ObservationLogTable.ObservationTime), Nothing)
                                            .HIDID = SqlConnectionManager.GetIntegerValue(sqlReader(ObservationLogTable.HIDID), 0)
                                            .StationName = SqlConnectionManager.GetStringValue(sqlReader(ObservationLogTable.StationName), "", False)
                                            .Antenna = SqlConnectionManager.GetIntegerValue(sqlReader(ObservationLogTable.Antenna), 0)
                                            .ObsType = SqlConnectionManager.GetStringValue(sqlReader(ObservationLogTable.ObsType), "", False)
                                            .Action = SqlConnectionManager.GetStringValue(sqlReader(ObservationLogTable.Action), "", False)
                                            .ErrorCode = SqlConnectionManager.GetIntegerValue(sqlReader(ObservationLogTable.ErrorCode), 0)
                                            ' The column at position 8 in the SELECT * order is
                                            ' tested for DBNull, and Code1 becomes an empty string
                                            ' in that case.
                                            If (IsDBNull(sqlReader.Item(8))) Then
                                                .Code1 = ""
                                            Else
                                                .Code1 = SqlConnectionManager.GetStringValue(sqlReader(ObservationLogTable.Code1), "", False)
                                            End If
                                        End With
                                        Observation.EndEdit()
                                        If Not Observation Is Nothing Then
                                            lstObsList.Add(Observation)
                                        End If
                                    End While
                                End If
                                ' When the range has no rows lstObsList is still Nothing, so the
                                ' caller gets Nothing together with a True result.
                                ObservationList = lstObsList
                                bResult = True
                            Catch exRead As Exception
                                ' An error partway through reading skips the assignment above, so
                                ' rows already read are dropped and the result stays False.
                                AppLogger.LogMsg(LogLevel.Error, "Error reading SQL query records {0}", New Object() {exRead.Message})
                            End Try
                        End Using
                    End Using
                End If
            End Using
        Catch ex As Exception
            ' Errors from opening, building the command or executing the reader end up here and
            ' also leave the result False.
            AppLogger.LogMsg(LogLevel.Error, "Error reading SQL query records {0}", New Object() {ex.Message})
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Returns True only when the given string opens a connection whose state is Open; exceptions
    ''' are logged and give False.
    ''' </summary>
    Public Function CheckSQLConnection(ConnectionStr As String)
        Dim bResult As Boolean = False
        Try
            Dim logBuilder As New SqlConnectionStringBuilder(ConnectionStr)
            ' The password is removed only from the logged copy; the connection below still uses
            ' ConnectionStr unchanged.
            logBuilder.Remove("Password")
            AppLogger.LogMsg(LogLevel.Info, "Checking SQL connection string {0}", New Object() {logBuilder.ConnectionString})
            Using sqlConnection = New SqlConnection(ConnectionStr)
                bResult = OpenSqlConnection(sqlConnection)
                sqlConnection.Close()
            End Using
        Catch exSQL As Exception
            AppLogger.LogMsg(LogLevel.Error, "Failed to connect database {0}", New Object() {exSQL.Message})
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' The caller keeps ownership of the connection and disposes it; on failure the exception
    ''' message is copied into sessionMsg and logged.
    ''' </summary>
    Private Function OpenSqlConnection(ByVal sqlConnection As SqlConnection, Optional ByRef sessionMsg As String = "") As Boolean
        Dim bResult As Boolean = False
        Try
            sqlConnection.Open()
            bResult = (sqlConnection.State = ConnectionState.Open)
        Catch ex As Exception
            bResult = False
            sessionMsg = ex.Message
            AppLogger.LogMsg(LogLevel.Error, "Failed to open SQL connection {0}", New Object() {ex.Message})
        End Try
        Return bResult
    End Function

End Class
End Namespace
