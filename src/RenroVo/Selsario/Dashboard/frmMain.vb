' Loads badge observations from the database for a date range chosen with two pickers, copies them
' into the ObservationLog table of a local dataset, and pairs each "Time In" with the following
' "Time Out" into BadgeHours rows shown in the grid and exportable to Excel. Load checks the
' license, sets a 30-day default range, binds the grid and refreshes only when the connection
' check passes. CallrefreshAction hands every observation in list order to ShowBadgeHours, which
' keeps the last badge number and a half-built row in fields between calls, so the pairing depends
' on that order. The Options menu asks for a password first.
Imports System.ComponentModel.Design
Imports NorthernApex.Windows.Forms
Imports RenleTro.Logger
Imports DevExpress.XtraPrinting
Imports DevExpress.Utils
Imports System.Management
Imports NorthernApex
Imports System.Data.OleDb

Namespace RenroVo.Selsario.Dashboard
Public Class frmMain

    Private myDB As DBManager = Nothing
    ''' <summary>
    ''' Read after GetObsvByDate as the list of observations to process; Nothing means no records
    ''' were returned.
    ''' </summary>
    Private dtObserv As List(Of dsRenroVo.ObservationLogRow) = Nothing

    Private mphDataset As dsRenroVo
    Private mphObsRow As dsRenroVo.ObservationLogRow
    ''' <summary>
    ''' Badge number of the sequence being paired; starts at 0 and is not reset between refreshes.
    ''' </summary>
    Private mphlastHID As Integer = 0

    ''' <summary>
    ''' Row built across calls from a "Time In" until a matching "Time Out" completes it; Nothing
    ''' when no row is pending.
    ''' </summary>
    Private mphBadgeHoursRow As dsRenroVo.BadgeHoursRow = Nothing
    ''' <summary>
    ''' Set True only when the pending row has a positive total, a nonzero badge and a station,
    ''' which signals it is ready to add.
    ''' </summary>
    Private mphFoundBH As Boolean = False
    Private mphBeginDate As Date = New Date(2999, 12, 31)
    Private mphEndDate As Date = New Date(1900, 1, 1)


    Dim myIntelliLock As clsIntelliLockLicense
    Dim mstrKey As String = String.Empty

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim blnConnected As Boolean

        'Sets the form title to the name and version of the program.
        Me.Text = String.Format("{0} version {1}", My.Application.Info.ProductName, My.Application.Info.Version.ToString)

        'Instantiate the licensing object.
        Me.myIntelliLock = New clsIntelliLockLicense()


        ' When the license check fails, the hardware key is displayed and the form is asked to
        ' close.
        If myIntelliLock.CheckLicense(Me.mstrKey) = False Then
            myIntelliLock.DisplayHardwareKey()
            Me.Close()
        End If

        'Create the new database object
        myDB = New DBManager()

        ' Set beginning date time property and action process
        dtpEnd.Value = Now
        ' The default range is exactly the 30-day maximum the picker handlers enforce.
        dtpBegin.Value = Now.AddDays(-30)

        mphDataset = New dsRenroVo()
        ' The grid shows the BadgeHours table, so rows added by ShowBadgeHours appear directly in
        ' it.
        Me.gcBadgeActivity.DataSource = Me.mphDataset
        Me.gcBadgeActivity.DataMember = "BadgeHours"

        blnConnected = myDB.CheckSQLConnection(Global.DataAccessHelpers.ConnectionHelper.GetConnectionString())
        If blnConnected Then
            ' ObservationLog is cleared here, while BadgeHours is cleared inside
            ' CallrefreshAction.
            mphDataset.ObservationLog.Clear()
            Call CallrefreshAction()
        Else
            BigMessageBox.Show("Configuration Error: RenroVo is unable to connect to the database." & _
               ControlChars.NewLine & "Verify the database configuration.", _
            "Configuration", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End If

    End Sub

    ''' <summary>
    ''' Fetches observations between the two picker values, copies each into ObservationLog and
    ''' feeds it to ShowBadgeHours, which builds the BadgeHours rows.
    ''' </summary>
    Private Sub CallrefreshAction()

        Dim p As dsRenroVo.ObservationLogRow
        Try

            'Obtain all the observations using the DBManager
            If Not myDB.GetObsvByDate(dtpBegin.Value, dtpEnd.Value, dtObserv) Then
                ' On a failed query BadgeHours is left as it was, so the grid keeps the earlier
                ' results.
                BigMessageBox.Show("Configuration Error: Unable to retrieve data from the database." & _
                   ControlChars.NewLine & "Verify your selection criteria.")
                Return
            End If

            ' An empty but non-null list still clears BadgeHours and ends with an empty grid,
            ' without the no-records message.
            If dtObserv IsNot Nothing Then
                Me.mphDataset.BadgeHours.Clear()

                For Each p In dtObserv
                    'Create a new observation log row
                    mphObsRow = Me.mphDataset.ObservationLog.NewObservationLogRow

                    'Associate the values from the database to that of the datarow
                    With mphObsRow
                        .RecordId = p.RecordId
                        .ObservationTime = p.ObservationTime
                        .HIDID = p.HIDID
                        .StationName = p.StationName
                        .Antenna = p.Antenna
                        .ObsType = p.ObsType
                        .Action = p.Action
                        .ErrorCode = p.ErrorCode
                        .Code1 = p.Code1
                    End With

                    'Add the row to the datatable for access to history information
                    mphObsRow.EndEdit()
                    Me.mphDataset.ObservationLog.Rows.Add(mphObsRow)
                    ' Accepting after each add leaves every copied row in the Unchanged state.
                    Me.mphDataset.ObservationLog.AcceptChanges()

                    ShowBadgeHours(p)

                Next
            Else
                BigMessageBox.Show("The specified criteria returned no records." & _
                   ControlChars.NewLine & "Verify your selection criteria.")

            End If


        Catch ex As Exception

            ' Rows added before a failure stay in the tables, so the user is told the list is incomplete.
            AppLogger.LogMsg(LogLevel.Error, "CallRefreshAction {0}", ex.Message)
            BigMessageBox.Show("Error: Unable to show all the records; the list may be incomplete." & _
               ControlChars.NewLine & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Pairs observations into BadgeHours rows. Example: badge 5 "Time In" then "Time Out" 510.4
    ''' minutes later gives TotalTime 510, the row is added and the pending state is reset. A first
    ''' observation of a new badge that is "Time Out" is skipped and does not change mphlastHID.
    ''' </summary>
    Private Sub ShowBadgeHours(ByVal p As dsRenroVo.ObservationLogRow)

        Try

            If mphlastHID <> p.HIDID Then
                If p.Action = "Time Out" Then
                    Exit Sub
                Else
                    mphlastHID = p.HIDID
                End If
            End If



            If p.Action = "Time In" Then

                ' A second "Time In" before any "Time Out" overwrites the same pending row, so
                ' only the latest one is kept.
                If mphBadgeHoursRow Is Nothing Then
                    mphBadgeHoursRow = Me.mphDataset.BadgeHours.NewBadgeHoursRow
                End If

                With mphBadgeHoursRow
                    .BadgeNbr = p.HIDID
                    .Action = p.Action
                    .StationName = p.StationName
                    .StationAlias = p.Code1
                    .TimeIn = p.ObservationTime
                End With

            ElseIf p.Action = "Time Out" Then

                ' A "Time Out" with no pending row is ignored.
                If Not mphBadgeHoursRow Is Nothing Then
                    mphBadgeHoursRow.TimeOut = p.ObservationTime
                    ' Codes 101 and 201 are mapped to the texts below; any other code clears
                    ' ObsError.
                    If p.ErrorCode = 101 Then
                        mphBadgeHoursRow.ObsError = "Forgotten Time Out"
                    ElseIf p.ErrorCode = 201 Then
                        mphBadgeHoursRow.ObsError = "Reset or Power Fail"
                    Else
                        mphBadgeHoursRow.ObsError = ""
                    End If

                    ' If TimeOut is not after TimeIn, no total is set and the row stays pending
                    ' until a later "Time In" overwrites it.
                    If mphBadgeHoursRow.TimeOut > mphBadgeHoursRow.TimeIn Then
                        Dim dts As TimeSpan
                        dts = mphBadgeHoursRow.TimeOut.Subtract(mphBadgeHoursRow.TimeIn)
                        ' Math.Round with no mode rounds halves to even: 90.6 minutes gives 91,
                        ' 90.5 gives 90.
                        mphBadgeHoursRow.TotalTime = Math.Round(dts.TotalMinutes, 0)

                        'Error Trap on badge already active at a particular station.
                        If mphBadgeHoursRow.BadgeNbr <> 0 And mphBadgeHoursRow.StationName <> "" And mphBadgeHoursRow.TotalTime > 0 Then
                            ' A pair of half a minute or less rounds to 0 and is therefore never
                            ' added.
                            mphFoundBH = True
                        End If
                    End If
                End If
            End If

            ' The row is added and the pending state is cleared only after a complete "Time Out".
            If mphFoundBH = True Then
                mphBadgeHoursRow.EndEdit()
                Me.mphDataset.BadgeHours.Rows.Add(mphBadgeHoursRow)
                Me.mphDataset.BadgeHours.AcceptChanges()

                mphBadgeHoursRow = Nothing
                mphFoundBH = False
            End If

        Catch ex As Exception

            ' Errors are only logged, so a failing observation is skipped and the caller's loop
            ' continues.
            AppLogger.LogMsg(LogLevel.Error, "ShowBadgeHours {0}", ex.Message)

        End Try


    End Sub

    ''' <summary>
    ''' Used by anything needing password entry
    ''' to allow entry and check against a known
    ''' encrypted value.
    ''' </summary>
    ''' <param name="EncryptedValidPassword">The encrypted version of 
    ''' what the valid password should be.</param>
    ''' <param name="Cancelled">Optional parameter used to determine
    ''' if the user cancelled the action.</param>
    ''' <returns>True if the entered password matches the valid password.</returns>
    Protected Function CheckPasswordEntry( _
        ByVal EncryptedValidPassword As String, _
        Optional ByRef Cancelled As Boolean = False _
    ) As Boolean

        Dim bOk As Boolean = False

        Using frm As New frmEnterPassword
            If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK _
            Then
                ' The entered text is passed through EncryptStringSHA256 and compared as a string
                ' with the stored value, so the stored value must be in that same form.
                If Utility.Security.EncryptStringSHA256(frm.Password) = EncryptedValidPassword _
                Then
                    bOk = True
                Else
                    MessageBox.Show( _
                        "Invalid password, please try again.", _
                        "Invalid Password Entry", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation _
                    )
                End If
            Else
                ' Cancelled is only ever set to True, so callers must start it at False.
                Cancelled = True
            End If
        End Using

        Return bOk

    End Function

    Private Sub dtpBegin_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpBegin.ValueChanged
        Try

            ' Make sure the period time is only 30 Days
            Dim dts As TimeSpan = dtpEnd.Value.Subtract(dtpBegin.Value)
            ' If the end is over 30 days after the begin or before it, the end is moved to begin
            ' plus 30 days. Setting dtpEnd raises its own handler, which then sees exactly 30 days
            ' and changes nothing.
            If (dts.TotalDays > 30 Or dts.TotalDays < 0) Then
                dtpEnd.Value = dtpBegin.Value.AddDays(30)

            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "dtpBegin_ValueChanged {0}", ex.Message)
        End Try
    End Sub

    Private Sub dtpEnd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpEnd.ValueChanged
        Try
            ' Make sure the period time is only 30 Days
            Dim dts As TimeSpan = dtpEnd.Value.Subtract(dtpBegin.Value)
            If (dts.TotalDays > 30 Or dts.TotalDays < 0) Then
                ' Mirror of the begin handler: the begin is moved to 30 days before the end.
                dtpBegin.Value = dtpEnd.Value.AddDays(-30)
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "dtpEnd_ValueChanged {0}", ex.Message)
        End Try
    End Sub

    Private Sub mnuOptions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOptions.Click

        Dim bPasswordOk As Boolean
        Dim bCancelled As Boolean = False

        bPasswordOk = Me.CheckPasswordEntry( _
        App.Configuration.InstalledResourceCode, _
        bCancelled _
    )

        ' Cancelling skips the options dialog; a wrong password still opens it, with True passed
        ' to frmOptions.
        If Not bCancelled Then
            Using frm As New frmOptions(Not bPasswordOk)
                frm.ShowDialog()
            End Using
        End If

    End Sub

    Private Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub btnRefresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnRefresh.Click

        ' Clears the copied observations before fetching them again for the current picker range.
        mphDataset.ObservationLog.Clear()
        Call CallrefreshAction()

    End Sub

    Private Sub btnExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnExport.Click

        Try
            Using savefiledialog As New SaveFileDialog()
                savefiledialog.Filter = "Export Log (*.xlsx)|*.xlsx"
                savefiledialog.DefaultExt = "xlsx"
                savefiledialog.ShowDialog()

                ' Cancelling the dialog leaves FileName empty, so nothing is exported.
                If savefiledialog.FileName <> "" Then

                    gcBadgeActivity.ExportToXlsx(savefiledialog.FileName)
                    ' Opens the exported file with the application Windows associates with .xlsx.
                    Process.Start(savefiledialog.FileName)

                End If
            End Using
        Catch ex As Exception
            ' Export or open failures are only logged, with no message to the user.
            AppLogger.LogMsg( _
                LogLevel.Error, _
                "Error saving the file: {0}", _
                ex.Message _
            )
        End Try


    End Sub

    Private Sub btnMenu_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnMenu.Click
        ' Shows the menu just below the bottom-left corner of the button.
        cmsMenu.Show(btnMenu.PointToScreen(New Point(0, btnMenu.Height)), ToolStripDropDownDirection.BelowRight)
    End Sub

End Class
End Namespace
