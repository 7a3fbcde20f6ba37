Imports NorthernApex.Utility
Imports RenroVo.Selsario.Dashboard

Public Class OptionsTests

    <Fact>
    Public Sub OptionsOpenBehindThePassword()
        UseNoDatabase()
        ' The stored code is Security.EncryptStringSHA256 of the password, so typing open sesame
        ' unlocks the options and open sesam does not.
        App.Configuration.InstalledResourceCode = Security.EncryptStringSHA256("open sesame")
        Dim pagesEnabled As New List(Of Boolean)
        ' Notes whether the General tab is enabled each time Options opens, then closes it so the
        ' next click starts clean.
        Dim recordPages As Action(Of Form) = Sub(frm)
                                                 pagesEnabled.Add(CType(frm, frmOptions).tabGeneral.Enabled)
                                                 frm.Close()
                                             End Sub
        Using frm As frmMain = ShowMain()
            ' Cancelling the password prompt opens nothing else.
            Using cancelled As New Dialogs(Dialogs.Click("Cancel"))
                frm.mnuOptions.PerformClick()
                Assert.Equal({"Enter Password"}, cancelled.Texts)
            End Using
            Using rightPassword As New Dialogs(Dialogs.EnterPassword("open sesame"), recordPages)
                frm.mnuOptions.PerformClick()
                Assert.Equal({"Enter Password", "Options"}, rightPassword.Texts)
            End Using
            ' A wrong password brings a warning, answered OK, and Options still opens.
            Using wrongPassword As New Dialogs(Dialogs.EnterPassword("open sesam"), Dialogs.Click("OK"), recordPages)
                frm.mnuOptions.PerformClick()
                Assert.Equal({"Enter Password", "Invalid password, please try again.", "Options"}, wrongPassword.Texts)
            End Using
        End Using
        ' True from the right password, False from the wrong one: the General tab is locked when
        ' the password failed.
        Assert.Equal({True, False}, pagesEnabled)
    End Sub

    <Fact>
    Public Sub OptionsAreFilledFromTheSettingsAndOkSavesThem()
        ' Set and written, so the form and SavedSettings start from the same login.
        SetLogin("server1", "catalog1", "ann", "pw1")
        Dim filled As String() = Nothing
        Dim checked As Boolean
        ' The first answer reads the form, changes the server and clicks OK; the second answers
        ' Yes to the confirmation that follows.
        Using dialogs As New Dialogs(Sub(dlg)
                                         Dim o = CType(dlg, frmOptions)
                                         filled = {o.txtSQLServer.Text, o.txtSqlDatabase.Text, o.txtSQLUserId.Text, o.txtSQLPassword.Text}
                                         checked = o.chkUseSQLLogIn.Checked
                                         o.txtSQLServer.Text = "server2"
                                         o.btnOK.PerformClick()
                                     End Sub, Dialogs.Click("Yes")),
              frm As New frmOptions(False)
            Assert.Equal(DialogResult.OK, frm.ShowDialog())
            ' The changed, untested connection asks to be confirmed.
            Assert.Equal(2, dialogs.Texts.Count)
        End Using
        ' The boxes show the settings as written, and the SQL login box is checked because
        ' integrated security was off.
        Assert.Equal({"server1", "catalog1", "ann", "pw1"}, filled)
        Assert.True(checked)
        ' Read back from the file, so this shows what OK wrote, not the in-memory settings.
        Dim saved = SavedSettings()
        Assert.Equal("server2", saved.RenroVoDataSource)
        Assert.Equal("ann", saved.RenroVoUser)
        Assert.False(saved.RenroVoIntegratedSecurity)
    End Sub

    <Fact>
    Public Sub IntegratedSecurityDisablesTheLoginAndBlanksIt()
        SetLogin("server1", "catalog1", "ann", "pw1")
        Dim panelEnabled As New List(Of Boolean)
        Using dialogs As New Dialogs(Sub(dlg)
                                         Dim o = CType(dlg, frmOptions)
                                         ' Unchecking disables the login panel and checking
                                         ' enables it again; the form is saved unchecked.
                                         o.chkUseSQLLogIn.Checked = False
                                         panelEnabled.Add(o.pnlSQLLogIn.Enabled)
                                         o.chkUseSQLLogIn.Checked = True
                                         panelEnabled.Add(o.pnlSQLLogIn.Enabled)
                                         o.chkUseSQLLogIn.Checked = False
                                         o.btnOK.PerformClick()
                                     End Sub, Dialogs.Click("Yes")),
              frm As New frmOptions(False)
            Assert.Equal(DialogResult.OK, frm.ShowDialog())
        End Using
        Assert.Equal({False, True}, panelEnabled)
        Dim saved = SavedSettings()
        ' Saving with integrated security blanks the user and password in the file.
        Assert.True(saved.RenroVoIntegratedSecurity)
        Assert.Equal("", saved.RenroVoUser)
        Assert.Equal("", saved.RenroVoPassword)
    End Sub

    <Fact>
    Public Sub BlankServerNameIsRefused()
        SetLogin("server1", "catalog1", "ann", "pw1")
        Dim stillOpen As Boolean
        Using dialogs As New Dialogs(Sub(dlg)
                                         Dim o = CType(dlg, frmOptions)
                                         ' With the server blank, OK leaves the form visible with
                                         ' no result, and the one other message the form raises is
                                         ' answered No before Cancel.
                                         o.txtSQLServer.Text = ""
                                         o.btnOK.PerformClick()
                                         stillOpen = o.Visible AndAlso o.DialogResult = DialogResult.None
                                         o.btnCancel.PerformClick()
                                     End Sub, Dialogs.Click("No")),
              frm As New frmOptions(False)
            Assert.Equal(DialogResult.Cancel, frm.ShowDialog())
            Assert.Equal(2, dialogs.Texts.Count)
        End Using
        Assert.True(stillOpen)
        ' The refused change never reached the file.
        Assert.Equal("server1", SavedSettings().RenroVoDataSource)
    End Sub

    <Fact>
    Public Sub NewPasswordIsStoredOnlyBehindTheCurrentOne()
        ' Written first, so the password check and the read-backs below start from the old
        ' password's code.
        App.Configuration.InstalledResourceCode = Security.EncryptStringSHA256("old")
        App.Configuration.Write()
        Dim setPassword = Sub(o As frmOptions, current As String, new1 As String, new2 As String)
                              o.txtCurrentPassword.Text = current
                              o.txtNewPassword1.Text = new1
                              o.txtNewPassword2.Text = new2
                              o.btnSetNewPassword.PerformClick()
                          End Sub
        Dim stored As New List(Of String)
        Using dialogs As New Dialogs(Sub(dlg)
                                         Dim o = CType(dlg, frmOptions)
                                         o.btnSecurity.PerformClick()
                                         ' Wrong current password: a warning, answered OK, and the
                                         ' stored code stays.
                                         setPassword(o, "wrong", "new", "new")
                                         stored.Add(SavedSettings().InstalledResourceCode)
                                         ' New passwords that differ: the second warning, and
                                         ' still no change.
                                         setPassword(o, "old", "new", "newer")
                                         stored.Add(SavedSettings().InstalledResourceCode)
                                         ' Correct and matching: the new code is written to the
                                         ' file at once, though the form is then cancelled.
                                         setPassword(o, "old", "new", "new")
                                         stored.Add(SavedSettings().InstalledResourceCode)
                                         o.btnCancel.PerformClick()
                                     End Sub, Dialogs.Click("OK"), Dialogs.Click("OK")),
              frm As New frmOptions(False)
            frm.ShowDialog()
            ' A warning for the wrong password and one for the mismatch.
            Assert.Equal(3, dialogs.Texts.Count)
        End Using
        Assert.Equal({Security.EncryptStringSHA256("old"), Security.EncryptStringSHA256("old"), Security.EncryptStringSHA256("new")}, stored)
    End Sub

    ''' <summary>
    ''' Writes the settings so the next form and SavedSettings read this login from the file.
    ''' </summary>
    Private Sub SetLogin(server As String, catalog As String, user As String, password As String)
        App.Configuration.RenroVoDataSource = server
        App.Configuration.RenroVoInitialCatalog = catalog
        App.Configuration.RenroVoIntegratedSecurity = False
        App.Configuration.RenroVoUser = user
        App.Configuration.RenroVoPassword = password
        App.Configuration.Write()
    End Sub

End Class
