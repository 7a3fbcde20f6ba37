Namespace RenroVo.Selsario.Dashboard
''' <summary>
''' Shows the licence status and this machine's hardware key, so the user can send the key.
''' </summary>
Public Class illAboutBox
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stays empty until the Load handler copies the licence message into it from
    ''' clsIntelliLockLicense.
    ''' </summary>
    Friend WithEvents lblMessage As New Label()
    Friend WithEvents txtHardwareKey As New TextBox()
    Friend WithEvents btnOK As New Button()

    ''' <summary>
    ''' Lays out the dialog in code. The message and key fields stay blank here and are filled only
    ''' when Load runs.
    ''' </summary>
    Public Sub New()
        Dim lblKey As New Label()
        lblKey.Text = "Hardware key:"
        lblKey.Location = New Point(12, 45)
        lblKey.AutoSize = True
        lblMessage.Location = New Point(12, 12)
        lblMessage.Size = New Size(360, 25)
        txtHardwareKey.Location = New Point(110, 42)
        txtHardwareKey.Size = New Size(262, 20)
        ' Read-only stops the key from being edited, but the user can still select it and copy it
        ' to send.
        txtHardwareKey.ReadOnly = True
        btnOK.Text = "OK"
        btnOK.Location = New Point(297, 75)
        Controls.AddRange(New Control() {lblMessage, lblKey, txtHardwareKey, btnOK})
        ' With btnOK as AcceptButton, pressing Enter raises btnOK.Click, so Enter closes the
        ' dialog just as clicking OK does.
        AcceptButton = btnOK
        ClientSize = New Size(384, 110)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Text = "License"
    End Sub

    Private Sub illAboutBox_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Both values are read once, at Load, so the dialog shows the licence state as it stands
        ' when the form is first shown.
        lblMessage.Text = clsIntelliLockLicense.mMessage
        txtHardwareKey.Text = clsIntelliLockLicense.ValidationCode
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Close()
    End Sub

End Class
End Namespace
