Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Windows.Forms

''' <summary>
''' Runs the report page against readings inserted straight into MResult and inspects the Crystal
''' report the viewer window received. runReport selects the page, sets dates and all slots, and
''' clicks OK. It uses Answering's handler to capture the viewer's report source and to check its
''' picture and listing. The tests then read the report's tables and parameters, or confirm that no
''' viewer opened.
''' </summary>
Public Class ReportPageTests

    ''' <summary>
    ''' Runs the report for November with all slots and returns the report the viewer showed and
    ''' what the program said.
    ''' </summary>
    Private Function runReport(ByVal frm As MainForm, ByVal dFrom As Date, ByVal dTo As Date, ByRef said As List(Of String)) As ReportDocument
        ' The inserted rows include one from October, one subtype-2 reading and one for user 2.
        ' None of these should reach the listing.
        AddNovemberReadings()
        frm.TabControl1.SelectedTab = frm.tp_Report
        Dim page As BGPrintReport = frm.tp_Report.Controls(0)
        Dim condition As BGDataCondition = Field(page, "BgDataCondition1")
        ChooseDates(condition, dFrom, dTo)
        Choose(condition.SlotComboBox1.ComboBox1, CInt(MeterSlotType.All))
        Dim shown As ReportDocument = Nothing
        ' Message boxes are only recorded. The handler looks only at a ReportViewForm, and any
        ' assertion failure there is rethrown by Answering after the click.
        said = Answering(Sub() Click(page.PB_OK),
                         Sub(f)
                             If Not TypeOf f Is ReportViewForm Then Return
                             Dim viewer As CrystalReportViewer = CType(f, ReportViewForm).CrystalReportViewer1
                             shown = viewer.ReportSource
                             Assert.NotNull(viewer.Picture.Image)
                             ' Three rows: user 1's subtype-1 readings from November.
                             Assert.Equal(3, viewer.Listing.Rows.Count)
                         End Sub)
        ' shown stays Nothing when no viewer opens.
        Return shown
    End Function

    Private Function parameter(ByVal report As ReportDocument, ByVal name As String) As Object
        ' Single throws if the parameter is missing or appears twice.
        Return report.ParameterValues.Single(Function(p) p.Key = name).Value
    End Function

    <Fact>
    Public Sub Report_ShowsChartListingProfileAndStatistics_InTheUsersUnit()
        WithMainForm(Sub(frm)
                         My.Settings.GlucoseUnit = GlucoseUnit.mmol_L
                         Try
                             Dim said As List(Of String) = Nothing
                             Dim report As ReportDocument = runReport(frm, #11/1/2026#, #11/30/2026#, said)
                             ' On success the only window is the viewer, recorded by its title.
                             Assert.Equal({Teldalor.MainForm.APP_Title}, said)

                             Assert.IsType(Of Report.BGReport)(report)
                             Assert.True(CType(report.DataSource.Tables("Images").Rows(0)(0), Byte()).Length > 0)
                             ' Newest first, converted to mmol/L at about one eighteenth: 150
                             ' becomes 8.3, 110 becomes 6.1 and 100 becomes 5.6.
                             Assert.Equal({"2026/11/03 13:00 8.3", "2026/11/03 08:00 6.1", "2026/11/02 08:00 5.6"},
                                          report.DataSource.Tables("MPDataResult").Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1) & " " & r(3)))
                             Assert.Equal("User", parameter(report, "UserName"))
                             Assert.Equal("170.0 cm", parameter(report, "Height"))
                             Assert.Equal("mmol/L", parameter(report, "BG_Unit"))
                             Assert.Equal("10", parameter(report, "UTraget"))
                             ' The mean of 100, 110 and 150 is 120 mg/dL, which is 6.7 mmol/L.
                             ' None of the three lies above the target and all three lie within
                             ' it, hence P3 of 100.0%.
                             Assert.Equal({3.0F, 6.7F, 8.3F, 0.0F, 3.0F}, {"N1", "AVG1", "Max1", "N2", "N3"}.Select(Function(n) CSng(parameter(report, n))))
                             Assert.Equal("100.0%", parameter(report, "P3"))
                         Finally
                             My.Settings.GlucoseUnit = GlucoseUnit.mg_dL
                         End Try
                     End Sub)
    End Sub

    <Fact>
    Public Sub Report_WithFromAfterTo_SaysDateRangeWrong_AndOpensNoViewer()
        WithMainForm(Sub(frm)
                         Dim said As List(Of String) = Nothing
                         ' A From date after the To date leaves runReport returning Nothing, with
                         ' the date-range message as the only thing said.
                         Assert.Null(runReport(frm, #11/30/2026#, #11/1/2026#, said))
                         Assert.Equal({Msg("DateRangeWrong")}, said)
                     End Sub)
    End Sub

End Class
