' Stand-in for the DevExpress XtraGrid grid control: a DataGridView that shows its bound table
' through the main view's visible columns and exports what it shows to an .xlsx file (ClosedXML).
Imports System.ComponentModel
Imports ClosedXML.Excel
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.XtraGrid

    Public Enum ColumnFilterMode
        Value
        DisplayText
    End Enum

    ''' <summary>
    ''' DevExpress's GridControl is not a DataGridView, but this stub is one. Its columns are
    ''' DataGridView text columns that BuildColumns rebuilds from the main view's GridColumns.
    ''' </summary>
    Public Class GridControl
        Inherits DataGridView

        Private mMainView As BaseView
        Private ReadOnly mViews As New List(Of BaseView)

        Public Sub New()
            AutoGenerateColumns = False
            AllowUserToAddRows = False
        End Sub

        Public Property MainView As BaseView
            Get
                Return mMainView
            End Get
            Set(ByVal value As BaseView)
                mMainView = value
                BuildColumns()
            End Set
        End Property

        Public ReadOnly Property ViewCollection As List(Of BaseView)
            Get
                Return mViews
            End Get
        End Property

        ''' <summary>Makes the grid's columns from the main view's visible columns, in VisibleIndex order.</summary>
        Friend Sub BuildColumns()
            Columns.Clear()
            Dim view As GridView = TryCast(mMainView, GridView)
            If view Is Nothing Then Return
            For Each col As GridColumn In view.Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex)
                Dim gc As New DataGridViewTextBoxColumn()
                gc.Name = col.Name
                gc.DataPropertyName = col.FieldName
                gc.HeaderText = If(String.IsNullOrEmpty(col.Caption), col.FieldName, col.Caption)
                If col.MinWidth >= 2 Then gc.MinimumWidth = col.MinWidth
                If col.Width > 0 Then gc.Width = col.Width
                If col.DisplayFormat.FormatType <> FormatType.None Then gc.DefaultCellStyle.Format = col.DisplayFormat.FormatString
                If col.AppearanceCell.Options.UseTextOptions Then gc.DefaultCellStyle.Alignment = ToAlignment(col.AppearanceCell.TextOptions.HAlignment)
                If col.AppearanceHeader.Options.UseTextOptions Then gc.HeaderCell.Style.Alignment = ToAlignment(col.AppearanceHeader.TextOptions.HAlignment)
                Columns.Add(gc)
            Next
        End Sub

        Private Shared Function ToAlignment(ByVal h As HorzAlignment) As DataGridViewContentAlignment
            Select Case h
                Case HorzAlignment.Near : Return DataGridViewContentAlignment.MiddleLeft
                Case HorzAlignment.Center : Return DataGridViewContentAlignment.MiddleCenter
                Case HorzAlignment.Far : Return DataGridViewContentAlignment.MiddleRight
                Case Else : Return DataGridViewContentAlignment.NotSet
            End Select
        End Function

        ''' <summary>Writes the shown columns' headers and the shown rows, in grid order, to an .xlsx file.</summary>
        Public Sub ExportToXlsx(ByVal path As String)
            Dim cols = Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
            Using wb As New XLWorkbook()
                Dim ws As IXLWorksheet = wb.Worksheets.Add("Sheet1")
                For j As Integer = 0 To cols.Count - 1
                    ws.Cell(1, j + 1).SetValue(cols(j).HeaderText)
                Next
                Dim r As Integer = 1
                For Each row As DataGridViewRow In Rows
                    If row.IsNewRow OrElse Not row.Visible Then Continue For
                    r += 1
                    For j As Integer = 0 To cols.Count - 1
                        Dim v As Object = row.Cells(cols(j).Index).Value
                        If v Is Nothing OrElse IsDBNull(v) Then Continue For
                        Dim cell As IXLCell = ws.Cell(r, j + 1)
                        If TypeOf v Is String Then
                            cell.SetValue(CStr(v))
                        Else
                            cell.Value = v
                            ' Excel's built-in format 22 is the reader's short date and time.
                            If TypeOf v Is Date Then cell.Style.NumberFormat.NumberFormatId = 22
                        End If
                    Next
                Next
                wb.SaveAs(path)
            End Using
        End Sub

    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Base

    Public Enum ShowButtonModeEnum
        [Default]
        ShowAlways
    End Enum

    Public Class BaseView
        Inherits Component

        Public Property Name As String
        Public Property GridControl As GridControl
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Class GridView
        Inherits BaseView
        Implements ISupportInitialize

        Public ReadOnly Property Columns As New List(Of GridColumn)

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ' The designer fills the columns between BeginInit and EndInit, so the grid is built again here.
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If GridControl IsNot Nothing AndAlso GridControl.MainView Is Me Then GridControl.BuildColumns()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Columns

    Public Class GridColumn
        Public Property Name As String
        Public Property FieldName As String
        Public Property Caption As String
        Public Property Visible As Boolean
        ''' <summary>
        ''' Visible and VisibleIndex are separate here, unlike DevExpress, where setting one updates
        ''' the other. A column shows only while Visible is True, and VisibleIndex sets its place.
        ''' </summary>
        Public Property VisibleIndex As Integer = -1
        Public Property Width As Integer
        Public Property MinWidth As Integer
        ''' <summary>
        ''' MaxWidth, FilterMode and ShowButtonMode are only stored, and nothing in this stub reads
        ''' them. DevExpress uses them to cap column width, to choose whether filters match values
        ''' or display text, and to decide when editor buttons show.
        ''' </summary>
        Public Property MaxWidth As Integer
        Public Property FilterMode As ColumnFilterMode
        Public Property ShowButtonMode As ShowButtonModeEnum
        Public ReadOnly Property DisplayFormat As New FormatInfo
        Public ReadOnly Property AppearanceCell As New AppearanceObject
        Public ReadOnly Property AppearanceHeader As New AppearanceObject
    End Class

End Namespace

Namespace DevExpress.Utils

    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    Public Enum FormatType
        None
        DateTime
    End Enum

    Public Enum HKeyPrefix
        [Default]
        Show
    End Enum

    Public Class FormatInfo
        Public Property FormatString As String = ""
        Public Property FormatType As FormatType
    End Class

    Public Class AppearanceObject
        Public ReadOnly Property Options As New AppearanceOptions
        Public ReadOnly Property TextOptions As New TextOptions
    End Class

    Public Class AppearanceOptions
        Public Property UseTextOptions As Boolean
    End Class

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
        Public Property HotkeyPrefix As HKeyPrefix
    End Class

End Namespace
