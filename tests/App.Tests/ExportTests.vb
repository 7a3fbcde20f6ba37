Imports ClosedXML.Excel
Imports RenroVo.Selsario.Dashboard

Public Class ExportTests

    <Fact>
    Public Sub ExportWritesTheGridToXlsx()
        ' One pair a day back, 8:00 to 9:00, whose Time Out carries error 101, so the sheet should
        ' hold one row of 60 minutes marked Forgotten Time Out.
        CreateObservationLog(Observation(1, Today.AddDays(-1).AddHours(8), 100, "North", "Time In", 0, "N-Gate"),
                             Observation(2, Today.AddDays(-1).AddHours(9), 100, "North", "Time Out", 101, "N-Gate"))
        ' A fresh name in the temp folder, so no earlier file is there to overwrite.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        ' The only dialog expected is Save As; the exact type test skips combo boxes of derived
        ' types and takes the last plain one.
        Using frm As frmMain = ShowMain(),
              dialogs As New Dialogs(Sub(dlg)
                                         ' The Save As dialog: its editable combo box holds the file name.
                                         dlg.Controls.OfType(Of ComboBox)().Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = path
                                         Dialogs.Click("Save")(dlg)
                                     End Sub)
            frm.btnExport.PerformClick()
            ' Just the one dialog opened, so saving raised no message.
            Assert.Equal({"Save As"}, dialogs.Texts)
        End Using
        Using book As New XLWorkbook(path)
            Dim sheet = book.Worksheets.First()
            ' Row 1 carries the grid's column headers in order.
            Assert.Equal({"Badge Number", "StationName", "StationAlias", "ObsError", "TimeIn", "TimeOut", "Total Time (Minutes)"},
                         sheet.Row(1).Cells(1, 7).Select(Function(c) c.GetString()))
            Dim row = sheet.Row(2)
            Assert.Equal(100, row.Cell(1).GetValue(Of Integer)())
            Assert.Equal({"North", "N-Gate", "Forgotten Time Out"}, row.Cells(2, 4).Select(Function(c) c.GetString()))
            Assert.Equal(Today.AddDays(-1).AddHours(8), row.Cell(5).GetDateTime())
            Assert.Equal(Today.AddDays(-1).AddHours(9), row.Cell(6).GetDateTime())
            Assert.Equal(60, row.Cell(7).GetValue(Of Integer)())
            ' Only one data row follows the header.
            Assert.True(sheet.Row(3).IsEmpty())
        End Using
        IO.File.Delete(path)
    End Sub

End Class
