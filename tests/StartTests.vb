''' <summary>
''' Checks that starting the main window creates the database file and loads the seeded profile,
''' soft setting and meter list. It also checks that each tab page holds its expected control.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Start_MakesTheDatabase_LoadsTheSeededRows_AndCreatesThePages()
        WithMainForm(Sub(frm)
                         Assert.True(File.Exists(MainForm.DBFile))
                         Assert.Same(frm, MainForm.Default)
                         Assert.Equal("User", dr_Now_UserProfile("UserName"))
                         Assert.Equal(111L, dt_SoftSetting.Rows(0)("DBVersion"))
                         ' The seeded meter list has 19 rows.
                         Assert.Equal(19, dt_AllMeter.Rows.Count)
                         Assert.IsType(Of UC_Meter)(frm.tp_Meter.Controls.OfType(Of UC_Meter).Single)
                         Assert.IsType(Of BGChartScatter)(frm.tp_Chart.Controls(0))
                         Assert.IsType(Of BGPrintReport)(frm.tp_Report.Controls(0))
                         Assert.Same(frm.BPDataCondition1, frm.tp_BP.Controls(0))
                     End Sub)
    End Sub

End Class
