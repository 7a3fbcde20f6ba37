Imports RenroVo.Selsario.Dashboard

Public Class BadgeHoursTests

    ''' <summary>
    ''' Shared and read once, so every observation below is an offset from the midnight that began
    ''' the run's day, and the expected grid rows use the same base.
    ''' </summary>
    Private Shared ReadOnly Day As Date = Today

    Private Shared Sub CreateBadgeActivity()
        ' Nine observations: badge 100's pair 40 days back lies outside the default period, badge
        ' 200 opens 3 days back with a Time Out that has nothing before it to pair with, and the
        ' last Time Out carries error code 101.
        CreateObservationLog(
            Observation(1, Day.AddDays(-40).AddHours(8), 100, "North", "Time In", 0, "N-Gate"),
            Observation(2, Day.AddDays(-40).AddHours(9), 100, "North", "Time Out", 0, "N-Gate"),
            Observation(3, Day.AddDays(-3).AddHours(7), 200, "South", "Time Out", 0, "S-Door"),
            Observation(4, Day.AddDays(-3).AddHours(8), 200, "South", "Time In", 0, "S-Door"),
            Observation(5, Day.AddDays(-3).AddHours(12), 200, "South", "Time Out", 0, "S-Door"),
            Observation(6, Day.AddDays(-2).AddHours(10), 100, "North", "Time In", 0, "N-Gate"),
            Observation(7, Day.AddDays(-2).AddHours(10).AddMinutes(45).AddSeconds(40), 100, "North", "Time Out", 0, "N-Gate"),
            Observation(8, Day.AddDays(-1).AddHours(9), 100, "North", "Time In", 0, "N-Gate"),
            Observation(9, Day.AddDays(-1).AddHours(9).AddMinutes(30), 100, "North", "Time Out", 101, "N-Gate"))
    End Sub

    <Fact>
    Public Sub GridShowsOneRowForEachTimeInAndTimeOutPair()
        ' Expected minutes: 8:00 to 12:00 gives 240, 10:00 to 10:45:40 shows as 46, and 9:00 to
        ' 9:30 gives 30, with error 101 shown as Forgotten Time Out.
        CreateBadgeActivity()
        Dim messages As List(Of String) = Nothing
        Using frm As frmMain = ShowMain(messages)
            ' No message means the load connected and found records.
            Assert.Empty(messages)
            ' The Time Out with no Time In before it and the rows before the period are left out.
            Assert.Equal({
                New Object() {200, "South", "S-Door", "", Day.AddDays(-3).AddHours(8), Day.AddDays(-3).AddHours(12), 240},
                New Object() {100, "North", "N-Gate", "", Day.AddDays(-2).AddHours(10), Day.AddDays(-2).AddHours(10).AddMinutes(45).AddSeconds(40), 46},
                New Object() {100, "North", "N-Gate", "Forgotten Time Out", Day.AddDays(-1).AddHours(9), Day.AddDays(-1).AddHours(9).AddMinutes(30), 30}},
                GridRows(frm.gcBadgeActivity))

            ' Ending the period 35 days back leaves only badge 100's first pair in it, 8:00 to
            ' 9:00, so 60 minutes.
            frm.dtpEnd.Value = Day.AddDays(-35)
            ' The refresh reloads the grid for the changed dates.
            frm.btnRefresh.PerformClick()
            Assert.Equal({New Object() {100, "North", "N-Gate", "", Day.AddDays(-40).AddHours(8), Day.AddDays(-40).AddHours(9), 60}},
                         GridRows(frm.gcBadgeActivity))
        End Using
    End Sub

    <Fact>
    Public Sub EmptyPeriodSaysSoAndShowsNoRows()
        ' A single Time In 40 days back, outside the default period, so the query returns no rows.
        CreateObservationLog(Observation(1, Day.AddDays(-40), 100, "North", "Time In", 0, "N-Gate"))
        Dim messages As List(Of String) = Nothing
        Using frm As frmMain = ShowMain(messages)
            Assert.StartsWith("The specified criteria returned no records.", Assert.Single(messages))
            Assert.Empty(GridRows(frm.gcBadgeActivity))
        End Using
    End Sub

    <Fact>
    Public Sub UnreachableDatabaseSaysSoAndShowsNoRows()
        ' Port 1 on the local host, so opening the connection fails at once.
        UseNoDatabase()
        Dim messages As List(Of String) = Nothing
        Using frm As frmMain = ShowMain(messages)
            Assert.StartsWith("Configuration Error: RenroVo is unable to connect to the database.", Assert.Single(messages))
            Assert.Empty(GridRows(frm.gcBadgeActivity))
        End Using
    End Sub

End Class
