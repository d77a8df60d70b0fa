' Builds a measurement query from the filter controls in BgDataCondition1, loads the matching
' results and shows them in panel1 as one of three trend charts. Load fills the filter combo
' boxes, draws the first chart and sets the tooltip. After that, each click on the PB_OK picture
' box redraws through ApplyChart. ApplyChart builds a SQL WHERE clause as a string, passes it to
' findData_MResult and converts the table through R2CC. It then configures the chart type chosen
' in the chart combo box. The bIsShowMessageBox field links ApplyChart to the button's mouse
' handlers, so the button image resets after a date range error.
Imports System.Windows.Forms
Imports PCLinkMSChart

Public Class BGChartScatter
    ''' <summary>
    ''' Kept for the life of the control and used by each ApplyChart call to turn the query table
    ''' into chart source data.
    ''' </summary>
    Private R2CC As New Record2CarolChart()
    Private UserName As String = ""
    ''' <summary>
    ''' Set True only when ApplyChart rejects the date range. It is cleared at the start of each
    ''' ApplyChart run and by PB_OK_MouseUp once that handler has used it.
    ''' </summary>
    Private bIsShowMessageBox As Boolean
    Public Sub New()
        ' 此為設計工具所需的呼叫。
        InitializeComponent()
        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        UserName = dr_Now_UserProfile("UserName").ToString
    End Sub
    Private Sub BGChart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The combo boxes must be filled before ApplyChart, because ApplyChart reads their
        ' SelectedValue and Items.
        BgDataCondition1.addComboBoxData()
        ApplyChart()
        setToolTip()
    End Sub

    Private Sub ApplyChart()
        ' Cleared so a flag left from an earlier rejected query does not change the button image
        ' after this run.
        bIsShowMessageBox = False
        Me.Focus()
        ' Removes the previous chart first, so a rejected date range leaves the panel empty rather
        ' than showing stale data.
        panel1.Controls.Clear()

        ' The All date range skips this check and the MDate filter. The chart dates then
        ' come from the query result.
        If Convert.ToInt16(BgDataCondition1.CB_Date_Range.SelectedValue) <> DateRange.All Then
            If Not checkTimeRange(BgDataCondition1.DTP_BGFrom.Value.Date, BgDataCondition1.DTP_BGTo.Value.Date) Then
                MessageBox.Show(MainForm.Default.rm.GetString("DateRangeWrong"), MainForm.APP_Title)
                ' The early exit happens before the wait cursor is set, so the cursor needs no
                ' reset on this path.
                bIsShowMessageBox = True
                Exit Sub
            End If
        End If


        Me.Cursor = Cursors.WaitCursor

        ' Only the date part of each picker is kept. These values are replaced later when the All
        ' date range is chosen.
        Dim Date_From As Date = BgDataCondition1.DTP_BGFrom.Value.Date
        Dim Date_To As Date = BgDataCondition1.DTP_BGTo.Value.Date
        ' Read once here and used later for the legend count and for building the series lists of
        ' each chart type.
        Dim iSlot As Integer = Convert.ToInt32(BgDataCondition1.SlotComboBox1.ComboBox1.SelectedValue)

        Dim strSQL As String
        ' The clause starts with the current user and keeps rows whose PParasType is either 3 or
        ' the BG enum value. Each filter below appends another AND term.
        strSQL = " where UserNo = " & dr_Now_UserProfile("UserNo").ToString & _
                    " and (PParasType = 3 or PParasType = " & DB_PParas_Type_Enum.BG & ")"

        ' The All test type builds an OR list of every other entry in the type list. Column 1 of
        ' each row holds its value, and the All row is skipped.
        If Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue) <> UseMPType.All Then
            ' DB_MP_Convert2_DLL maps the combo value to the subtype value stored in
            ' PParasSubType.
            strSQL &= " and PParasSubType = " & DB_MP_Convert2_DLL(Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue))
        Else
            ' The parentheses keep the OR list as one term, for example " and (PParasSubType = a
            ' or PParasSubType = b) ", so it does not mix with the surrounding ANDs.
            strSQL &= " and ("
            For i As Integer = 0 To BgDataCondition1.cb_MP_Type.Items.Count - 1
                Dim rowView As System.Data.DataRowView = BgDataCondition1.cb_MP_Type.Items(i)
                Dim row As System.Data.DataRow = rowView.Row
                If row.ItemArray(1).ToString <> CStr(UseMPType.All) Then
                    If i <> 0 Then strSQL &= " or "
                    strSQL &= "PParasSubType = " & DB_MP_Convert2_DLL(Convert.ToInt16(row.ItemArray(1).ToString))
                End If
            Next
            strSQL &= ") "
        End If

        If Convert.ToInt16(BgDataCondition1.CB_Date_Range.SelectedValue) <> DateRange.All Then
            ' Both bounds are inclusive and are compared as quoted strings in the format
            ' DateTime2String_Date produces.
            strSQL &= " and MDate >= '" & DateTime2String_Date(Date_From) & _
                    "' and MDate <= '" & DateTime2String_Date(Date_To) & "'"
        End If

        ' Same pattern as the test type: All expands into an OR of every other slot value.
        If Convert.ToInt32(BgDataCondition1.SlotComboBox1.ComboBox1.SelectedValue) <> MeterSlotType.All Then
            strSQL &= " and PMeterSlotType = " & Convert.ToInt32(BgDataCondition1.SlotComboBox1.ComboBox1.SelectedValue)
        Else
            strSQL &= " and ("
            For i As Integer = 0 To BgDataCondition1.SlotComboBox1.ComboBox1.Items.Count - 1
                Dim rowView As System.Data.DataRowView = BgDataCondition1.SlotComboBox1.ComboBox1.Items(i)
                Dim row As System.Data.DataRow = rowView.Row
                If row.ItemArray(1).ToString <> CStr(MeterSlotType.All) Then
                    If i <> 0 Then strSQL &= " or "
                    strSQL &= "PMeterSlotType = " & row.ItemArray(1).ToString
                End If
            Next
            strSQL &= ") "
        End If
        ' The Highs_and_Lows slot is always excluded, even when it is the slot chosen.
        strSQL &= " and PMeterSlotType != " & DB_MPMeterSlotType_Enum.Highs_and_Lows

        ' Ascending date then time order is what lets the All date range take its span from the
        ' first and last rows below.
        strSQL &= " Order by MDate Asc,MTime Asc"

        Dim dt As DataTable = findData_MResult(strSQL)

        If Convert.ToInt16(BgDataCondition1.CB_Date_Range.SelectedValue) = DateRange.All Then
            If dt.Rows.Count > 0 Then
                ' Because of the ascending order, row 0 holds the earliest Mdate and the last row
                ' holds the latest, so the chart spans exactly the returned data.
                Date_From = string2DateTime_Date(dt.Rows(0).Item("Mdate").ToString)
                Date_To = string2DateTime_Date(dt.Rows(dt.Rows.Count - 1).Item("Mdate").ToString)
            Else
                ' With no rows, the span falls back to one month before now up to now, so the
                ' chart still gets a valid range.
                Date_From = Date.Now.AddMonths(-1)
                Date_To = Date.Now
            End If
        End If

        Dim ststc As stTOchart
        ' setSource2MP produces retList, which every chart type uses as its data list, and
        ' i1DayMaxCount, which only the linear trend uses.
        ststc = R2CC.setSource2MP(dt)
        Dim sUnit As String
        ' The unit name depends only on the selected test type and is shown in the axis title as
        ' "type (unit)".
        sUnit = getUserSetting_Unit_Name(Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue))

        panel1.Controls.Clear()

        Dim sPara1Type As String = getParasTypeName2(DB_PParas_Type_Enum.BG, Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue))
        Dim dLow1, dHi1 As Single
        dLow1 = 0
        dHi1 = 0
        ' dLow1 and dHi1 start at 0 and are passed to getTarget with the test type. Their values
        ' then become the target band in each chart's setPara1TargetRange.
        getTarget(dLow1, dHi1, Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue))

        Dim dLowLimit, dHiLimit As Single
        dLowLimit = 0
        dHiLimit = 0
        ' A single slot gives one legend entry. With all slots it is one less than the slot item
        ' count, matching the loops above that skip the All row.
        Dim iLegend As Integer = 1
        If iSlot = MeterSlotType.All Then
            iLegend = BgDataCondition1.SlotComboBox1.ComboBox1.Items.Count - 1
        End If
        ' The two limits passed here later go to setLegend of the by-time and by-week charts. The
        ' linear trend chart does not receive them.
        Legend_Convert(iLegend, dLowLimit, dHiLimit)
        ' The selected index is cast straight to Chart_enum, so the order of items in the chart
        ' combo box must match the enum order.
        Select Case (CType(BgDataCondition1.ChartGroupComboBox1.ComboBox1.SelectedIndex, Chart_enum))
            Case Chart_enum.LinearTrend
                ' Each case creates a new chart control at (3,3) in panel1. Nothing from an
                ' earlier chart is reused.
                Dim LT As New LinearTrend(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                LT.Location() = New System.Drawing.Point(3, 3)

                LT.Para1DataList = ststc.retList
                Dim s As List(Of Series_infomation_Linear) = getSeries_infomation_Linear(iSlot, BgDataCondition1.SlotComboBox1.ComboBox1)
                LT.setSeries(s)

                ' Only the linear trend chart receives the largest number of records found on one
                ' day.
                LT.Para1MaxRecordCountByDate = ststc.i1DayMaxCount
                LT.setHiLoName(New String() {MainForm.Default.rm.GetString("Meter_display_low"), MainForm.Default.rm.GetString("Meter_display_Hi")})
                ' Thai and Vietnamese use the offsets -6,3,3,3 for the title. Every other language
                ' uses -2,5,0,0.
                If My.Settings.SLang = Language.TH_th Then
                    LT.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -6, 3, 3, 3, sPara1Type & " (" & sUnit & ")", 0, 0, 0, 0)

                ElseIf My.Settings.SLang = Language.Vietnamese Then
                    LT.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -6, 3, 3, 3, sPara1Type & " (" & sUnit & ")", 0, 0, 0, 0)
                Else
                    LT.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, sPara1Type & " (" & sUnit & ")", 0, 0, 0, 0)
                End If
                LT.setShowP1Para = sPara1Type
                LT.setPara1TargetRange(dLow1, dHi1, sPara1Type & " " & MainForm.Default.rm.GetString("TargetRange"))
                ' Glucose, CHOL and UA take their unit from user settings. KET and TG are fixed to
                ' mmol/L, SpO2 to percent and WT to kg. A test type not listed here runs no
                ' ExeQuery.
                Select Case (CType(Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue), UseMPType))
                    Case UseMPType.Glucose
                        If My.Settings.GlucoseUnit = GlucoseUnit.mg_dL Then
                            ' Only the linear trend query gets Date_From and Date_To. The by-time
                            ' and by-week ExeQuery calls take no dates.
                            LT.ExeQuery(LTParaEnum.Glucose, Date_From, Date_To, MPUnitEnum.mg_dL, sUnit, True)
                        Else
                            LT.ExeQuery(LTParaEnum.Glucose, Date_From, Date_To, MPUnitEnum.mmol_L, sUnit, True)
                        End If

                    Case UseMPType.KET
                        LT.ExeQuery(LTParaEnum.KET, Date_From, Date_To, MPUnitEnum.mmol_L, sUnit, True)

                    Case UseMPType.CHOL
                        If My.Settings.CHOLUnit = CHOLUnit.mg_dL Then
                            LT.ExeQuery(LTParaEnum.CHOL, Date_From, Date_To, MPUnitEnum.mg_dL, sUnit, True)
                        Else
                            LT.ExeQuery(LTParaEnum.CHOL, Date_From, Date_To, MPUnitEnum.mmol_L, sUnit, True)
                        End If

                    Case UseMPType.UA
                        If My.Settings.UAUnit = UAUnit.mg_dL Then
                            LT.ExeQuery(LTParaEnum.UA, Date_From, Date_To, MPUnitEnum.mg_dL, sUnit, True)
                        Else
                            LT.ExeQuery(LTParaEnum.UA, Date_From, Date_To, MPUnitEnum.umol_L, sUnit, True)
                        End If

                    Case UseMPType.TG
                        LT.ExeQuery(LTParaEnum.TG, Date_From, Date_To, MPUnitEnum.mmol_L, sUnit, True)

                    Case UseMPType.SpO2
                        LT.ExeQuery(LTParaEnum.SpO2, Date_From, Date_To, MPUnitEnum.Percent, sUnit, True)

                    Case UseMPType.WT
                        LT.ExeQuery(LTParaEnum.WT, Date_From, Date_To, MPUnitEnum.kg, sUnit, True)
                End Select

                ' The chart is added to panel1 before showChart is called, which is the same order
                ' in all three cases.
                panel1.Controls.Add(LT)
                LT.showChart()
            Case Chart_enum.LinearTrendByTime
                Dim LTBT As New LinearTrendByTime(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                LTBT.Location() = New System.Drawing.Point(3, 3)

                LTBT.Para1DataList = ststc.retList
                Dim s As List(Of Series_infomation_Time) = getSeries_infomation_Time(iSlot, BgDataCondition1.SlotComboBox1.ComboBox1)
                LTBT.setSeries(s)

                LTBT.setHiLoName(New String() {MainForm.Default.rm.GetString("Meter_display_low"), MainForm.Default.rm.GetString("Meter_display_Hi")})
                ' For this chart only Vietnamese gets the different offsets (-4,5,0,0).
                If My.Settings.SLang = Language.Vietnamese Then
                    LTBT.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -4, 5, 0, 0, sPara1Type & " (" & sUnit & ")", 0, 0, 0, 0)
                Else
                    LTBT.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, sPara1Type & " (" & sUnit & ")", 0, 0, 0, 0)
                End If
                LTBT.setShowP1Para = sPara1Type
                ' SingleDay places the readings by time of day. The average is labelled with the
                ' RAVG resource string.
                LTBT.TimeStyle = MPTimeTrendEnum.SingleDay
                LTBT.setShowAverage = MainForm.Default.rm.GetString("RAVG")
                LTBT.setPara1TargetRange(dLow1, dHi1, sPara1Type & " " & MainForm.Default.rm.GetString("TargetRange"))
                ' The limits set by Legend_Convert go to setLegend after the target range,
                ' matching the order used in the by-week case.
                LTBT.setLegend(dLowLimit, dHiLimit)
                Select Case (CType(Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue), UseMPType))
                    Case UseMPType.Glucose
                        If My.Settings.GlucoseUnit = GlucoseUnit.mg_dL Then
                            LTBT.ExeQuery(LTParaEnum.Glucose, MPUnitEnum.mg_dL, sUnit, True, True)
                        Else
                            LTBT.ExeQuery(LTParaEnum.Glucose, MPUnitEnum.mmol_L, sUnit, True, True)
                        End If

                    Case UseMPType.KET
                        LTBT.ExeQuery(LTParaEnum.KET, MPUnitEnum.mmol_L, sUnit, True, True)

                    Case UseMPType.CHOL
                        If My.Settings.CHOLUnit = CHOLUnit.mg_dL Then
                            LTBT.ExeQuery(LTParaEnum.CHOL, MPUnitEnum.mg_dL, sUnit, True, True)
                        Else
                            LTBT.ExeQuery(LTParaEnum.CHOL, MPUnitEnum.mmol_L, sUnit, True, True)
                        End If

                    Case UseMPType.UA
                        If My.Settings.UAUnit = UAUnit.mg_dL Then
                            LTBT.ExeQuery(LTParaEnum.UA, MPUnitEnum.mg_dL, sUnit, True, True)
                        Else
                            LTBT.ExeQuery(LTParaEnum.UA, MPUnitEnum.umol_L, sUnit, True, True)
                        End If

                    Case UseMPType.TG
                        LTBT.ExeQuery(LTParaEnum.TG, MPUnitEnum.mmol_L, sUnit, True, True)

                    Case UseMPType.SpO2
                        LTBT.ExeQuery(LTParaEnum.SpO2, MPUnitEnum.Percent, sUnit, True, True)


                    Case UseMPType.WT
                        LTBT.ExeQuery(LTParaEnum.WT, MPUnitEnum.kg, sUnit, True, True)
                End Select


                panel1.Controls.Add(LTBT)
                LTBT.showChart()
            Case Chart_enum.LinearTrendByWeek
                ' The names are added from WeekDay_2 to WeekDay_7 and then WeekDay_1, so the list
                ' passed to setWeekList ends with WeekDay_1.
                Dim sWeekDay As List(Of String) = New List(Of String)
                sWeekDay.Add(MainForm.Default.rm.GetString("WeekDay_2"))
                sWeekDay.Add(MainForm.Default.rm.GetString("WeekDay_3"))
                sWeekDay.Add(MainForm.Default.rm.GetString("WeekDay_4"))
                sWeekDay.Add(MainForm.Default.rm.GetString("WeekDay_5"))
                sWeekDay.Add(MainForm.Default.rm.GetString("WeekDay_6"))
                sWeekDay.Add(MainForm.Default.rm.GetString("WeekDay_7"))
                sWeekDay.Add(MainForm.Default.rm.GetString("WeekDay_1"))
                Dim LTBW As New LinearTrendByWeek(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                LTBW.setWeekList = sWeekDay

                LTBW.Location() = New System.Drawing.Point(3, 3)

                LTBW.Para1DataList = ststc.retList
                Dim s As List(Of Series_infomation_Week) = getSeries_infomation_Week(iSlot, BgDataCondition1.SlotComboBox1.ComboBox1)
                LTBW.setSeries(s)

                LTBW.setHiLoName(New String() {MainForm.Default.rm.GetString("Meter_display_low"), MainForm.Default.rm.GetString("Meter_display_Hi")})
                ' Hong Kong Chinese and Thai use the offsets -6,3,3,3. All other languages use
                ' -2,5,0,0.
                If My.Settings.SLang = Language.HK_ch OrElse My.Settings.SLang = Language.TH_th Then
                    LTBW.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -6, 3, 3, 3, sPara1Type & " (" & sUnit & ")", 0, 0, 0, 0)
                Else
                    LTBW.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, sPara1Type & " (" & sUnit & ")", 0, 0, 0, 0)
                End If
                LTBW.setShowP1Para = sPara1Type
                LTBW.setShowAverage = MainForm.Default.rm.GetString("RAVG")
                LTBW.setPara1TargetRange(dLow1, dHi1, sPara1Type & " " & MainForm.Default.rm.GetString("TargetRange"))
                LTBW.setLegend(dLowLimit, dHiLimit)

                ' Here the Int16 value is matched against the UseMPType cases without a cast. The
                ' same test types map to the same units as in the other two charts.
                Select Case (Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue))
                    Case UseMPType.Glucose
                        If My.Settings.GlucoseUnit = GlucoseUnit.mg_dL Then
                            LTBW.ExeQuery(LTParaEnum.Glucose, MPUnitEnum.mg_dL, sUnit, True, True)
                        Else
                            LTBW.ExeQuery(LTParaEnum.Glucose, MPUnitEnum.mmol_L, sUnit, True, True)
                        End If

                    Case UseMPType.KET
                        LTBW.ExeQuery(LTParaEnum.KET, MPUnitEnum.mmol_L, sUnit, True, True)

                    Case UseMPType.CHOL
                        If My.Settings.CHOLUnit = CHOLUnit.mg_dL Then
                            LTBW.ExeQuery(LTParaEnum.CHOL, MPUnitEnum.mg_dL, sUnit, True, True)
                        Else
                            LTBW.ExeQuery(LTParaEnum.CHOL, MPUnitEnum.mmol_L, sUnit, True, True)
                        End If

                    Case UseMPType.UA
                        If My.Settings.UAUnit = UAUnit.mg_dL Then
                            LTBW.ExeQuery(LTParaEnum.UA, MPUnitEnum.mg_dL, sUnit, True, True)
                        Else
                            LTBW.ExeQuery(LTParaEnum.UA, MPUnitEnum.umol_L, sUnit, True, True)
                        End If

                    Case UseMPType.TG
                        LTBW.ExeQuery(LTParaEnum.TG, MPUnitEnum.mmol_L, sUnit, True, True)

                    Case UseMPType.SpO2
                        LTBW.ExeQuery(LTParaEnum.SpO2, MPUnitEnum.Percent, sUnit, True, True)

                    Case UseMPType.WT
                        LTBW.ExeQuery(LTParaEnum.WT, MPUnitEnum.kg, sUnit, True, True)
                End Select

                panel1.Controls.Add(LTBW)
                LTBW.showChart()
        End Select



        ' The cursor is reset only when the method reaches this line. The early return above never
        ' set the wait cursor.
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub setToolTip()
        ' The tooltip text comes from the Button_Query resource, so it follows the resource
        ' manager's language.
        TT_BGChartScatter.SetToolTip(PB_OK, MainForm.Default.rm.GetString("Button_Query"))
    End Sub

    Private Sub PB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_OK.Click
        ' Focus moves to a label in the condition control before ApplyChart reads the filter
        ' values, then returns to the button afterwards.
        BgDataCondition1.Label3.Focus()
        ApplyChart()
        PB_OK.Focus()

    End Sub

    Private Sub PB_OK_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_OK.MouseEnter
        ' Hover shows the select image, and pressing shows the enter image.
        PB_OK.Image = My.Resources.Button_OK_Select
    End Sub

    Private Sub PB_OK_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_OK.MouseDown
        PB_OK.Image = My.Resources.Button_OK_Enter
    End Sub

    Private Sub PB_OK_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_OK.MouseUp
        ' After a date range message, the button returns to its plain image instead of the hover
        ' image. The flag is cleared so the next release behaves normally.
        If bIsShowMessageBox = True Then
            PB_OK.Image = My.Resources.Button_OK
            bIsShowMessageBox = False
        Else
            PB_OK.Image = My.Resources.Button_OK_Select
        End If
    End Sub

    Private Sub PB_OK_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_OK.MouseLeave
        ' Leaving the button always restores the plain image, whatever the flag holds.
        PB_OK.Image = My.Resources.Button_OK
    End Sub
End Class
