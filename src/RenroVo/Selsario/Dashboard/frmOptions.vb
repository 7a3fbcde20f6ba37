' Options dialog for editing the SQL Server connection settings and the installed password, saving
' both through App.Configuration. Each menu button in tlpMenu is tied to a tab page in tbcPanels
' by name, so "btnX" shows "tabX" and the header label takes the button's text. Field checks go
' through a FormValidator created in OnLoad, and its registrations follow the SQL-login checkbox.
' OK runs ValidateSettings and then SaveSettings before closing. The connection string captured at
' load, or after a successful test, is the baseline, and OK asks for confirmation when the current
' fields build a different one.
Imports NorthernApex.Windows.Forms
Imports NorthernApex.Utility
Imports System.Data.SqlClient
Imports System.Net.NetworkInformation
Imports DataAccessHelpers

Namespace RenroVo.Selsario.Dashboard
Public Class frmOptions
#Region " Declarations "
    ''' <summary>
    ''' Tab currently shown. ActivatePanel compares against it so that re-selecting the same tab
    ''' does nothing.
    ''' </summary>
    Private mActivePanel As TabPage = Nothing
    ''' <summary>
    ''' When True, OnLoad disables every tab page, so the settings can be seen but not edited.
    ''' </summary>
    Private mViewOnly As Boolean = False
    Private mValidator As FormValidator
    ''' <summary>
    ''' Baseline connection string. It is set in InitializeValidation, replaced after each
    ''' successful TestConnection, and compared in ValidateSettings.
    ''' </summary>
    Private mRenroVoDbConString As String = ""
#End Region


#Region " Public Methods "

    Public Sub New(ByVal ViewOnly As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        mViewOnly = ViewOnly
    End Sub

#End Region


#Region " Event Overrides "
    ' The OnLoad method is called when a form is loading. It is the normal place to put setup code.
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim o As Control

        MyBase.OnLoad(e)

        ' Iterates as Control because only Enabled is needed; each TabPage is a Control.
        For Each o In tbcPanels.TabPages
            o.Enabled = Not mViewOnly
        Next

        ' Clearing the active tab ensures the first ActivatePanel call always switches tabs and
        ' sets the label.
        mActivePanel = Nothing
        SelectMenuButton(btnGeneral)
        ' SelectMenuButton already shows the General tab, so this call finds it active and changes
        ' nothing.
        ShowPanelForButton(btnGeneral)

        ' The validator must exist before InitializeValidation, because setting
        ' chkUseSQLLogIn.Checked there can raise CheckedChanged, whose handler uses mValidator.
        mValidator = New FormValidator()
        AddHandler mValidator.MovingFocusToControl, AddressOf mValidator_MovingFocusToControl
        InitializeValidation()
    End Sub
#End Region


#Region " Event Handlers "

    Private Sub btnSetNewPassword_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSetNewPassword.Click
        ' The stored InstalledResourceCode is a SHA-256 result, so the typed password is hashed
        ' before comparing. Nothing is changed unless both this check and the match between the
        ' two new entries pass.
        If NorthernApex.Utility.Security.EncryptStringSHA256(txtCurrentPassword.Text) = App.Configuration.InstalledResourceCode Then
            If txtNewPassword1.Text = txtNewPassword2.Text Then
                ' Only the hash of the new password is stored, and it is written to the
                ' configuration at once rather than waiting for OK.
                App.Configuration.InstalledResourceCode = NorthernApex.Utility.Security.EncryptStringSHA256(txtNewPassword1.Text)
                App.Configuration.Write()
                txtCurrentPassword.Text = Nothing
                txtNewPassword1.Text = Nothing
                txtNewPassword2.Text = Nothing
            Else
                BigMessageBox.Show("", "Security", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
            End If
        Else
            BigMessageBox.Show("", "Security", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' Settings are saved and the dialog closed only when every check passes or the user
        ' confirms past a warning.
        If ValidateSettings() Then
            SaveSettings()
            DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Public Sub mValidator_MovingFocusToControl(ByVal Ctrl As Control)
        ' Brings the invalid control's tab into view. If the control's direct parent is not a
        ' TabPage, TryCast returns Nothing and the tab stays as it is.
        ActivatePanel(TryCast(Ctrl.Parent, TabPage), Nothing)
    End Sub

    Private Sub MenuButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGeneral.Click, btnDatabase.Click, btnZebra.Click, btnSecurity.Click, btnTagData.Click, btnShifts.Click
        Dim btn As Button = TryCast(sender, Button)
        ' SelectMenuButton also shows the matching tab through ShowPanelForButton.
        SelectMenuButton(btn)
    End Sub

    Private Sub Password_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtNewPassword1.GotFocus, txtNewPassword2.GotFocus, txtCurrentPassword.GotFocus
    End Sub

    Private Sub CheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim chk As CheckBox = CType(sender, CheckBox)
        If chk.Checked Then
            chk.Image = Global.Resources.ResourceStrings.CheckSmall
        Else
            chk.Image = Global.Resources.ResourceStrings.DeleteSmall
        End If
    End Sub

    Private Sub btnTestConnection_Click(ByVal sender As Object, ByVal e As EventArgs)
        btnTestConnectionString.Enabled = False
        TestConnection(GetConnectionString())
        ' TestConnection catches every exception, so this line is always reached and the button is
        ' re-enabled.
        btnTestConnectionString.Enabled = True
    End Sub

    Private Sub chkUseSQLLogIn_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkUseSQLLogIn.CheckedChanged
        ' Login fields must not be blank only while SQL login is in use. With integrated security
        ' they are dropped from the validator.
        pnlSQLLogIn.Enabled = chkUseSQLLogIn.Checked
        If chkUseSQLLogIn.Checked Then
            mValidator.AddNotBlank(txtSQLUserId, App.Configuration.RenroVoUser)
            mValidator.AddNotBlank(txtSQLPassword, App.Configuration.RenroVoPassword)
        Else
            mValidator.RemoveControl(txtSQLUserId)
            mValidator.RemoveControl(txtSQLPassword)
        End If
    End Sub

    Private Sub btnTestConnectionString_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTestConnectionString.Click
        btnTestConnectionString.Enabled = False
        TestConnection(GetConnectionString())
        btnTestConnectionString.Enabled = True
    End Sub

#End Region


#Region " Private Methods "

    Private Sub InitializeValidation()
        mValidator.AddNotBlank(txtSQLServer, App.Configuration.RenroVoDataSource)
        mValidator.AddNotBlank(txtSqlDatabase, App.Configuration.RenroVoInitialCatalog)
        mValidator.AddNotBlank(txtSQLUserId, App.Configuration.RenroVoUser)
        mValidator.AddNotBlank(txtSQLPassword, App.Configuration.RenroVoPassword)
        ' The stored flag is the inverse of this checkbox. Checked means SQL login, and unchecked
        ' means integrated security.
        chkUseSQLLogIn.Checked = Not App.Configuration.RenroVoIntegratedSecurity
        ' Takes the baseline after the checkbox is set, so it reflects the loaded configuration
        ' exactly.
        mRenroVoDbConString = GetConnectionString()
    End Sub

    Private Function ValidateSettings() As Boolean
        ' AndAlso shows the prompt only when the server is invalid. Answering Yes accepts the
        ' blank value and continues.
        If Not mValidator.IsControlValid(txtSQLServer) AndAlso MessageBox.Show("", "", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then
            SelectMenuButton(btnGeneral)
            txtSQLServer.Select()
            Return False
        End If

        If Not mValidator.IsControlValid(txtSqlDatabase) AndAlso MessageBox.Show("", "", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then
            SelectMenuButton(btnGeneral)
            txtSqlDatabase.Select()
            Return False
        End If

        ' Missing credentials cannot be confirmed past. They always block saving while SQL login
        ' is checked.
        If chkUseSQLLogIn.Checked Then
            If Not mValidator.IsControlValid(txtSQLUserId) Then
                MessageBox.Show("", "", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                SelectMenuButton(btnGeneral)
                txtSQLUserId.Select()
                Return False
            End If

            If Not mValidator.IsControlValid(txtSQLPassword) Then
                MessageBox.Show("", "", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                SelectMenuButton(btnGeneral)
                txtSQLPassword.Select()
                Return False
            End If
        End If

        ' Testing the edited settings first updates the baseline, so this prompt is then skipped.
        ' Otherwise the user must confirm the untested change.
        If mRenroVoDbConString <> GetConnectionString() AndAlso BigMessageBox.Show("", "", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions)) <> DialogResult.Yes Then
            SelectMenuButton(btnGeneral)
            txtSqlDatabase.Select()
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub SaveSettings()
        App.Configuration.RenroVoDataSource = txtSQLServer.Text
        App.Configuration.RenroVoInitialCatalog = txtSqlDatabase.Text
        ' With integrated security the stored user and password are blanked rather than kept.
        App.Configuration.RenroVoIntegratedSecurity = Not chkUseSQLLogIn.Checked
        If chkUseSQLLogIn.Checked Then
            App.Configuration.RenroVoUser = txtSQLUserId.Text
            App.Configuration.RenroVoPassword = txtSQLPassword.Text
        Else
            App.Configuration.RenroVoUser = ""
            App.Configuration.RenroVoPassword = ""
        End If
        App.Configuration.Write()
    End Sub

    Private Sub ShowPanelForButton(ByVal btn As Button)
        If btn IsNot Nothing Then
            ' Strips the three-character prefix. For example, btnDatabase becomes "Database",
            ' which selects tabDatabase. Names shorter than three characters make Substring throw.
            Dim panel As TabPage = TryCast(FindControl(tbcPanels, "tab" & btn.Name.Substring(3)), TabPage)
            ActivatePanel(panel, btn)
        End If
    End Sub

    Private Sub ActivatePanel(ByVal panel As TabPage, ByVal btn As Button)
        If panel IsNot Nothing AndAlso Not panel.Equals(mActivePanel) Then
            tbcPanels.SelectedTab = panel
            mActivePanel = panel

            If btn Is Nothing Then
                ' Used when a tab is activated without a button, for example from the validator:
                ' tabShifts maps back to btnShifts to fill the label.
                btn = FindMenuButton(tlpMenu, GetButtonName(panel))
            End If

            If btn IsNot Nothing Then
                lblOptionName.Text = btn.Text & ""
            Else
                lblOptionName.Text = ""
            End If
        End If
    End Sub

    Private Function FindMenuButton(ByVal menu As TableLayoutPanel, ByVal name As String) As Button
        If menu Is Nothing Then
            Return Nothing
        Else
            Return TryCast(FindControl(menu, name), Button)
        End If
    End Function

    ''' <summary>
    ''' Checks all direct children first and then searches each child's subtree in turn. The first
    ''' match by exact name is returned, or Nothing if no control has that name.
    ''' </summary>
    Private Function FindControl(ByVal parent As Control, ByVal name As String) As Control
        For Each ctrl As Control In parent.Controls
            If ctrl.Name = name Then
                Return ctrl
            End If
        Next

        For Each child As Control In parent.Controls
            Dim found As Control = FindControl(child, name)
            If found IsNot Nothing Then
                Return found
            End If
        Next

        Return Nothing
    End Function

    Private Function GetButtonName(ByVal panel As TabPage) As String
        Return "btn" & panel.Name.Substring(3)
    End Function

    Private Sub SelectMenuButton(ByVal btn As Button)
        ' Every control in tlpMenu must be a Button, or the cast in this loop throws. All buttons
        ' are reset before one is highlighted.
        For Each menuButton As Button In tlpMenu.Controls
            menuButton.BackColor = SystemColors.Control
        Next

        If btn IsNot Nothing Then
            btn.BackColor = Color.LightGreen
            ShowPanelForButton(btn)
        End If
    End Sub

    Private Sub TestConnection(ByVal connectionString As String)
        Try
            Using con As New SqlConnection()
                con.ConnectionString = connectionString
                ' Opening and closing the connection at once only proves the server, database and
                ' credentials are accepted.
                con.Open()
                con.Close()
            End Using
            ' Reached only when Open succeeded, so the baseline records only strings that have
            ' connected.
            mRenroVoDbConString = connectionString
            MessageBox.Show("", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Catch ex As SqlException
            MessageBox.Show(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

    Private Sub PingHost(ByVal host As String)
        Try
            Dim pinger As New Ping()
            ' The host is trimmed, and the ping waits at most 5000 milliseconds. A non-success
            ' status is shown by name.
            Dim reply As PingReply = pinger.Send(host.Trim(), 5000)
            If reply.Status = IPStatus.Success Then
                BigMessageBox.Show("", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
            Else
                BigMessageBox.Show("" & reply.Status.ToString(), "", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
            End If
        Catch ex As Exception
            BigMessageBox.Show(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
        End Try
    End Sub

    Private Function GetConnectionString() As String
        ' Built from the current control values, so it shows unsaved edits. The
        ' integrated-security argument is the inverse of the checkbox.
        Return ConnectionHelper.BuildConnectionString(txtSQLServer.Text, txtSqlDatabase.Text, Not chkUseSQLLogIn.Checked, txtSQLUserId.Text, txtSQLPassword.Text)
    End Function

#End Region

End Class
End Namespace
