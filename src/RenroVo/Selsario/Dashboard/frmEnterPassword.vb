Namespace RenroVo.Selsario.Dashboard
''' <summary>
''' Asks for a password. OK closes it with DialogResult.OK and Password holds what was typed.
''' </summary>
Public Class frmEnterPassword
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created when the field is initialised, before the constructor body sets their text, size and
    ''' place.
    ''' </summary>
    Friend WithEvents txtPassword As New TextBox()
    Friend WithEvents btnOK As New Button()
    Friend WithEvents btnCancel As New Button()

    Public Sub New()
        Dim lblPassword As New Label()
        lblPassword.Text = "Password:"
        lblPassword.Location = New Point(12, 15)
        lblPassword.AutoSize = True
        txtPassword.Location = New Point(90, 12)
        txtPassword.Size = New Size(180, 20)
        ' Shows a masking character in place of each typed letter.
        txtPassword.UseSystemPasswordChar = True
        btnOK.Text = "OK"
        btnOK.Location = New Point(114, 45)
        ' With DialogResult set on the buttons, a click closes a form opened with ShowDialog and
        ' returns that result, with no Click handler.
        btnOK.DialogResult = DialogResult.OK
        btnCancel.Text = "Cancel"
        btnCancel.Location = New Point(195, 45)
        btnCancel.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {lblPassword, txtPassword, btnOK, btnCancel})
        ' Enter acts as OK and Esc as Cancel.
        AcceptButton = btnOK
        CancelButton = btnCancel
        ClientSize = New Size(284, 80)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Enter Password"
    End Sub

    ''' <summary>
    ''' Returns the box's text whichever button closed the form, so check for DialogResult.OK before
    ''' using it.
    ''' </summary>
    Public ReadOnly Property Password As String
        Get
            Return txtPassword.Text
        End Get
    End Property

End Class
End Namespace
