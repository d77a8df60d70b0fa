Imports PCLinkMSChart

''' <summary>
''' Tests the chart tab's scatter control: which chart style each group choice draws, which readings
''' it plots, how a reversed date range is refused, and how the date range combo drives its pickers.
''' </summary>
Public Class ChartPageTests

    ''' <summary>
    ''' Adds the shared readings, shows the chart tab, takes its first control as the chart and
    ''' narrows the date condition to one month, so that each test starts from the same data.
    ''' </summary>
    Private Function showChart(ByVal frm As MainForm) As BGChartScatter
        AddNovemberReadings()
        frm.TabControl1.SelectedTab = frm.tp_Chart
        Dim chart As BGChartScatter = frm.tp_Chart.Controls(0)
        ChooseDates(chart.BgDataCondition1, #11/1/2026#, #11/30/2026#)
        Return chart
    End Function

    ''' <summary>
    ''' Drawn charts are children of the chart's private panel1, which is reached through the Field
    ''' helper.
    ''' </summary>
    Private Function shown(ByVal chart As BGChartScatter) As Control.ControlCollection
        Return CType(Field(chart, "panel1"), Panel).Controls
    End Function

    <Fact>
    Public Sub Chart_DrawsTheChosenTypeRangeAndSlot_InEachStyle()
        WithMainForm(Sub(frm)
                         Dim chart As BGChartScatter = showChart(frm)
                         Choose(chart.BgDataCondition1.cb_MP_Type, CInt(UseMPType.Glucose))
                         Choose(chart.BgDataCondition1.SlotComboBox1.ComboBox1, CInt(MeterSlotType.AC))
                         For Each style As Type In {GetType(LinearTrend), GetType(LinearTrendByTime), GetType(LinearTrendByWeek)}
                             ' The first pass keeps the current group choice and each later pass
                             ' moves one entry down, so the style list must follow the combo's
                             ' order.
                             chart.BgDataCondition1.ChartGroupComboBox1.ComboBox1.SelectedIndex += If(style Is GetType(LinearTrend), 0, 1)
                             Assert.Empty(Answering(Sub() Click(chart.PB_OK)))
                             ' Single asserts that each OK leaves exactly one chart in the panel.
                             Dim drawn As Control = shown(chart).Cast(Of Control).Single
                             Assert.IsType(style, drawn)
                             ' Only the two glucose readings in the AC slot are plotted, in this
                             ' order.
                             Assert.Equal({100.0, 110.0}, CType(drawn, TrendChartBase).Para1DataList.Select(Function(p) p.Value))
                         Next
                     End Sub)
    End Sub

    <Fact>
    Public Sub Chart_WithAllTypesAndSlots_TakesEveryListedTypeAndSlot()
        WithMainForm(Sub(frm)
                         Dim chart As BGChartScatter = showChart(frm)
                         Choose(chart.BgDataCondition1.cb_MP_Type, CInt(UseMPType.All))
                         Choose(chart.BgDataCondition1.SlotComboBox1.ComboBox1, CInt(MeterSlotType.All))
                         Click(chart.PB_OK)
                         Dim drawn As LinearTrend = shown(chart)(0)
                         ' With All chosen for both type and slot, the plot takes four readings of
                         ' more than one test type, in this order.
                         Assert.Equal({100.0, 110.0, 150.0, 0.6}, drawn.Para1DataList.Select(Function(p) p.Value))
                     End Sub)
    End Sub

    <Fact>
    Public Sub Chart_WithFromAfterTo_SaysDateRangeWrong_AndLeavesThePanelEmpty()
        WithMainForm(Sub(frm)
                         Dim chart As BGChartScatter = showChart(frm)
                         Click(chart.PB_OK)
                         ' A valid range draws one chart first, so the later count of zero shows
                         ' that a refused range clears the panel rather than leaving it as it was.
                         Assert.Equal(1, shown(chart).Count)
                         ChooseDates(chart.BgDataCondition1, #11/30/2026#, #11/1/2026#)
                         Assert.Equal({Msg("DateRangeWrong")}, Answering(Sub() Click(chart.PB_OK)))
                         Assert.Equal(0, shown(chart).Count)
                     End Sub)
    End Sub

    <Fact>
    Public Sub ConditionPanel_RangeChoicesSetHideOrFreeThePickers()
        WithMainForm(Sub(frm)
                         frm.TabControl1.SelectedTab = frm.tp_Chart
                         Dim c As BGDataCondition = CType(frm.tp_Chart.Controls(0), BGChartScatter).BgDataCondition1
                         ' Date range value 3 sets a six-month span ending today with From
                         ' disabled; 99 hides the pickers and 100 frees them.
                         Choose(c.CB_Date_Range, 3)
                         Assert.Equal({Today.AddMonths(-6), Today}, {c.DTP_BGFrom.Value.Date, c.DTP_BGTo.Value.Date})
                         Assert.False(c.DTP_BGFrom.Enabled)
                         Choose(c.CB_Date_Range, 99)
                         Assert.False(c.DTP_BGTo.Visible)
                         Choose(c.CB_Date_Range, 100)
                         Assert.True(c.DTP_BGTo.Visible AndAlso c.DTP_BGFrom.Enabled)
                         ' The type combo is bound to rows whose second column holds the type
                         ' number, checked here as 0 to 3 plus 99.
                         Assert.Equal({0, 1, 2, 3, 99}, c.cb_MP_Type.Items.Cast(Of DataRowView).Select(Function(r) CInt(r(1))))
                     End Sub)
    End Sub

End Class
