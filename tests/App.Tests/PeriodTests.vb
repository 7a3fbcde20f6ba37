Imports RenroVo.Selsario.Dashboard
Public Class PeriodTests

    <Fact>
    Public Sub MovingOneDateMoreThan30DaysAwayPullsTheOther()
        UseNoDatabase()
        Using frm As frmMain = ShowMain()
            Dim endDate As Date = frm.dtpEnd.Value
            ' Begin 45 days before end is more than 30 days away, so the end date is pulled back
            ' to begin plus 30.
            frm.dtpBegin.Value = endDate.AddDays(-45)
            Assert.Equal(frm.dtpBegin.Value.AddDays(30), frm.dtpEnd.Value)

            ' Likewise an end 40 days after begin pulls begin to end minus 30.
            frm.dtpEnd.Value = frm.dtpBegin.Value.AddDays(40)
            Assert.Equal(frm.dtpEnd.Value.AddDays(-30), frm.dtpBegin.Value)

            ' A begin date past the end date moves the end date 30 days after it.
            Dim pastEnd As Date = frm.dtpEnd.Value.AddDays(5)
            frm.dtpBegin.Value = pastEnd
            Assert.Equal(pastEnd.AddDays(30), frm.dtpEnd.Value)
        End Using
    End Sub

End Class
