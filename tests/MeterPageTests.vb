Imports PCLinkMSChart

''' <summary>
''' Exercises the meter page end to end by writing a meter's contents to a temporary file and
''' exposing its path through the TELDALOR_METER_FILE environment variable. Each test runs inside
''' WithMainForm, so it starts the main window on a new database. It prepares the meter with attach,
''' clicks the page's buttons, and collects what the resulting message boxes said through Answering.
''' It then checks the MResult rows, the meter file itself, the choices a second MainForm restores,
''' and the chart. Tests that link by serial port run inside withCOM3.
''' </summary>
Public Class MeterPageTests

    ''' <summary>
    ''' One shared path in the temp directory, overwritten by every attach call.
    ''' </summary>
    Private ReadOnly meterFile As String = Path.Combine(Path.GetTempPath(), "teldalor-meter.txt")

    ''' <summary>
    ''' Six R= records, where the third and fourth share the time 2026/12/03 07:15. The download
    ''' test expects five stored rows, with the fourth record's 42 and 7 folded into the third row.
    ''' </summary>
    Private Const Meter As String =
        "ProjectNo=4238" & vbLf &
        "Link=HID" & vbLf &
        "R=0,2026/12/01 08:00,BG,120,0,0,1,1,0" & vbLf &
        "R=0,2026/12/02 12:30,BG,180,0,0,2,1,0" & vbLf &
        "R=0,2026/12/03 07:15,BG,95,0,0,0,1,0" & vbLf &
        "R=0,2026/12/03 07:15,BG,42,0,0,3,7,0" & vbLf &
        "R=0,2026/12/04 09:00,BP,130,85,70,0,0,0" & vbLf &
        "R=0,2026/12/05 21:00,TEMP,36.6,22.5,0,0,0,0" & vbLf

    ''' <summary>
    ''' Attaches a meter file (the TD-4238's by default) and picks that meter on the meter page,
    ''' linked by cable.
    ''' </summary>
    Private Sub attach(ByVal frm As MainForm, Optional ByVal sMeter As String = Meter, Optional ByVal sName As String = "TD-4238")
        ' The file is written before the variable is set and before the meter is picked, so the
        ' file is complete by the time the meter page sees the selection.
        File.WriteAllText(meterFile, sMeter)
        Environment.SetEnvironmentVariable("TELDALOR_METER_FILE", meterFile)
        ' The selection is made by item text, so sName must match a CB_Meter entry exactly.
        frm.UC_Meter1.CB_Meter.SelectedItem = sName
    End Sub

    <Fact>
    Public Sub Download_SavesTheReadingsAsTheMeterGivesThem_AndTheChartShowsTheGlucose()
        WithMainForm(Sub(frm)
                         attach(frm)
                         ' The count is 5, not 6, because the two records with the same timestamp
                         ' end up in one row.
                         Dim said As List(Of String) = Answering(Sub() Click(frm.btn_Download))
                         Assert.Equal({String.Format(Msg("Msg_DownloadCount"), 5)}, said)

                         Assert.Equal(9L, dr_Now_UserProfile("MeterNo"))
                         Dim dt As DataTable = DB.getDataTable("select * from MResult order by AutoNo")
                         ' The expected rows show the stored mapping. BG becomes type 0 with
                         ' subtype 1, BP becomes 1/0, and TEMP becomes 2/0 with 36.6 stored as
                         ' 366. Every row gets MeterNo 9, and the third row takes SValue1 42 from
                         ' its same-time twin.
                         Assert.Equal({"2026/12/01|08:00|0|1|120|1|9|0", "2026/12/02|12:30|0|1|180|2|9|0", "2026/12/03|07:15|0|1|95|0|9|42",
                                       "2026/12/04|09:00|1|0|130|0|9|0", "2026/12/05|21:00|2|0|366|0|9|0"},
                                      dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r("MDate"), r("MTime"), r("PParasType"), r("PParasSubType"), r("PValue1"), r("PMeterSlotType"), r("MeterNo"), r("SValue1"))))
                         Assert.Equal(7L, dt.Rows(2)("SMPType"))
                         ' Every row belongs to the seeded user 1 and carries today's date as its
                         ' save time.
                         Assert.True(dt.Rows.Cast(Of DataRow).All(Function(r) r("UserNo").Equals(1L) AndAlso r("SaveDTime").ToString.StartsWith(DateTime2String_Date(Now))))

                         ' A second window started on the same database must show TD-4238 again,
                         ' which shows the meter choice outlives the first window.
                         Using again As New MainForm
                             again.Show()
                             Assert.Equal("TD-4238", again.UC_Meter1.CB_Meter.Text)
                         End Using

                         frm.TabControl1.SelectedTab = frm.tp_Chart
                         Dim chart As BGChartScatter = frm.tp_Chart.Controls(0)
                         ' Choose raises SelectionChangeCommitted, so the panel reacts as if a
                         ' user had picked the value. 99 is the value listed last in the slot
                         ' list, the all-slots entry.
                         Choose(chart.BgDataCondition1.CB_Date_Range, 99)
                         Choose(chart.BgDataCondition1.SlotComboBox1.ComboBox1, 99)
                         Click(chart.PB_OK)
                         ' panel1 is reached by reflection. The chart is the first control in it
                         ' once OK has been clicked.
                         Dim shown As LinearTrend = CType(Field(chart, "panel1"), Panel).Controls(0)
                         ' Only the three BG values appear. The BP and TEMP rows and the folded 42
                         ' are absent.
                         Assert.Equal({120.0, 180.0, 95.0}, shown.Para1DataList.Select(Function(p) p.Value))
                     End Sub)
    End Sub

    <Fact>
    Public Sub ClearMemory_EmptiesTheMeter_AndSetClock_WritesTheTime()
        WithMainForm(Sub(frm)
                         attach(frm)
                         Assert.Equal({Msg("Msg_ClearOK")}, Answering(Sub() Click(frm.btn_ClearMemory)))
                         ' Clearing memory removes every R= line from the file.
                         Assert.DoesNotContain(File.ReadAllLines(meterFile), Function(l) l.StartsWith("R="))

                         Assert.Equal({Msg("Msg_SetClockOK")}, Answering(Sub() Click(frm.btn_SetClock)))
                         ' The Clock= line must begin with today's date.
                         Assert.Contains(File.ReadAllLines(meterFile), Function(l) l.StartsWith("Clock=" & DateTime2String_Date(Now)))
                         ' After the clear, a download reports no data and stores no rows.
                         Assert.Equal({Msg("Msg_NoDataInMeter")}, Answering(Sub() Click(frm.btn_Download)))
                         Assert.Equal(0, DB.getDataTable("select * from MResult").Rows.Count)
                     End Sub)
    End Sub

    <Fact>
    Public Sub WithNoMeter_EachButtonSaysComError_AndChangesNothing()
        WithMainForm(Sub(frm)
                         attach(frm)
                         ' The meter stays selected, but the variable is cleared, so every button
                         ' must fail with a communication error. The assertions that follow check
                         ' that the file kept its exact text and that nothing was stored.
                         Environment.SetEnvironmentVariable("TELDALOR_METER_FILE", Nothing)
                         For Each b As Button In {frm.btn_Download, frm.btn_ClearMemory, frm.btn_SetClock}
                             Assert.Equal({Msg("Msg_ComError")}, Answering(Sub() Click(b)))
                         Next
                         Assert.Equal(Meter, File.ReadAllText(meterFile))
                         Assert.Equal(0, DB.getDataTable("select * from MResult").Rows.Count)
                     End Sub)
    End Sub

    ''' <summary>
    ''' Runs body with the main window started and a serial port COM3: Mono lists /dev/ttyS3 as
    ''' COM3, and a plain file there serves when the machine has no such port.
    ''' </summary>
    Private Sub withCOM3(ByVal body As Action(Of MainForm))
        ' madePort is true only when this test created the path, so the Finally block deletes
        ' nothing the machine already had.
        Dim madePort As Boolean = Not File.Exists("/dev/ttyS3")
        If madePort Then File.WriteAllText("/dev/ttyS3", "")
        Try
            WithMainForm(body)
        Finally
            If madePort Then File.Delete("/dev/ttyS3")
        End Try
    End Sub

    <Fact>
    Public Sub Download_FromAMeterWithSeveralUsers_TakesTheChosenUsersReadings_AndTheNextStartKeepsUserAndPort()
        withCOM3(Sub(frm)
                     ' Records for two users on one meter, linked through COM3.
                     attach(frm, "ProjectNo=3128" & vbLf & "Link=COM3" & vbLf &
                                 "R=1,2026/12/01 08:00,BP,120,80,60,0,0,0" & vbLf &
                                 "R=2,2026/12/02 08:00,BP,140,90,70,0,0,0" & vbLf &
                                 "R=2,2026/12/03 08:00,BP,135,88,72,0,0,0" & vbLf, "TD-3128")
                     ' This meter offers a user choice, so the user combo box is shown.
                     Assert.True(frm.UC_Meter1.cb_UserNo.Visible)
                     ' With user 2 chosen, only that user's two readings are taken and user 1's
                     ' 120/80/60 record is skipped.
                     Choose(frm.UC_Meter1.cb_UserNo, 2)
                     frm.UC_Meter1.cb_Conway.SelectedValue = 2
                     ' The port combo box starts at 0 before 3 is chosen.
                     Assert.Equal(0, frm.UC_Meter1.cb_comport.SelectedValue)
                     frm.UC_Meter1.cb_comport.SelectedValue = 3
                     Assert.Equal({String.Format(Msg("Msg_DownloadCount"), 2)}, Answering(Sub() Click(frm.btn_Download)))
                     ' The profile remembers the chosen meter user, and the second window below
                     ' shows it as "User 2" along with the port as "COM3".
                     Assert.Equal(2L, dr_Now_UserProfile("MeterUserNo"))
                     Assert.Equal({"140/90/70", "135/88/72"}, DB.getDataTable("select * from MResult order by AutoNo").Rows.Cast(Of DataRow).Select(Function(r) r("PValue1") & "/" & r("PValue2") & "/" & r("PValue3")))

                     Using again As New MainForm
                         again.Show()
                         Assert.Equal({"User 2", "COM3"}, {again.UC_Meter1.cb_UserNo.Text, again.UC_Meter1.cb_comport.Text})
                     End Using
                 End Sub)
    End Sub

    <Fact>
    Public Sub Download_FromATD4261OnASerialPort_TakesItsReadings()
        withCOM3(Sub(frm)
                     attach(frm, "ProjectNo=4261" & vbLf & "Link=COM3" & vbLf & "R=0,2026/12/01 08:00,BG,120,0,0,1,1,0" & vbLf, "TD-4261")
                     Assert.Equal({String.Format(Msg("Msg_DownloadCount"), 1)}, Answering(Sub() Click(frm.btn_Download)))
                 End Sub)
    End Sub

    <Fact>
    Public Sub Download_FromATwoUserTD3261WithOneUserEmpty_TakesTheOtherUsersReadingsAlone()
        WithMainForm(Sub(frm)
                         ' A file with records for user 2 only. The download still takes both of
                         ' them and reports no error for the empty user.
                         attach(frm, "ProjectNo=3261" & vbLf & "SubModel=E" & vbLf & "Link=HID" & vbLf &
                                     "R=2,2026/12/02 08:00,BP,140,90,70,0,0,0" & vbLf &
                                     "R=2,2026/12/03 08:00,BP,135,88,72,0,0,0" & vbLf, "TD-3261")
                         Assert.Equal({String.Format(Msg("Msg_DownloadCount"), 2)}, Answering(Sub() Click(frm.btn_Download)))
                     End Sub)
    End Sub

    <Fact>
    Public Sub SavedChoicesTheMeterPageNoLongerOffers_FallBackToTheFirstOffered()
        WithMainForm(Sub(frm)
                         ' The saved user 3 is not offered by TD-3128, so the selection falls back
                         ' to the first entry, value 1. The Finally block resets the setting so
                         ' later tests start from 0.
                         My.Settings.SUserNo = 3
                         Try
                             frm.UC_Meter1.CB_Meter.SelectedItem = "TD-3128"
                             Assert.Equal(1, frm.UC_Meter1.cb_UserNo.SelectedValue)
                         Finally
                             My.Settings.SUserNo = 0
                         End Try

                         ' The profile keeps the cable; the soft setting now offers wireless only.
                         DB.ExecuteNonQuery("update SoftSetting set ConWayShow = 2")
                         Using again As New MainForm
                             again.Show()
                             ' The profile still stores cable, but the new window shows 2 because
                             ' that is the only choice left after the soft-setting update.
                             Assert.Equal(2, again.UC_Meter1.cb_Conway.SelectedValue)
                         End Using
                     End Sub)
    End Sub

End Class
