''' <summary>
''' Opening the menu button shows the context menu with its top on screen at the button's bottom
''' edge, and Exit disposes the main window.
''' </summary>
Public Class MenuTests

    <Fact>
    Public Sub MenuOpensUnderTheButtonAndExitCloses()
        UseNoDatabase()
        Dim frm = ShowMain()
        frm.btnMenu.PerformClick()
        Assert.True(frm.cmsMenu.Visible)
        Assert.Equal(frm.btnMenu.PointToScreen(New Point(0, frm.btnMenu.Height)).Y, frm.cmsMenu.Top)
        frm.mnuExit.PerformClick()
        Assert.True(frm.IsDisposed)
    End Sub

End Class
