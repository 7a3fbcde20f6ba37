Namespace RenroVo.Selsario.Dashboard
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnMenu As System.Windows.Forms.Button
    Friend WithEvents cmsMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents gbxSelectData As System.Windows.Forms.GroupBox
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtpEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpBegin As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents DsRenroVo As RenroVo.Selsario.Dashboard.dsRenroVo
    Friend WithEvents gcBadgeActivity As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colBadgeNbr As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAction As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStationName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStationAlias As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colObsError As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTimeIn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTimeOut As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTotalTime As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents lblTitle As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnMenu = New System.Windows.Forms.Button()
        Me.cmsMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbxSelectData = New System.Windows.Forms.GroupBox()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpEnd = New System.Windows.Forms.DateTimePicker()
        Me.dtpBegin = New System.Windows.Forms.DateTimePicker()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.DsRenroVo = New RenroVo.Selsario.Dashboard.dsRenroVo()
        Me.gcBadgeActivity = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colBadgeNbr = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAction = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStationName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStationAlias = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colObsError = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTimeIn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTimeOut = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTotalTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.cmsMenu.SuspendLayout()
        Me.gbxSelectData.SuspendLayout()
        CType(Me.DsRenroVo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gcBadgeActivity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnMenu
        '
        Me.btnMenu.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMenu.BackColor = System.Drawing.Color.LightSteelBlue
        Me.btnMenu.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenu.Image = Global.Resources.ResourceStrings.navigate_down
        Me.btnMenu.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnMenu.Location = New System.Drawing.Point(1020, 2)
        Me.btnMenu.Name = "btnMenu"
        Me.btnMenu.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.btnMenu.Size = New System.Drawing.Size(164, 44)
        Me.btnMenu.TabIndex = 10
        Me.btnMenu.Text = "Menu"
        Me.btnMenu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnMenu.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnMenu.UseVisualStyleBackColor = False
        '
        'cmsMenu
        '
        Me.cmsMenu.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmsMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptions, Me.mnuSep1, Me.mnuExit})
        Me.cmsMenu.Name = "cmsMenu"
        Me.cmsMenu.Size = New System.Drawing.Size(167, 78)
        '
        'mnuOptions
        '
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(166, 34)
        Me.mnuOptions.Text = "Options"
        '
        'mnuSep1
        '
        Me.mnuSep1.Name = "mnuSep1"
        Me.mnuSep1.Size = New System.Drawing.Size(163, 6)
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(166, 34)
        Me.mnuExit.Text = "E&xit"
        '
        'gbxSelectData
        '
        Me.gbxSelectData.Controls.Add(Me.btnRefresh)
        Me.gbxSelectData.Controls.Add(Me.Label2)
        Me.gbxSelectData.Controls.Add(Me.Label1)
        Me.gbxSelectData.Controls.Add(Me.dtpEnd)
        Me.gbxSelectData.Controls.Add(Me.dtpBegin)
        Me.gbxSelectData.Controls.Add(Me.btnExport)
        Me.gbxSelectData.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxSelectData.Location = New System.Drawing.Point(26, 64)
        Me.gbxSelectData.Name = "gbxSelectData"
        Me.gbxSelectData.Size = New System.Drawing.Size(1120, 87)
        Me.gbxSelectData.TabIndex = 19
        Me.gbxSelectData.TabStop = False
        Me.gbxSelectData.Text = "Select Time Period"
        '
        'btnRefresh
        '
        Me.btnRefresh.BackColor = System.Drawing.Color.LightSteelBlue
        Me.btnRefresh.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRefresh.Location = New System.Drawing.Point(761, 28)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(136, 50)
        Me.btnRefresh.TabIndex = 20
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(347, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 21)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "End Date"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(29, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 21)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Begin Date"
        '
        'dtpEnd
        '
        Me.dtpEnd.CustomFormat = ""
        Me.dtpEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpEnd.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpEnd.Location = New System.Drawing.Point(428, 42)
        Me.dtpEnd.Name = "dtpEnd"
        Me.dtpEnd.Size = New System.Drawing.Size(151, 29)
        Me.dtpEnd.TabIndex = 1
        '
        'dtpBegin
        '
        Me.dtpBegin.CustomFormat = ""
        Me.dtpBegin.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpBegin.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpBegin.Location = New System.Drawing.Point(120, 42)
        Me.dtpBegin.Name = "dtpBegin"
        Me.dtpBegin.Size = New System.Drawing.Size(147, 29)
        Me.dtpBegin.TabIndex = 0
        '
        'btnExport
        '
        Me.btnExport.BackColor = System.Drawing.Color.LightSteelBlue
        Me.btnExport.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExport.Location = New System.Drawing.Point(962, 28)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(136, 50)
        Me.btnExport.TabIndex = 17
        Me.btnExport.Text = "Export to Xlsx"
        Me.btnExport.UseVisualStyleBackColor = False
        '
        'DsRenroVo
        '
        Me.DsRenroVo.DataSetName = "dsRenroVo"
        Me.DsRenroVo.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'gcBadgeActivity
        '
        Me.gcBadgeActivity.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gcBadgeActivity.DataMember = "BadgeHours"
        Me.gcBadgeActivity.DataSource = Me.DsRenroVo
        Me.gcBadgeActivity.Location = New System.Drawing.Point(12, 169)
        Me.gcBadgeActivity.MainView = Me.GridView1
        Me.gcBadgeActivity.Name = "gcBadgeActivity"
        Me.gcBadgeActivity.Size = New System.Drawing.Size(1154, 576)
        Me.gcBadgeActivity.TabIndex = 20
        Me.gcBadgeActivity.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colBadgeNbr, Me.colAction, Me.colStationName, Me.colStationAlias, Me.colObsError, Me.colTimeIn, Me.colTimeOut, Me.colTotalTime})
        Me.GridView1.GridControl = Me.gcBadgeActivity
        Me.GridView1.Name = "GridView1"
        '
        'colBadgeNbr
        '
        Me.colBadgeNbr.AppearanceCell.Options.UseTextOptions = True
        Me.colBadgeNbr.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBadgeNbr.AppearanceHeader.Options.UseTextOptions = True
        Me.colBadgeNbr.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBadgeNbr.Caption = "Badge Number"
        Me.colBadgeNbr.FieldName = "BadgeNbr"
        Me.colBadgeNbr.FilterMode = DevExpress.XtraGrid.ColumnFilterMode.DisplayText
        Me.colBadgeNbr.MaxWidth = 110
        Me.colBadgeNbr.MinWidth = 110
        Me.colBadgeNbr.Name = "colBadgeNbr"
        Me.colBadgeNbr.Visible = True
        Me.colBadgeNbr.VisibleIndex = 0
        Me.colBadgeNbr.Width = 110
        '
        'colAction
        '
        Me.colAction.AppearanceCell.Options.UseTextOptions = True
        Me.colAction.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAction.AppearanceHeader.Options.UseTextOptions = True
        Me.colAction.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAction.FieldName = "Action"
        Me.colAction.Name = "colAction"
        '
        'colStationName
        '
        Me.colStationName.AppearanceCell.Options.UseTextOptions = True
        Me.colStationName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStationName.AppearanceHeader.Options.UseTextOptions = True
        Me.colStationName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStationName.FieldName = "StationName"
        Me.colStationName.MaxWidth = 140
        Me.colStationName.MinWidth = 140
        Me.colStationName.Name = "colStationName"
        Me.colStationName.Visible = True
        Me.colStationName.VisibleIndex = 1
        Me.colStationName.Width = 140
        '
        'colStationAlias
        '
        Me.colStationAlias.AppearanceCell.Options.UseTextOptions = True
        Me.colStationAlias.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStationAlias.AppearanceHeader.Options.UseTextOptions = True
        Me.colStationAlias.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStationAlias.FieldName = "StationAlias"
        Me.colStationAlias.MaxWidth = 200
        Me.colStationAlias.MinWidth = 200
        Me.colStationAlias.Name = "colStationAlias"
        Me.colStationAlias.Visible = True
        Me.colStationAlias.VisibleIndex = 2
        Me.colStationAlias.Width = 200
        '
        'colObsError
        '
        Me.colObsError.FieldName = "ObsError"
        Me.colObsError.Name = "colObsError"
        Me.colObsError.Visible = True
        Me.colObsError.VisibleIndex = 3
        Me.colObsError.Width = 167
        '
        'colTimeIn
        '
        Me.colTimeIn.AppearanceCell.Options.UseTextOptions = True
        Me.colTimeIn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTimeIn.AppearanceHeader.Options.UseTextOptions = True
        Me.colTimeIn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTimeIn.DisplayFormat.FormatString = "g"
        Me.colTimeIn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colTimeIn.FieldName = "TimeIn"
        Me.colTimeIn.MaxWidth = 140
        Me.colTimeIn.MinWidth = 140
        Me.colTimeIn.Name = "colTimeIn"
        Me.colTimeIn.Visible = True
        Me.colTimeIn.VisibleIndex = 4
        Me.colTimeIn.Width = 140
        '
        'colTimeOut
        '
        Me.colTimeOut.AppearanceCell.Options.UseTextOptions = True
        Me.colTimeOut.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTimeOut.AppearanceHeader.Options.UseTextOptions = True
        Me.colTimeOut.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTimeOut.DisplayFormat.FormatString = "g"
        Me.colTimeOut.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colTimeOut.FieldName = "TimeOut"
        Me.colTimeOut.MaxWidth = 140
        Me.colTimeOut.MinWidth = 140
        Me.colTimeOut.Name = "colTimeOut"
        Me.colTimeOut.Visible = True
        Me.colTimeOut.VisibleIndex = 5
        Me.colTimeOut.Width = 140
        '
        'colTotalTime
        '
        Me.colTotalTime.AppearanceCell.Options.UseTextOptions = True
        Me.colTotalTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTotalTime.AppearanceHeader.Options.UseTextOptions = True
        Me.colTotalTime.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTotalTime.AppearanceHeader.TextOptions.HotkeyPrefix = DevExpress.Utils.HKeyPrefix.[Show]
        Me.colTotalTime.Caption = "Total Time (Minutes)"
        Me.colTotalTime.FieldName = "TotalTime"
        Me.colTotalTime.MaxWidth = 130
        Me.colTotalTime.MinWidth = 130
        Me.colTotalTime.Name = "colTotalTime"
        Me.colTotalTime.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.colTotalTime.Visible = True
        Me.colTotalTime.VisibleIndex = 6
        Me.colTotalTime.Width = 130
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(392, 17)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(352, 31)
        Me.lblTitle.TabIndex = 21
        Me.lblTitle.Text = "Badge Usage Hourly Activity"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightSkyBlue
        Me.ClientSize = New System.Drawing.Size(1187, 783)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.gcBadgeActivity)
        Me.Controls.Add(Me.gbxSelectData)
        Me.Controls.Add(Me.btnMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "Badge Usage Dashboard"
        Me.cmsMenu.ResumeLayout(False)
        Me.gbxSelectData.ResumeLayout(False)
        Me.gbxSelectData.PerformLayout()
        CType(Me.DsRenroVo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gcBadgeActivity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
