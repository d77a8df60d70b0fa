''' <summary>
''' Runs the main form's blood pressure tab and export button inside WithMainForm, checking the
''' state of the controls after each choice. The export test first adds the shared readings, then
''' fills the Export dialog through the handler it passes to Answering.
''' </summary>
Public Class BPAndExportTests

    <Fact>
    Public Sub BloodPressurePanel_RangeChoicesMoveThePickers()
        WithMainForm(Sub(frm)
                         frm.TabControl1.SelectedTab = frm.tp_BP
                         Dim c As BPDataCondition = frm.BPDataCondition1
                         Assert.True(c.BpChartGroupComboBox1.Visible)
                         Assert.Equal(3, c.BpChartGroupComboBox1.ComboBox1.Items.Count)

                         Choose(c.CB_DataRange, 2)
                         ' Range value 2 sets From to two months back and To to today, compared by
                         ' date only, and leaves From disabled.
                         Assert.Equal({Today.AddMonths(-2), Today}, {c.DTP_BGFrom.Value.Date, c.DTP_BGTo.Value.Date})
                         Assert.False(c.DTP_BGFrom.Enabled)
                         ' Value 99 hides the From picker, and value 100 shows it again with both
                         ' pickers enabled for a free range.
                         Choose(c.CB_DataRange, 99)
                         Assert.False(c.DTP_BGFrom.Visible)
                         Choose(c.CB_DataRange, 100)
                         Assert.True(c.DTP_BGFrom.Visible AndAlso c.DTP_BGFrom.Enabled AndAlso c.DTP_BGTo.Enabled)

                         ' Time range value 2 sets a fixed span, compared as HH:mm text, and
                         ' disables the start picker.
                         Choose(c.CB_TimeRange, 2)
                         Assert.Equal({"12:00", "23:59"}, {c.DateTimePicker1.Value.ToString("HH:mm"), c.DateTimePicker2.Value.ToString("HH:mm")})
                         Assert.False(c.DateTimePicker1.Enabled)
                     End Sub)
    End Sub

    <Fact>
    Public Sub Export_WritesTheUsersReadingsToTheChosenPath_AndCancelWritesNothing()
        WithMainForm(Sub(frm)
                         AddNovemberReadings()
                         Dim sPath As String = Path.Combine(Path.GetTempPath(), "teldalor-export.csv")
                         File.Delete(sPath)
                         Dim said As List(Of String) = Answering(Sub() Click(frm.btn_Export),
                                                                 Sub(f)
                                                                     If TypeOf f Is Export Then
                                                                         Assert.EndsWith(".csv", CType(f, Export).tb_Path.Text)
                                                                         CType(f, Export).tb_Path.Text = sPath
                                                                         Click(CType(f, Export).PB_Next)
                                                                     End If
                                                                 End Sub)
                         ' Five rows are reported, which matches the six lines read back: the
                         ' header plus five data lines.
                         Assert.Equal(String.Format(Msg("Msg_ExportOK"), 5, sPath), said.Last)
                         Dim lines As String() = File.ReadAllLines(sPath)
                         Assert.Equal(6, lines.Length)
                         Assert.StartsWith("MDate,MTime,", lines(0))
                         Assert.StartsWith("2026/10/20,08:00,0,1,90,", lines(1))

                         ' The file is deleted first so that the cancel case proves something:
                         ' cancelling gives exactly one message and creates no file.
                         File.Delete(sPath)
                         said = Answering(Sub() Click(frm.btn_Export), Sub(f) Click(CType(f, Export).PB_Cancel))
                         Assert.Equal(1, said.Count)
                         Assert.False(File.Exists(sPath))
                     End Sub)
    End Sub

End Class
