Imports RenroVo.Selsario.Dashboard

Public Class TestConnectionTests

    <Fact>
    Public Sub TestConnectionReportsSuccessOrTheError()
        UseNoDatabase()
        ' The saved user is written first; the values typed below replace it.
        App.Configuration.RenroVoUser = "nobody"
        App.Configuration.Write()
        Dim test = Sub(o As frmOptions, password As String)
                       o.txtSQLServer.Text = Server
                       o.txtSqlDatabase.Text = Catalog
                       o.txtSQLUserId.Text = User
                       o.txtSQLPassword.Text = password
                       o.btnTestConnectionString.PerformClick()
                   End Sub
        Using dialogs As New Dialogs(Sub(dlg)
                                         Dim o = CType(dlg, frmOptions)
                                         ' A wrong password shows SQL Server's error, a right one
                                         ' an empty message; each is answered OK.
                                         test(o, "wrong")
                                         test(o, Password)
                                         ' Values that have just passed the test are saved without asking.
                                         o.btnOK.PerformClick()
                                     End Sub, Dialogs.Click("OK"), Dialogs.Click("OK")),
              frm As New frmOptions(False)
            Assert.Equal(DialogResult.OK, frm.ShowDialog())
            Assert.Equal(3, dialogs.Texts.Count)
            ' Texts(0) is the Options form's title; the error names the user typed into the form.
            Assert.Contains("Login failed for user 'renrovo'", dialogs.Texts(1))
            Assert.Equal("", dialogs.Texts(2))
        End Using
        ' The server typed for the test was saved.
        Assert.Equal(Server, SavedSettings().RenroVoDataSource)
    End Sub

End Class
