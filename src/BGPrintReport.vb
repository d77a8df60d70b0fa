' Builds a printable measurement report for the current user from the choices in BgDataCondition1.
' getChart turns those choices into a where clause, loads the matching records through
' findData_MResult, and renders one of three chart kinds to image bytes. The OK button's click
' handler calls getChart twice: oldest-first for the chart image and newest-first for the listed
' rows. It then fills a DataSet with the image and formatted rows, sets profile, target and
' statistics parameters on the report, and shows it in a modal viewer. The mouse handlers swap the
' button's images and share one flag with the click handler.
Imports Teldalor.PublicFunction
Imports System.Runtime.InteropServices
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Teldalor.Report

Imports PCLinkMSChart


Public Class BGPrintReport
    ''' <summary>
    ''' Set by the click handler and cleared by the next MouseUp, so the button image after a click
    ''' depends on whether a click just ran.
    ''' </summary>
    Dim bIsShowMessageBox As Boolean

    ''' <summary>
    ''' Fills the condition combo boxes first, because getChart and the click handler read their
    ''' SelectedValue and Items.
    ''' </summary>
    Private Sub BGPrintReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BgDataCondition1.addComboBoxData()
        setToolTip()
    End Sub

    Private Sub setToolTip()
        TT_BGPrintReport.SetToolTip(PB_OK, MainForm.Default.rm.GetString("Button_Query"))
    End Sub

    ''' <summary>
    ''' Returns the chart image bytes and hands the queried rows back through findData. old2new
    ''' chooses ascending or descending date and time order. Any exception is shown in a message box
    ''' and gives Nothing. A chart index that matches no case also leaves the result Nothing.
    ''' </summary>
    Public Function getChart(ByRef findData As DataTable, ByVal old2new As Boolean) As Byte()
        Dim R2C As New Record2CarolChart
        Dim buffer() As Byte = Nothing
        Try

            Dim begin_Date As Date
            Dim end_Date As Date
            begin_Date = BgDataCondition1.DTP_BGFrom.Value.Date
            end_Date = BgDataCondition1.DTP_BGTo.Value.Date

            ' The slot is read once here and reused later for the series count and series
            ' descriptions.
            Dim iSlot As Integer = Convert.ToInt32(BgDataCondition1.SlotComboBox1.ComboBox1.SelectedValue)

            ' The type test is in parentheses so that every " and " term appended below applies to
            ' both PParasType values. The current user's UserNo comes from dr_Now_UserProfile.
            Dim search As String =
                " where UserNo = " + _
                dr_Now_UserProfile("UserNo").ToString + " and (PParasType = 3 or PParasType = " + CStr(DB_PParas_Type_Enum.BG) + ")"

            ' A single type filters on its converted subtype. "All" expands into one term for each
            ' listed type, leaving out the All entry.
            If Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue) _
                <> DB_PParas_Type_Enum.ALL Then
                ' The combo value is passed through DB_MP_Convert2_DLL before comparing, so the
                ' stored subtype can differ from the combo value.
                search += " and PParasSubType = " _
                        & DB_MP_Convert2_DLL(Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue))
            Else
                search += " and ("
                For i As Integer = 0 To BgDataCondition1.cb_MP_Type.Items.Count - 1
                    With BgDataCondition1.cb_MP_Type
                        Dim drv As System.Data.DataRowView = .Items(i)
                        If drv.Row.ItemArray(1).ToString() <> CStr(UseMPType.All) Then
                            ' The " or " separator depends on the index, not on whether a term was
                            ' already written. The All entry must therefore not be at index 0, or
                            ' the group would begin with " or ". The same rule applies to the slot
                            ' list below.
                            If i <> 0 Then search += " or "
                            search += "PParasSubType = " _
                                & DB_MP_Convert2_DLL(Convert.ToInt16(drv.Row.ItemArray(1).ToString()))
                        End If
                    End With
                Next
                ' For example, two listed types that convert to X and Y give " and (PParasSubType
                ' = X or PParasSubType = Y) ".
                search += ") "
            End If

            ' All in the date range list means no date limit. Otherwise both ends are inclusive,
            ' and only whole dates are compared.
            If Convert.ToInt16(BgDataCondition1.CB_Date_Range.SelectedValue) <> DateRange.All Then
                search += " and MDate >= '" + DateTime2String_Date(begin_Date) + "' and MDate <= '" + DateTime2String_Date(end_Date) + "'"
            End If

            ' A single slot filters on its value. All expands into one term for each listed slot,
            ' leaving out the All entry.
            If Convert.ToInt32(BgDataCondition1.SlotComboBox1.ComboBox1.SelectedValue) <> MeterSlotType.All Then
                ' A single slot is written as its integer value, for example " and PMeterSlotType
                ' = 2".
                search += " and PMeterSlotType = " + Convert.ToInt32(BgDataCondition1.SlotComboBox1.ComboBox1.SelectedValue).ToString
            Else
                search += " and ("

                For i As Integer = 0 To BgDataCondition1.SlotComboBox1.ComboBox1.Items.Count - 1
                    With BgDataCondition1.SlotComboBox1.ComboBox1
                        Dim drv As System.Data.DataRowView = .Items(i)
                        If drv.Row.ItemArray(1).ToString() <> CStr(MeterSlotType.All) Then
                            If i <> 0 Then search += " or "
                            search += "PMeterSlotType = " + drv.Row.ItemArray(1).ToString
                        End If
                    End With


                Next
                search += ") "
            End If

            ' Every query drops the Highs_and_Lows slot, even when a single slot was picked.
            search = search _
                + " and PMeterSlotType != " + CStr(DB_MPMeterSlotType_Enum.Highs_and_Lows)
            ' Rows sort by date and then by time. The chart call uses ascending order and the
            ' listing call uses descending order.
            If old2new Then
                search += " Order by MDate Asc,MTime Asc"
            Else
                search += " Order by MDate Desc,MTime Desc"
            End If

            ' findData is replaced here. If an exception occurs before this line, the caller's
            ' table keeps its prior value.
            findData = findData_MResult(search)

            ' With the All dates entry the query has no date bounds, so the chart's range
            ' is taken from the first and last rows. Which end is the earliest depends on the sort
            ' order chosen by old2new.
            If Convert.ToInt16(BgDataCondition1.CB_Date_Range.SelectedValue) = DateRange.All Then
                ' With no rows, the chart spans one month back from now, and the current time of
                ' day is kept on both ends.
                If findData.Rows.Count > 0 Then
                    If old2new Then
                        ' Ascending order: for example, rows dated in March through June give
                        ' begin = the first row's March date and end = the last row's June date.
                        begin_Date = string2DateTime_Date(findData.Rows(0).Item("Mdate").ToString())
                        end_Date = string2DateTime_Date(findData.Rows(findData.Rows.Count - 1).Item("Mdate").ToString())
                    Else
                        begin_Date = string2DateTime_Date(findData.Rows(findData.Rows.Count - 1).Item("Mdate").ToString())
                        end_Date = string2DateTime_Date(findData.Rows(0).Item("Mdate").ToString())
                    End If

                Else
                    begin_Date = DateTime.Now.AddMonths(-1)
                    end_Date = DateTime.Now
                End If
            End If

            ' setSource2MP converts the rows into the chart's structure. Its retList and
            ' i1DayMaxCount feed the chart below.
            Dim st_Data As stTOchart = R2C.setSource2MP(findData)

            ' The unit name and parameter name follow the selected type and are joined into the
            ' axis title, for example "Name (Unit)".
            Dim para1_Unit As String = getUserSetting_Unit_Name(Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue))
            Dim para1Name As String = getParasTypeName2(DB_PParas_Type_Enum.BG, Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue))

            'Target Range
            Dim tMin As Single = 0.0
            Dim tMax As Single = 0.0
            ' tMin and tMax start at zero and are passed to getTarget before they become the
            ' chart's target range.
            getTarget(tMin, tMax, Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue))
            Dim iLegendMaxCount As Single = 0
            Dim iLegendMinCount As Single = 0
            Dim iSeriesCount As Integer = 1
            ' With all slots selected, there is one series per slot entry, less the All entry
            ' itself. For example, 5 entries give 4 series.
            If iSlot = MeterSlotType.All Then iSeriesCount = BgDataCondition1.SlotComboBox1.ComboBox1.Items.Count - 1
            ' Legend_Convert derives the legend counts from the series count. Only the time and
            ' week charts use them, through setLegend.
            Legend_Convert(iSeriesCount, iLegendMinCount, iLegendMaxCount)

            ' The match uses SelectedIndex, not a value, so the chart combo's item order must line
            ' up with Chart_enum.
            Select Case BgDataCondition1.ChartGroupComboBox1.ComboBox1.SelectedIndex
                Case Chart_enum.LinearTrend
                    ' Line
                    Dim LT As New PCLinkMSChart.LinearTrend(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)

                    LT.Location = New System.Drawing.Point(3, 3)

                    LT.Para1DataList = st_Data.retList

                    ' Series descriptions are built from the slot value read earlier and from the
                    ' slot combo's items.
                    Dim sScript As List(Of Series_infomation_Linear) = getSeries_infomation_Linear(iSlot, BgDataCondition1.SlotComboBox1.ComboBox1)
                    LT.setSeries(sScript)

                    ' The linear chart alone receives the largest per-day record count from
                    ' setSource2MP.
                    LT.Para1MaxRecordCountByDate = st_Data.i1DayMaxCount
                    ' The low label comes first and the high label second; the time and week
                    ' charts use the same order.
                    Dim HiLoName() As String = {MainForm.Default.rm.GetString("Meter_display_low"), MainForm.Default.rm.GetString("Meter_display_Hi")}
                    LT.setHiLoName(HiLoName)

                    ' Only Thai and Vietnamese use the tighter axis title offsets on this chart. The
                    ' time chart uses them only for Vietnamese, and the week chart only for Thai
                    ' and Hong Kong Chinese.
                    If My.Settings.SLang = Language.TH_th Then
                        LT.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -6, 3, 3, 3, para1Name & " (" & para1_Unit & ")")
                    ElseIf My.Settings.SLang = Language.Vietnamese Then
                        LT.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -6, 3, 3, 3, para1Name & " (" & para1_Unit & ")")
                    Else
                        ' Other languages use offsets -2 and 5 and leave the two optional offsets
                        ' at their defaults.
                        LT.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -2, 5, , , para1Name & " (" & para1_Unit & ")")
                    End If

                    LT.setShowP1Para = para1Name
                    ' The target label is the parameter name followed by the localized
                    ' target-range text.
                    LT.setPara1TargetRange(tMin, tMax, para1Name + " " + MainForm.Default.rm.GetString("TargetRange"))

                    ' Only the linear chart gets begin_Date and end_Date. Glucose, cholesterol and
                    ' uric acid pick their unit enum from the user's settings, and the other types
                    ' pass one unit value each. A type with no case skips ExeQuery, but showChart
                    ' and getImage still run.
                    Select Case Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue)
                        Case DB_PParas_Type_Enum.BG
                            If My.Settings.GlucoseUnit = DB_BG_Unit_Enum.mg_dl Then
                                LT.ExeQuery(LTParaEnum.GLU, begin_Date, end_Date, MPUnitEnum.mg_dl, para1_Unit, True)
                            Else
                                LT.ExeQuery(LTParaEnum.GLU, begin_Date, end_Date, MPUnitEnum.mmol_l, para1_Unit, True)
                            End If
                        Case DB_PParas_Type_Enum.WT
                            LT.ExeQuery(LTParaEnum.WT, begin_Date, end_Date, MPUnitEnum.mmol_l, para1_Unit, True)
                        Case DB_PParas_Type_Enum.CHO
                            If My.Settings.CHOLUnit = DB_CHO_Unit_Enum.mg_dl Then
                                LT.ExeQuery(LTParaEnum.CHOL, begin_Date, end_Date, MPUnitEnum.mg_dl, para1_Unit, True)
                            Else
                                LT.ExeQuery(LTParaEnum.CHOL, begin_Date, end_Date, MPUnitEnum.mmol_l, para1_Unit, True)
                            End If
                        Case DB_PParas_Type_Enum.UA
                            If My.Settings.UAUnit = DB_UA_Unit_Enum.mg_dl Then
                                LT.ExeQuery(LTParaEnum.UA, begin_Date, end_Date, MPUnitEnum.mg_dl, para1_Unit, True)
                            Else
                                LT.ExeQuery(LTParaEnum.UA, begin_Date, end_Date, MPUnitEnum.umol_l, para1_Unit, True)
                            End If
                        Case DB_PParas_Type_Enum.BP
                            LT.ExeQuery(LTParaEnum.BP, begin_Date, end_Date, MPUnitEnum.mmol_l, para1_Unit, True)
                        Case DB_PParas_Type_Enum.TEMP
                            LT.ExeQuery(LTParaEnum.BT, begin_Date, end_Date, MPUnitEnum.Temp, para1_Unit, True)
                        Case DB_PParas_Type_Enum.PO
                            LT.ExeQuery(LTParaEnum.PO, begin_Date, end_Date, MPUnitEnum.SpO2, para1_Unit, True)
                    End Select
                    ' The image is read only after showChart.
                    LT.showChart()
                    buffer = LT.getImage
                Case Chart_enum.LinearTrendByTime
                    ' Time
                    Dim LT As New PCLinkMSChart.LinearTrendByTime(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)

                    LT.Location = New System.Drawing.Point(3, 3)

                    ' The time chart takes the same converted rows but no date bounds. Its
                    ' ExeQuery calls have no dates.
                    LT.Para1DataList = st_Data.retList
                    Dim sScript As List(Of Series_infomation_Time) = getSeries_infomation_Time(iSlot, BgDataCondition1.SlotComboBox1.ComboBox1)
                    LT.setSeries(sScript)

                    Dim HiLoName() As String = {MainForm.Default.rm.GetString("Meter_display_low"), MainForm.Default.rm.GetString("Meter_display_Hi")}
                    LT.setHiLoName(HiLoName)

                    If My.Settings.SLang = Language.Vietnamese Then
                        LT.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -6, 3, 3, 3, para1Name & " (" & para1_Unit & ")")
                    Else
                        LT.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -2, 5, , , para1Name & " (" & para1_Unit & ")")
                    End If

                    LT.setShowP1Para = para1Name
                    ' The time axis is set to the Full_Day style.
                    LT.TimeStyle = MPTimeTrendEnum.Full_Day
                    ' The average line uses the localized average label, which the report also
                    ' uses for its average column title.
                    LT.setShowAverage = MainForm.Default.rm.GetString("RAVG")
                    LT.setPara1TargetRange(tMin, tMax, para1Name + " " + MainForm.Default.rm.GetString("TargetRange"))

                    LT.setLegend(iLegendMinCount, iLegendMaxCount)

                    Select Case Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue)
                        Case DB_PParas_Type_Enum.BG
                            If My.Settings.GlucoseUnit = DB_BG_Unit_Enum.mg_dl Then
                                LT.ExeQuery(LTParaEnum.GLU, MPUnitEnum.mg_dl, para1_Unit, True, True)
                            Else
                                LT.ExeQuery(LTParaEnum.GLU, MPUnitEnum.mmol_l, para1_Unit, True, True)
                            End If
                        Case DB_PParas_Type_Enum.WT
                            LT.ExeQuery(LTParaEnum.WT, MPUnitEnum.mmol_l, para1_Unit, True, True)
                        Case DB_PParas_Type_Enum.CHO
                            If My.Settings.CHOLUnit = DB_CHO_Unit_Enum.mg_dl Then
                                LT.ExeQuery(LTParaEnum.CHOL, MPUnitEnum.mg_dl, para1_Unit, True, True)
                            Else
                                LT.ExeQuery(LTParaEnum.CHOL, MPUnitEnum.mmol_l, para1_Unit, True, True)
                            End If
                        Case DB_PParas_Type_Enum.UA
                            If My.Settings.UAUnit = DB_UA_Unit_Enum.mg_dl Then
                                LT.ExeQuery(LTParaEnum.UA, MPUnitEnum.mg_dl, para1_Unit, True, True)
                            Else
                                LT.ExeQuery(LTParaEnum.UA, MPUnitEnum.umol_l, para1_Unit, True, True)
                            End If
                        Case DB_PParas_Type_Enum.BP
                            LT.ExeQuery(LTParaEnum.BP, MPUnitEnum.mmol_l, para1_Unit, True, True)
                        Case DB_PParas_Type_Enum.TEMP
                            LT.ExeQuery(LTParaEnum.BT, MPUnitEnum.Temp, para1_Unit, True, True)
                        Case DB_PParas_Type_Enum.PO
                            LT.ExeQuery(LTParaEnum.PO, MPUnitEnum.SpO2, para1_Unit, True, True)
                    End Select
                    LT.showChart()
                    buffer = LT.getImage
                Case Chart_enum.LinearTrendByWeek
                    ' Week
                    Dim WeekList As New List(Of String)
                    WeekList.Add(MainForm.Default.rm.GetString("WeekDay_2"))
                    WeekList.Add(MainForm.Default.rm.GetString("WeekDay_3"))
                    WeekList.Add(MainForm.Default.rm.GetString("WeekDay_4"))
                    WeekList.Add(MainForm.Default.rm.GetString("WeekDay_5"))
                    WeekList.Add(MainForm.Default.rm.GetString("WeekDay_6"))
                    WeekList.Add(MainForm.Default.rm.GetString("WeekDay_7"))
                    WeekList.Add(MainForm.Default.rm.GetString("WeekDay_1"))

                    Dim LT As New PCLinkMSChart.LinearTrendByWeek(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)

                    ' The day labels are handed over before the chart's data and series are set.
                    LT.setWeekList = WeekList

                    LT.Location = New System.Drawing.Point(3, 3)
                    LT.Para1DataList = st_Data.retList
                    Dim sScript As List(Of Series_infomation_Week) = getSeries_infomation_Week(iSlot, BgDataCondition1.SlotComboBox1.ComboBox1)
                    LT.setSeries(sScript)
                    Dim HiLoName() As String = {MainForm.Default.rm.GetString("Meter_display_low"), MainForm.Default.rm.GetString("Meter_display_Hi")}
                    LT.setHiLoName(HiLoName)

                    ' Hong Kong Chinese and Thai share the tighter offsets here.
                    If My.Settings.SLang = Language.HK_ch OrElse My.Settings.SLang = Language.TH_th Then
                        LT.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -6, 3, 3, 3, para1Name & " (" & para1_Unit & ")")
                    Else
                        LT.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -2, 5, , , para1Name & " (" & para1_Unit & ")")
                    End If
                    LT.setShowP1Para = para1Name
                    LT.setShowAverage = MainForm.Default.rm.GetString("RAVG")
                    LT.setPara1TargetRange(tMin, tMax, para1Name + " " + MainForm.Default.rm.GetString("TargetRange"))
                    LT.setLegend(iLegendMinCount, iLegendMaxCount)

                    Select Case Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue)
                        Case DB_PParas_Type_Enum.BG
                            If My.Settings.GlucoseUnit = DB_BG_Unit_Enum.mg_dl Then
                                LT.ExeQuery(LTParaEnum.GLU, MPUnitEnum.mg_dl, para1_Unit, True, True)
                            Else
                                LT.ExeQuery(LTParaEnum.GLU, MPUnitEnum.mmol_l, para1_Unit, True, True)
                            End If
                        Case DB_PParas_Type_Enum.WT
                            LT.ExeQuery(LTParaEnum.WT, MPUnitEnum.mmol_l, para1_Unit, True, True)
                        Case DB_PParas_Type_Enum.CHO
                            If My.Settings.CHOLUnit = DB_CHO_Unit_Enum.mg_dl Then
                                LT.ExeQuery(LTParaEnum.CHOL, MPUnitEnum.mg_dl, para1_Unit, True, True)
                            Else
                                LT.ExeQuery(LTParaEnum.CHOL, MPUnitEnum.mmol_l, para1_Unit, True, True)
                            End If
                        Case DB_PParas_Type_Enum.UA
                            If My.Settings.UAUnit = DB_UA_Unit_Enum.mg_dl Then
                                LT.ExeQuery(LTParaEnum.UA, MPUnitEnum.mg_dl, para1_Unit, True, True)
                            Else
                                LT.ExeQuery(LTParaEnum.UA, MPUnitEnum.umol_l, para1_Unit, True, True)
                            End If
                        Case DB_PParas_Type_Enum.BP
                            LT.ExeQuery(LTParaEnum.BP, MPUnitEnum.mmol_l, para1_Unit, True, True)

                        Case DB_PParas_Type_Enum.TEMP
                            LT.ExeQuery(LTParaEnum.BT, MPUnitEnum.Temp, para1_Unit, True, True)
                        Case DB_PParas_Type_Enum.PO
                            LT.ExeQuery(LTParaEnum.PO, MPUnitEnum.SpO2, para1_Unit, True, True)
                    End Select
                    LT.showChart()
                    buffer = LT.getImage
            End Select

            ' buffer is still Nothing if no chart case matched.
            Return buffer
        Catch ex As Exception
            ' The error is shown only as its message text. The caller continues with a Nothing
            ' image.
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try

    End Function

    Private Sub PB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_OK.Click
        ' In WinForms, Click is raised before MouseUp. Setting the flag here makes the next
        ' MouseUp restore the plain image, even when this handler leaves early on a bad date
        ' range.
        bIsShowMessageBox = True

        Me.Focus()

        ' With the All date entry the date pickers are ignored, so they are only checked for a
        ' specific range.
        If Convert.ToInt16(BgDataCondition1.CB_Date_Range.SelectedValue) <> DateRange.All Then
            If Not checkTimeRange(BgDataCondition1.DTP_BGFrom.Value.Date, BgDataCondition1.DTP_BGTo.Value.Date) Then
                MessageBox.Show(MainForm.Default.rm.GetString("DateRangeWrong"), MainForm.APP_Title)
                Exit Sub
            End If
        End If

        Dim MPDataTable As DataTable = Nothing

        BgDataCondition1.Label3.Focus()
        Me.Cursor = Cursors.WaitCursor

        Dim dsMain As New DataSet
        Dim drMain As DataRow
        With dsMain
            .Tables.Add("Images")
            ' The single image row holds the ascending-order chart bytes that getChart returns.
            .Tables(0).Columns.Add("img", System.Type.GetType("System.Byte[]"))
            drMain = .Tables(0).NewRow
            drMain.Item(0) = getChart(MPDataTable, True)
            .Tables(0).Rows.Add(drMain)
        End With
        ' Reset so that the listing holds only rows from the descending query. If that query
        ' fails, the table stays Nothing and the row loop is skipped.
        MPDataTable = Nothing
        ' The image from this call is discarded. The call is made only for the newest-first rows
        ' returned through MPDataTable.
        getChart(MPDataTable, False)
        With dsMain
            .Tables.Add("MPDataResult")
            .Tables(1).Columns.Add("MR_Date", System.Type.GetType("System.String"))
            .Tables(1).Columns.Add("MR_Time", System.Type.GetType("System.String"))
            .Tables(1).Columns.Add("MR_ParaType", System.Type.GetType("System.String"))
            .Tables(1).Columns.Add("MR_ParaValue", System.Type.GetType("System.String"))
            .Tables(1).Columns.Add("MR_SecondValue", System.Type.GetType("System.String"))
            .Tables(1).Columns.Add("MR_Slot", System.Type.GetType("System.String"))
            .Tables(1).Columns.Add("MR_Note", System.Type.GetType("System.String"))
        End With

        Dim sPrintMP_Type As String = BgDataCondition1.cb_MP_Type.Text

        Dim drPP As DataRow
        If Not MPDataTable Is Nothing Then
            For Each dr As DataRow In MPDataTable.Rows
                ' Highs_and_Lows rows are kept out of the listing here as well as in the query.
                If Convert.ToInt16(dr.Item("PMeterSlotType")) = DB_MPMeterSlotType_Enum.Highs_and_Lows Then
                    Continue For
                End If

                Dim sDate As String = String.Empty
                Dim sTime As String = String.Empty
                Dim sParas As String = String.Empty
                Dim sPValue As String = String.Empty
                Dim sSValue As String = String.Empty
                Dim sSlot As String = String.Empty
                Dim sNote As String = String.Empty

                ' Date and time are formatted with the user's chosen formats from MainForm.
                sDate = DateFormat(dr.Item("MDate").ToString, MainForm.sDateFormat)
                sTime = TimeFormat(dr.Item("MTime").ToString, MainForm.sTimeFormat)
                sParas = getParasTypeName(Convert.ToInt16(dr.Item("PParasType")), Convert.ToInt16(dr.Item("PParasSubType")))

                ' A normal status shows the formatted value, and Lo or Hi status shows the
                ' localized label instead. Any other status leaves the cell empty. The second
                ' value follows the same rule.
                If Convert.ToInt16(dr.Item("PMeasuredStatus")) = MPValueStatus.Normal Then
                    sPValue = MP_Value(dr.Item("MeterNo").ToString, dr.Item("PParasSubType").ToString,
                                       dr.Item("PValue1"), Convert.ToInt16(dr.Item("PParasType").ToString))
                ElseIf Convert.ToInt16(dr.Item("PMeasuredStatus")) = MPValueStatus.Lo Then
                    sPValue = MainForm.Default.rm.GetString("Meter_display_low")
                ElseIf Convert.ToInt16(dr.Item("PMeasuredStatus")) = MPValueStatus.Hi Then
                    sPValue = MainForm.Default.rm.GetString("Meter_display_Hi")
                End If
                If Convert.ToInt16(dr.Item("SMeasuredStatus")) = MPValueStatus.Normal Then
                    ' The second value uses SMPType as its subtype but keeps the row's primary
                    ' PParasType.
                    sSValue = MP_Value(dr.Item("MeterNo").ToString, dr.Item("SMPType").ToString,
                                       dr.Item("SValue1"), Convert.ToInt16(dr.Item("PParasType").ToString))
                ElseIf Convert.ToInt16(dr.Item("SMeasuredStatus")) = MPValueStatus.Lo Then
                    sSValue = MainForm.Default.rm.GetString("Meter_display_low")
                ElseIf Convert.ToInt16(dr.Item("SMeasuredStatus")) = MPValueStatus.Hi Then
                    sSValue = MainForm.Default.rm.GetString("Meter_display_Hi")
                End If


                ' The slot column shows the localized slot name, not its number.
                sSlot = MeterSlotType2Lang(Convert.ToInt16(dr.Item("PMeterSlotType")))
                sNote = dr.Item("Note").ToString

                drPP = dsMain.Tables(1).NewRow
                drPP.Item(0) = sDate
                drPP.Item(1) = sTime
                drPP.Item(2) = sParas
                drPP.Item(3) = sPValue
                drPP.Item(4) = sSValue
                drPP.Item(5) = sSlot
                drPP.Item(6) = sNote
                dsMain.Tables(1).Rows.Add(drPP)
            Next
        End If

        ' The report gets table 0 with the image and table 1 with the listed rows, in that order.
        Dim rptMain As New BGReport
        rptMain.SetDataSource(dsMain)

        ' The title is the selected type's display text followed by the localized report word.
        rptMain.SetParameterValue("ReportTitle", sPrintMP_Type + " " + MainForm.Default.rm.GetString("Report"))
        rptMain.SetParameterValue("UserID", dr_Now_UserProfile("UserID").ToString)
        rptMain.SetParameterValue("UserName", dr_Now_UserProfile("UserName").ToString)
        rptMain.SetParameterValue("Birthday", DateFormat(dr_Now_UserProfile("Birthday").ToString, MainForm.sDateFormat))
        ' Only a Gender of "0" prints the male label; any other value, empty included, prints the
        ' female label.
        If dr_Now_UserProfile("Gender").ToString = "0" Then
            rptMain.SetParameterValue("Sex", MainForm.Default.rm.GetString("Sex_M"))
        Else
            rptMain.SetParameterValue("Sex", MainForm.Default.rm.GetString("Sex_F"))
        End If
        ' Centimetres print with one decimal, for example "170.0" and the cm unit. Otherwise the
        ' stored height is converted into separate feet and inch figures, each with one decimal.
        If My.Settings.SHeightUnit = DB_SHeight_Unit_Enum.cm Then
            rptMain.SetParameterValue("Height", String.Format("{0:F1}", Convert.ToSingle(dr_Now_UserProfile("Height"))) + " " + MainForm.Default.rm.GetString("HeightUnit_cm"))
        Else
            rptMain.SetParameterValue("Height",
                                      String.Format("{0:F1}", chFormValue_Height_Feet(Convert.ToSingle(dr_Now_UserProfile("Height")))) + " " +
                                          MainForm.Default.rm.GetString("UserProfile_feet") + " " +
                                      String.Format("{0:F1}", chFormValue_Height_Inch(Convert.ToSingle(dr_Now_UserProfile("Height")))) + " " +
                                          MainForm.Default.rm.GetString("UserProfile_inch"))
        End If

        ' Kilograms print as stored; otherwise chFormValue_Weight converts the value before it is
        ' formatted to one decimal.
        If My.Settings.SWeightUnit = DB_SWeight_Unit_Enum.kg Then
            rptMain.SetParameterValue("Weight", String.Format("{0:F1}", Convert.ToSingle(dr_Now_UserProfile("Weight"))) + " " + MainForm.Default.rm.GetString("WeightUnit_kg"))
        Else
            rptMain.SetParameterValue("Weight", String.Format("{0:F1}", chFormValue_Weight(Convert.ToSingle(dr_Now_UserProfile("Weight")))) + " " + MainForm.Default.rm.GetString("WeightUnit_pound"))
        End If
        ' The numeric targets go to MPreportValue for the statistics. The report parameters
        ' receive the values exactly as getUserProfile_TargetRange returns them.
        Dim fUTarget As Double = Convert.ToDouble(getUserProfile_TargetRange(Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue), True))
        Dim fLTarget As Double = Convert.ToDouble(getUserProfile_TargetRange(Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue), False))
        rptMain.SetParameterValue("UTraget", getUserProfile_TargetRange(Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue), True))
        rptMain.SetParameterValue("LTraget", getUserProfile_TargetRange(Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue), False))
        ' The unit name printed on the report follows the selected type, like the chart axis.
        rptMain.SetParameterValue("BG_Unit", getUserSetting_Unit_Name(Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue)))

        Dim MPCount As Integer
        Dim sCount1, sAVG1, sMax1, sMIN1, sSD1, sCount2, sAVG2, sMax2, sMIN2, sSD2 As String
        Dim sCount3, sAVG3, sMax3, sMIN3, sSD3, sCount4, sAVG4, sMax4, sMIN4, sSD4 As String
        Dim iMC As Integer = 0

        ' MPreportValue fills four groups of count, average, maximum, minimum and standard
        ' deviation strings from the queried rows and the two targets.
        MPreportValue(MPDataTable, fUTarget, fLTarget, sCount1, sAVG1, sMax1, sMIN1, sSD1, _
                                           sCount2, sAVG2, sMax2, sMIN2, sSD2, _
                                           sCount3, sAVG3, sMax3, sMIN3, sSD3, _
                                           sCount4, sAVG4, sMax4, sMIN4, sSD4)


        ' The first group's count is passed as the first argument to every PercentValue call, with
        ' each group's own count as the second. For example, sCount1 "20" and sCount2 "5" give
        ' PercentValue(20, 5) for P2 and PercentValue(20, 20) for P1.
        MPCount = Convert.ToInt32(sCount1)

        iMC = Convert.ToInt32(sCount1)
        ' The strings are parsed with the invariant culture whatever the UI culture is, so
        ' MPreportValue must write them with a period as the decimal mark.
        rptMain.SetParameterValue("N1", Single.Parse(sCount1, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("AVG1", Single.Parse(sAVG1, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("Max1", Single.Parse(sMax1, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("Min1", Single.Parse(sMIN1, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("SD1", Single.Parse(sSD1, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("P1", PercentValue(MPCount, iMC))

        iMC = Convert.ToInt32(sCount2)
        rptMain.SetParameterValue("N2", Single.Parse(sCount2, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("AVG2", Single.Parse(sAVG2, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("Max2", Single.Parse(sMax2, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("Min2", Single.Parse(sMIN2, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("SD2", Single.Parse(sSD2, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("P2", PercentValue(MPCount, iMC))

        iMC = Convert.ToInt32(sCount3)
        rptMain.SetParameterValue("N3", Single.Parse(sCount3, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("AVG3", Single.Parse(sAVG3, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("Max3", Single.Parse(sMax3, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("Min3", Single.Parse(sMIN3, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("SD3", Single.Parse(sSD3, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("P3", PercentValue(MPCount, iMC))

        iMC = Convert.ToInt32(sCount4)
        rptMain.SetParameterValue("N4", Single.Parse(sCount4, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("AVG4", Single.Parse(sAVG4, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("Max4", Single.Parse(sMax4, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("Min4", Single.Parse(sMIN4, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("SD4", Single.Parse(sSD4, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        rptMain.SetParameterValue("P4", PercentValue(MPCount, iMC))

        ' Each caption label ends in ": " so the report can place the value right after it.
        rptMain.SetParameterValue("TID", MainForm.Default.rm.GetString("UserProfile_UserID") + ": ")
        rptMain.SetParameterValue("TName", MainForm.Default.rm.GetString("UserName") + ": ")
        rptMain.SetParameterValue("TBirthday", MainForm.Default.rm.GetString("UserProfile_Birthday") + ": ")
        rptMain.SetParameterValue("TSex", MainForm.Default.rm.GetString("UserProfile_Sex") + ": ")
        rptMain.SetParameterValue("THeight", MainForm.Default.rm.GetString("UserProfile_Height") + ": ")
        rptMain.SetParameterValue("TWeight", MainForm.Default.rm.GetString("UserProfile_Weight") + ": ")
        ' The target caption repeats the selected type's display text before the localized target
        ' wording.
        rptMain.SetParameterValue("TTarget", sPrintMP_Type + " " + MainForm.Default.rm.GetString("UserProfile_BG_Target") + ": ")

        rptMain.SetParameterValue("TRange", MainForm.Default.rm.GetString("RRange"))
        rptMain.SetParameterValue("TNumber", MainForm.Default.rm.GetString("RNumber"))
        rptMain.SetParameterValue("TPercent", MainForm.Default.rm.GetString("RPercent"))
        rptMain.SetParameterValue("TMax", MainForm.Default.rm.GetString("RMax"))
        rptMain.SetParameterValue("TMin", MainForm.Default.rm.GetString("RMin"))
        rptMain.SetParameterValue("TAverage", MainForm.Default.rm.GetString("RAVG"))
        rptMain.SetParameterValue("TSD", MainForm.Default.rm.GetString("RSD"))
        ' These captions label the statistics table's columns and rows.
        rptMain.SetParameterValue("TAll", MainForm.Default.rm.GetString("RAll"))
        rptMain.SetParameterValue("TAboveTarget", MainForm.Default.rm.GetString("RAbove"))
        rptMain.SetParameterValue("TWithinTarget", MainForm.Default.rm.GetString("RWithin"))
        rptMain.SetParameterValue("TBelowTarget", MainForm.Default.rm.GetString("RBelow"))


        rptMain.SetParameterValue("TDate", MainForm.Default.rm.GetString("Date"))
        rptMain.SetParameterValue("TTime", MainForm.Default.rm.GetString("Time"))
        rptMain.SetParameterValue("TParameterType", MainForm.Default.rm.GetString("Parameter_Type"))
        rptMain.SetParameterValue("TValue1", MainForm.Default.rm.GetString("DownLoad_DataGridView_Value"))
        ' The second-value column title comes from the MPShow_HCT resource.
        rptMain.SetParameterValue("TValue2", MainForm.Default.rm.GetString("MPShow_HCT"))
        rptMain.SetParameterValue("TGENACPC", MainForm.Default.rm.GetString("AcPcGen"))
        rptMain.SetParameterValue("TNote", MainForm.Default.rm.GetString("Note"))

        ' The current date and time are first turned into stored-style strings and then into the
        ' user's display formats.
        rptMain.SetParameterValue("NowDate", DateFormat(DateTime2String_Date(DateTime.Now), MainForm.sDateFormat))
        rptMain.SetParameterValue("NowTime", TimeFormat(DateTime2String_Time(DateTime.Now), MainForm.sTimeFormat))

        Me.Cursor = Cursors.Default

        ' ShowDialog blocks until the viewer closes. The viewer and then the report document are
        ' disposed once it returns.
        Dim frmReportView As New ReportViewForm(rptMain)
        frmReportView.ShowDialog()
        frmReportView.Dispose()
        rptMain.Dispose()

        ' Focus goes back to the OK button after the viewer closes.
        PB_OK.Focus()

    End Sub

    Private Sub PB_OK_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_OK.MouseEnter
        ' Hover shows the selected image.
        PB_OK.Image = My.Resources.Button_OK_Select
    End Sub

    Private Sub PB_OK_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_OK.MouseDown
        ' Pressing shows the pressed image.
        PB_OK.Image = My.Resources.Button_OK_Enter
    End Sub

    Private Sub PB_OK_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_OK.MouseUp
        ' After a click ran, the plain image is restored and the flag is cleared. A press without
        ' a click goes back to the hover image.
        If bIsShowMessageBox = True Then
            bIsShowMessageBox = False
            PB_OK.Image = My.Resources.Button_OK
        Else
            PB_OK.Image = My.Resources.Button_OK_Select
        End If
    End Sub

    Private Sub PB_OK_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_OK.MouseLeave
        ' Leaving the button always restores the plain image.
        PB_OK.Image = My.Resources.Button_OK
    End Sub
End Class
