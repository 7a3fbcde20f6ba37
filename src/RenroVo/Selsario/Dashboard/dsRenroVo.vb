Namespace RenroVo.Selsario.Dashboard
''' <summary>
''' The dashboard's DataSet: the observations read from the database and the badge hours paired
''' from them.
''' </summary>
Public Class dsRenroVo
    Inherits DataSet

    ''' <summary>
    ''' Created once with the DataSet, so ObservationLog hands out this same table every time and
    ''' rows added through it stay in the DataSet.
    ''' </summary>
    Private ReadOnly mObservationLog As New ObservationLogDataTable()
    Private ReadOnly mBadgeHours As New BadgeHoursDataTable()

    ''' <summary>
    ''' Both tables are added in the constructor, so a new dsRenroVo is ready to fill with no
    ''' further setup; Tables holds ObservationLog at index 0 and BadgeHours at index 1.
    ''' </summary>
    Public Sub New()
        DataSetName = "dsRenroVo"
        ' The table is new here, so Tables.Add cannot fail because it already belongs to another
        ' DataSet.
        Tables.Add(mObservationLog)
        Tables.Add(mBadgeHours)
    End Sub

    Public ReadOnly Property ObservationLog As ObservationLogDataTable
        Get
            Return mObservationLog
        End Get
    End Property

    ''' <summary>
    ''' Returns the single table added in the constructor; callers fill it with the hours they pair
    ''' from observations.
    ''' </summary>
    Public ReadOnly Property BadgeHours As BadgeHoursDataTable
        Get
            Return mBadgeHours
        End Get
    End Property

    ''' <summary>
    ''' The database table's name and the names of its columns, in the table's column order.
    ''' </summary>
    Public Class ObservationLogTable
        ''' <summary>
        ''' Also used as the DataTable's own name, so Tables can find this table by the same name
        ''' the database uses.
        ''' </summary>
        Public Const TableName As String = "ObservationLog"
        ''' <summary>
        ''' These names serve both ObservationLogDataTable's columns and ObservationLogRow's
        ''' accessors, so changing one constant renames the column and its accessor together.
        ''' </summary>
        Public Const RecordId As String = "RecordId"
        Public Const ObservationTime As String = "ObservationTime"
        Public Const HIDID As String = "HIDID"
        Public Const StationName As String = "StationName"
        Public Const Antenna As String = "Antenna"
        Public Const ObsType As String = "ObsType"
        Public Const Action As String = "Action"
        Public Const ErrorCode As String = "ErrorCode"
        Public Const Code1 As String = "Code1"
    End Class

    ''' <summary>
    ''' A DataTable whose rows are typed ObservationLogRow objects and whose columns match the names
    ''' and order in ObservationLogTable.
    ''' </summary>
    Public Class ObservationLogDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New(ObservationLogTable.TableName)
            ' Column types are fixed here; a value of another type that cannot be converted to the
            ' column type is refused when set.
            Columns.Add(ObservationLogTable.RecordId, GetType(Integer))
            Columns.Add(ObservationLogTable.ObservationTime, GetType(Date))
            Columns.Add(ObservationLogTable.HIDID, GetType(Integer))
            Columns.Add(ObservationLogTable.StationName, GetType(String))
            Columns.Add(ObservationLogTable.Antenna, GetType(Integer))
            Columns.Add(ObservationLogTable.ObsType, GetType(String))
            Columns.Add(ObservationLogTable.Action, GetType(String))
            Columns.Add(ObservationLogTable.ErrorCode, GetType(Integer))
            Columns.Add(ObservationLogTable.Code1, GetType(String))
        End Sub

        ''' <summary>
        ''' The cast holds because NewRowFromBuilder builds every row of this table; the row is
        ''' detached until it is passed to Rows.Add.
        ''' </summary>
        Public Function NewObservationLogRow() As ObservationLogRow
            Return CType(NewRow(), ObservationLogRow)
        End Function

        ''' <summary>
        ''' DataTable calls this whenever it creates a row, which is what makes each row of this
        ''' table an ObservationLogRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New ObservationLogRow(builder)
        End Function

        ''' <summary>
        ''' Reports the same class that NewRowFromBuilder creates, so DataTable's idea of its row
        ''' type matches the rows it builds.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(ObservationLogRow)
        End Function
    End Class

    ''' <summary>
    ''' Typed access to one observation; each property reads or writes the column of the same name
    ''' through the DataRow indexer.
    ''' </summary>
    Public Class ObservationLogRow
        Inherits DataRow

        ''' <summary>
        ''' Friend, so rows come only from the table's NewRow and not from code in other assemblies.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property RecordId As Integer
            Get
                ' CInt throws on a column that still holds DBNull, so set every column before
                ' reading it back.
                Return CInt(Me(ObservationLogTable.RecordId))
            End Get
            Set(ByVal value As Integer)
                Me(ObservationLogTable.RecordId) = value
            End Set
        End Property

        Public Property ObservationTime As Date
            Get
                ' Like the other getters, this throws if ObservationTime was never set and still
                ' holds DBNull.
                Return CDate(Me(ObservationLogTable.ObservationTime))
            End Get
            Set(ByVal value As Date)
                Me(ObservationLogTable.ObservationTime) = value
            End Set
        End Property

        Public Property HIDID As Integer
            Get
                Return CInt(Me(ObservationLogTable.HIDID))
            End Get
            Set(ByVal value As Integer)
                Me(ObservationLogTable.HIDID) = value
            End Set
        End Property

        Public Property StationName As String
            Get
                ' CStr does not turn DBNull into an empty string; an unset StationName throws
                ' here.
                Return CStr(Me(ObservationLogTable.StationName))
            End Get
            Set(ByVal value As String)
                Me(ObservationLogTable.StationName) = value
            End Set
        End Property

        Public Property Antenna As Integer
            Get
                Return CInt(Me(ObservationLogTable.Antenna))
            End Get
            Set(ByVal value As Integer)
                Me(ObservationLogTable.Antenna) = value
            End Set
        End Property

        Public Property ObsType As String
            Get
                Return CStr(Me(ObservationLogTable.ObsType))
            End Get
            Set(ByVal value As String)
                Me(ObservationLogTable.ObsType) = value
            End Set
        End Property

        Public Property Action As String
            Get
                Return CStr(Me(ObservationLogTable.Action))
            End Get
            Set(ByVal value As String)
                Me(ObservationLogTable.Action) = value
            End Set
        End Property

        Public Property ErrorCode As Integer
            Get
                Return CInt(Me(ObservationLogTable.ErrorCode))
            End Get
            Set(ByVal value As Integer)
                Me(ObservationLogTable.ErrorCode) = value
            End Set
        End Property

        Public Property Code1 As String
            Get
                Return CStr(Me(ObservationLogTable.Code1))
            End Get
            Set(ByVal value As String)
                Me(ObservationLogTable.Code1) = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Column names here are literals, not constants; BadgeHoursRow must use exactly the same
    ''' spellings.
    ''' </summary>
    Public Class BadgeHoursDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("BadgeHours")
            ' Action and StationName share their names with ObservationLog's columns, which keeps
            ' values copied from an observation under the same names.
            Columns.Add("BadgeNbr", GetType(Integer))
            Columns.Add("Action", GetType(String))
            Columns.Add("StationName", GetType(String))
            Columns.Add("StationAlias", GetType(String))
            ' TimeIn and TimeOut are separate Date columns; the table itself does not require
            ' TimeOut to come after TimeIn.
            Columns.Add("TimeIn", GetType(Date))
            Columns.Add("TimeOut", GetType(Date))
            Columns.Add("ObsError", GetType(String))
            ' Whole minutes between TimeIn and TimeOut.
            Columns.Add("TotalTime", GetType(Integer))
        End Sub

        ''' <summary>
        ''' Works for the same reason as NewObservationLogRow: NewRowFromBuilder below returns a
        ''' BadgeHoursRow.
        ''' </summary>
        Public Function NewBadgeHoursRow() As BadgeHoursRow
            Return CType(NewRow(), BadgeHoursRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New BadgeHoursRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(BadgeHoursRow)
        End Function
    End Class

    ''' <summary>
    ''' Each property looks its column up by name, so a spelling that differs from the table's
    ''' constructor throws ArgumentException on first use.
    ''' </summary>
    Public Class BadgeHoursRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property BadgeNbr As Integer
            Get
                ' Throws while the column holds DBNull, as with the observation row.
                Return CInt(Me("BadgeNbr"))
            End Get
            Set(ByVal value As Integer)
                Me("BadgeNbr") = value
            End Set
        End Property

        Public Property Action As String
            Get
                Return CStr(Me("Action"))
            End Get
            Set(ByVal value As String)
                Me("Action") = value
            End Set
        End Property

        Public Property StationName As String
            Get
                Return CStr(Me("StationName"))
            End Get
            Set(ByVal value As String)
                Me("StationName") = value
            End Set
        End Property

        Public Property StationAlias As String
            Get
                Return CStr(Me("StationAlias"))
            End Get
            Set(ByVal value As String)
                Me("StationAlias") = value
            End Set
        End Property

        Public Property TimeIn As Date
            Get
                Return CDate(Me("TimeIn"))
            End Get
            Set(ByVal value As Date)
                Me("TimeIn") = value
            End Set
        End Property

        Public Property TimeOut As Date
            Get
                ' TimeOut is read as it was stored; nothing here derives it from TimeIn or
                ' TotalTime.
                Return CDate(Me("TimeOut"))
            End Get
            Set(ByVal value As Date)
                Me("TimeOut") = value
            End Set
        End Property

        Public Property ObsError As String
            Get
                Return CStr(Me("ObsError"))
            End Get
            Set(ByVal value As String)
                Me("ObsError") = value
            End Set
        End Property

        ''' <summary>
        ''' The row stores whatever minutes it is given; it does not work them out from TimeIn and
        ''' TimeOut, so whoever fills the row must keep the three consistent.
        ''' </summary>
        Public Property TotalTime As Integer
            Get
                Return CInt(Me("TotalTime"))
            End Get
            Set(ByVal value As Integer)
                Me("TotalTime") = value
            End Set
        End Property
    End Class

End Class
End Namespace
