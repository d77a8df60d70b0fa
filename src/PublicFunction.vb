Imports System.Globalization
Imports TeldaLor.PcLink.Helper
Imports PCLinkMSChart

''' <summary>
''' The data every page shares (the current user profile, the soft settings and the meter list),
''' the enums of the stored values and the helpers the pages call. Data is read and written
''' through DB, on the connection MainForm opens at start.
''' </summary>
Public Module PublicFunction

    Friend DB As New DatabaseUtil
    Public dr_Now_UserProfile As DataRow
    Public dt_SoftSetting As DataTable
    Public dt_AllMeter As DataTable

#Region "Enum"
    Public Enum DateRange
        Month_1 = 1
        Month_2 = 2
        halfyear = 3
        year = 4
        All = 99
        Userdefine = 100
    End Enum

    ''' <summary>
    ''' A slot's value is its bit in SoftSetting.SlotTypeShow and the PMeterSlotType stored.
    ''' </summary>
    Public Enum MeterSlotType
        Gen = 0
        AC = 1
        PC = 2
        Exercise = 4
        BedTime = 5
        All = 99
    End Enum

    Public Enum DB_MPMeterSlotType_Enum
        Highs_and_Lows = 3
    End Enum

    Public Enum MPValueStatus
        Normal = 0
        Lo = 1
        Hi = 2
    End Enum

    ''' <summary>
    ''' The measurement types of the condition list. A type's value is its bit in SoftSetting.MPShow.
    ''' </summary>
    Public Enum UseMPType
        Glucose = 0
        KET = 1
        CHOL = 2
        UA = 3
        TG = 8
        SpO2 = 9
        WT = 10
        All = 99
    End Enum

    ''' <summary>
    ''' PParasType of a reading (BG, BP, TEMP), and the types of the condition list under their
    ''' report names.
    ''' </summary>
    Public Enum DB_PParas_Type_Enum
        BG = UseMPType.Glucose
        BP = 1
        TEMP = 2
        CHO = UseMPType.CHOL
        UA = UseMPType.UA
        PO = UseMPType.SpO2
        WT = UseMPType.WT
        ALL = UseMPType.All
    End Enum

    Public Enum GlucoseUnit
        mg_dL = 0
        mmol_L = 1
    End Enum

    Public Enum DB_BG_Unit_Enum
        mg_dl = GlucoseUnit.mg_dL
        mmol_l = GlucoseUnit.mmol_L
    End Enum

    Public Enum CHOLUnit
        mg_dL = 0
        mmol_L = 1
    End Enum

    Public Enum DB_CHO_Unit_Enum
        mg_dl = CHOLUnit.mg_dL
        mmol_l = CHOLUnit.mmol_L
    End Enum

    Public Enum UAUnit
        mg_dL = 0
        umol_L = 1
    End Enum

    Public Enum DB_UA_Unit_Enum
        mg_dl = UAUnit.mg_dL
        umol_l = UAUnit.umol_L
    End Enum

    Public Enum DB_SHeight_Unit_Enum
        cm = 0
        feet = 1
    End Enum

    Public Enum DB_SWeight_Unit_Enum
        kg = 0
        pound = 1
    End Enum

    Public Enum Language
        TH_th = 9
        HK_ch = 11
        Vietnamese = 20
    End Enum

    Public Enum Chart_enum
        LinearTrend = 0
        LinearTrendByTime = 1
        LinearTrendByWeek = 2
    End Enum
#End Region

#Region "Data"
    ''' <summary>
    ''' Loads the soft settings, the meter list and the current user profile (the first one).
    ''' </summary>
    Public Sub loadUserData()
        dt_SoftSetting = DB.getDataTable("select * from SoftSetting")
        dt_AllMeter = getMeterInfo_ALL()
        dr_Now_UserProfile = DB.getDataTable("select * from UserProfile order by UserNo limit 1").Rows(0)
    End Sub

    Public Function getMeterInfo_ALL() As DataTable
        Return DB.getDataTable("select * from Meter order by AutoNo")
    End Function

    ''' <summary>
    ''' sWhere is the where and order clause the pages build.
    ''' </summary>
    Public Function findData_MResult(ByVal sWhere As String) As DataTable
        Return DB.getDataTable("select * from MResult" & sWhere)
    End Function

    Public Function getTeldalor_COM_Port_List() As List(Of String)
        Return New List(Of String)(System.IO.Ports.SerialPort.GetPortNames())
    End Function

    ''' <summary>
    ''' A paired Bluetooth meter shows up as one of the machine's serial ports.
    ''' </summary>
    Public Function getBluetooth_COM_Port_List() As List(Of String)
        Return getTeldalor_COM_Port_List()
    End Function
#End Region

#Region "Date and time"
    Public Function DateTime2String_Date(ByVal d As Date) As String
        Return d.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture)
    End Function

    Public Function DateTime2String_Time(ByVal d As Date) As String
        Return d.ToString("HH:mm", CultureInfo.InvariantCulture)
    End Function

    Public Function string2DateTime_Date(ByVal s As String) As Date
        Return Date.ParseExact(s, "yyyy/MM/dd", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A stored date (yyyy/MM/dd) in the given format; a value that is no date is returned as is.
    ''' </summary>
    Public Function DateFormat(ByVal sDate As String, ByVal sFormat As String) As String
        Dim d As Date
        If Date.TryParseExact(sDate, "yyyy/MM/dd", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d.ToString(sFormat, CultureInfo.InvariantCulture)
        Return sDate
    End Function

    Public Function TimeFormat(ByVal sTime As String, ByVal sFormat As String) As String
        Dim d As Date
        If Date.TryParseExact(sTime, "HH:mm", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d.ToString(sFormat, CultureInfo.InvariantCulture)
        Return sTime
    End Function

    Public Function checkTimeRange(ByVal dFrom As Date, ByVal dTo As Date) As Boolean
        Return dFrom <= dTo
    End Function
#End Region

#Region "Measurement types, units and targets"
    ''' <summary>
    ''' The meter library's test type (stored in PParasSubType) of a type of the condition list;
    ''' -1 for a type the meters do not measure.
    ''' </summary>
    Public Function DB_MP_Convert2_DLL(ByVal MPType As Integer) As Integer
        Select Case MPType
            Case UseMPType.Glucose : Return BloodTestType.Glucose
            Case UseMPType.KET : Return BloodTestType.Ketone
            Case UseMPType.CHOL : Return BloodTestType.Cholesterol
            Case UseMPType.UA : Return BloodTestType.UricAcid
        End Select
        Return -1
    End Function

    ''' <summary>
    ''' The type of the condition list of a stored test type; -1 when it has none.
    ''' </summary>
    Private Function DLL_Convert2_MP(ByVal SubType As Integer) As Integer
        For Each t As UseMPType In [Enum].GetValues(GetType(UseMPType))
            If DB_MP_Convert2_DLL(t) = SubType Then Return t
        Next
        Return -1
    End Function

    ''' <summary>
    ''' A stored value (glucose, cholesterol and uric acid in mg/dL) in the unit the settings choose.
    ''' </summary>
    Private Function convertValue(ByVal Value As Double, ByVal MPType As Integer) As Double
        Select Case MPType
            Case UseMPType.Glucose, UseMPType.All
                If My.Settings.GlucoseUnit = GlucoseUnit.mmol_L Then Return Value / 18
            Case UseMPType.CHOL
                If My.Settings.CHOLUnit = CHOLUnit.mmol_L Then Return Value / 38.67
            Case UseMPType.UA
                If My.Settings.UAUnit = UAUnit.umol_L Then Return Value * 59.48
        End Select
        Return Value
    End Function

    Public Function getUserSetting_Unit_Name(ByVal MPType As Integer) As String
        Select Case MPType
            Case UseMPType.Glucose, UseMPType.All
                Return If(My.Settings.GlucoseUnit = GlucoseUnit.mg_dL, "mg/dL", "mmol/L")
            Case UseMPType.CHOL
                Return If(My.Settings.CHOLUnit = CHOLUnit.mg_dL, "mg/dL", "mmol/L")
            Case UseMPType.UA
                Return If(My.Settings.UAUnit = UAUnit.mg_dL, "mg/dL", "umol/L")
            Case UseMPType.SpO2
                Return "%"
            Case UseMPType.WT
                Return "kg"
        End Select
        Return "mmol/L"
    End Function

    ''' <summary>
    ''' The name of a reading's type: blood pressure and temperature by PParasType, the glucose
    ''' family by the type of the condition list.
    ''' </summary>
    Public Function getParasTypeName2(ByVal PParasType As Integer, ByVal MPType As Integer) As String
        Select Case PParasType
            Case DB_PParas_Type_Enum.BP : Return MainForm.rm.GetString("MP_BP")
            Case DB_PParas_Type_Enum.TEMP : Return MainForm.rm.GetString("MP_Temp")
        End Select
        If MPType = UseMPType.All Then Return MainForm.rm.GetString("RAll")
        If [Enum].IsDefined(GetType(UseMPType), MPType) Then Return MainForm.rm.GetString("MP_" & [Enum].GetName(GetType(UseMPType), MPType))
        Return String.Empty
    End Function

    ''' <summary>
    ''' The name of a stored reading's type, from its PParasType and PParasSubType.
    ''' </summary>
    Public Function getParasTypeName(ByVal PParasType As Integer, ByVal PParasSubType As Integer) As String
        Return getParasTypeName2(PParasType, DLL_Convert2_MP(PParasSubType))
    End Function

    ''' <summary>
    ''' A stored value as the listing shows it, in the user's unit. MeterNo is the meter that
    ''' measured it.
    ''' </summary>
    Public Function MP_Value(ByVal MeterNo As String, ByVal SubType As String, ByVal Value As Object, ByVal PParasType As Integer) As String
        Dim v As Double = Double.Parse(Value.ToString, CultureInfo.InvariantCulture)
        If PParasType = DB_PParas_Type_Enum.BG OrElse PParasType = 3 Then v = convertValue(v, DLL_Convert2_MP(Convert.ToInt32(SubType)))
        Return v.ToString("0.#", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The user's upper or lower target of a type, in the user's unit; "0" for a type without one.
    ''' </summary>
    Public Function getUserProfile_TargetRange(ByVal MPType As Integer, ByVal bUpper As Boolean) As String
        Dim sColumn As String
        Select Case MPType
            Case UseMPType.Glucose, UseMPType.All : sColumn = "BG"
            Case UseMPType.KET : sColumn = "KET"
            Case UseMPType.CHOL : sColumn = "CHOL"
            Case UseMPType.UA : sColumn = "UA"
            Case Else : Return "0"
        End Select
        Dim o As Object = dr_Now_UserProfile(sColumn & If(bUpper, "TargetHigh", "TargetLow"))
        If IsDBNull(o) Then Return "0"
        Return convertValue(Convert.ToDouble(o), MPType).ToString("0.#", CultureInfo.InvariantCulture)
    End Function

    Public Sub getTarget(ByRef dLow As Single, ByRef dHi As Single, ByVal MPType As Integer)
        dLow = Single.Parse(getUserProfile_TargetRange(MPType, False), CultureInfo.InvariantCulture)
        dHi = Single.Parse(getUserProfile_TargetRange(MPType, True), CultureInfo.InvariantCulture)
    End Sub
#End Region

#Region "Report"
    ''' <summary>
    ''' Count, average, maximum, minimum and standard deviation of the readings in dt, in the
    ''' user's unit: group 1 all of them, 2 those above fUTarget, 3 those within the targets, 4 those
    ''' below fLTarget. Every value parses under the invariant culture; an empty group gives "0".
    ''' </summary>
    Public Sub MPreportValue(ByVal dt As DataTable, ByVal fUTarget As Double, ByVal fLTarget As Double,
                             ByRef sCount1 As String, ByRef sAVG1 As String, ByRef sMax1 As String, ByRef sMIN1 As String, ByRef sSD1 As String,
                             ByRef sCount2 As String, ByRef sAVG2 As String, ByRef sMax2 As String, ByRef sMIN2 As String, ByRef sSD2 As String,
                             ByRef sCount3 As String, ByRef sAVG3 As String, ByRef sMax3 As String, ByRef sMIN3 As String, ByRef sSD3 As String,
                             ByRef sCount4 As String, ByRef sAVG4 As String, ByRef sMax4 As String, ByRef sMIN4 As String, ByRef sSD4 As String)
        Dim values As New List(Of Double)
        If dt IsNot Nothing Then
            For Each dr As DataRow In dt.Rows
                values.Add(Double.Parse(MP_Value(dr("MeterNo").ToString, dr("PParasSubType").ToString, dr("PValue1"), Convert.ToInt32(dr("PParasType"))), CultureInfo.InvariantCulture))
            Next
        End If
        statistics(values, sCount1, sAVG1, sMax1, sMIN1, sSD1)
        statistics(values.FindAll(Function(v) v > fUTarget), sCount2, sAVG2, sMax2, sMIN2, sSD2)
        statistics(values.FindAll(Function(v) v >= fLTarget AndAlso v <= fUTarget), sCount3, sAVG3, sMax3, sMIN3, sSD3)
        statistics(values.FindAll(Function(v) v < fLTarget), sCount4, sAVG4, sMax4, sMIN4, sSD4)
    End Sub

    Private Sub statistics(ByVal values As List(Of Double), ByRef sCount As String, ByRef sAVG As String, ByRef sMax As String, ByRef sMin As String, ByRef sSD As String)
        Dim avg, max, min, sd As Double
        If values.Count > 0 Then
            avg = values.Average()
            max = values.Max()
            min = values.Min()
        End If
        If values.Count > 1 Then sd = Math.Sqrt(values.Sum(Function(v) (v - avg) ^ 2) / (values.Count - 1))
        sCount = values.Count.ToString(CultureInfo.InvariantCulture)
        sAVG = avg.ToString("0.0", CultureInfo.InvariantCulture)
        sMax = max.ToString("0.#", CultureInfo.InvariantCulture)
        sMin = min.ToString("0.#", CultureInfo.InvariantCulture)
        sSD = sd.ToString("0.0", CultureInfo.InvariantCulture)
    End Sub

    ''' <summary>
    ''' iCount as a percentage of iTotal, e.g. "25.0%"; "0.0%" when iTotal is 0.
    ''' </summary>
    Public Function PercentValue(ByVal iTotal As Integer, ByVal iCount As Integer) As String
        Return If(iTotal = 0, 0, iCount * 100.0 / iTotal).ToString("0.0", CultureInfo.InvariantCulture) & "%"
    End Function

    ''' <summary>
    ''' The whole feet of a height in cm.
    ''' </summary>
    Public Function chFormValue_Height_Feet(ByVal fCm As Single) As Single
        Return CSng(Math.Floor(fCm / 2.54 / 12))
    End Function

    ''' <summary>
    ''' The inches a height in cm has beyond its whole feet.
    ''' </summary>
    Public Function chFormValue_Height_Inch(ByVal fCm As Single) As Single
        Return CSng(fCm / 2.54 - chFormValue_Height_Feet(fCm) * 12)
    End Function

    Public Function chFormValue_Weight(ByVal fKg As Single) As Single
        Return CSng(fKg * 2.20462)
    End Function
#End Region

#Region "Charts"
    ''' <summary>
    ''' The first and last legend row for iCount series.
    ''' </summary>
    Public Sub Legend_Convert(ByVal iCount As Integer, ByRef dLow As Single, ByRef dHi As Single)
        dLow = 1
        dHi = iCount
    End Sub

    ''' <summary>
    ''' One series for the chosen slot, or one for each listed slot when the choice is All (99).
    ''' </summary>
    Private Function getSeries(Of T)(ByVal iSlot As Integer, ByVal cb As ComboBox, ByVal create As Func(Of Integer, String, T)) As List(Of T)
        Dim list As New List(Of T)
        If iSlot <> MeterSlotType.All Then
            list.Add(create(iSlot, MeterSlotType2Lang(iSlot)))
        Else
            For Each drv As DataRowView In cb.Items
                If Convert.ToInt32(drv.Row(1)) <> MeterSlotType.All Then list.Add(create(Convert.ToInt32(drv.Row(1)), drv.Row(0).ToString))
            Next
        End If
        Return list
    End Function

    Public Function getSeries_infomation_Linear(ByVal iSlot As Integer, ByVal cb As ComboBox) As List(Of Series_infomation_Linear)
        Return getSeries(iSlot, cb, Function(slot, name) New Series_infomation_Linear(slot, name))
    End Function

    Public Function getSeries_infomation_Time(ByVal iSlot As Integer, ByVal cb As ComboBox) As List(Of Series_infomation_Time)
        Return getSeries(iSlot, cb, Function(slot, name) New Series_infomation_Time(slot, name))
    End Function

    Public Function getSeries_infomation_Week(ByVal iSlot As Integer, ByVal cb As ComboBox) As List(Of Series_infomation_Week)
        Return getSeries(iSlot, cb, Function(slot, name) New Series_infomation_Week(slot, name))
    End Function
#End Region

#Region "Display"
    Public Function MeterSlotType2Lang(ByVal Slot As Integer) As String
        If Not [Enum].IsDefined(GetType(MeterSlotType), Slot) Then Return String.Empty
        Return MainForm.rm.GetString("Slot_" & [Enum].GetName(GetType(MeterSlotType), Slot))
    End Function

    Public Function DateRange2Lang(ByVal Range As Integer) As String
        Return MainForm.rm.GetString("DateRange_" & [Enum].GetName(GetType(DateRange), Range))
    End Function

    ''' <summary>
    ''' The label's text with line breaks, so that it fits between the label's left edge and iMaxX.
    ''' </summary>
    Public Function stringWrap(ByVal lb As Label, ByVal iMaxX As Integer, ByVal g As Graphics) As String
        Dim iWidth As Integer = iMaxX - lb.Left - 5
        Dim lines As New List(Of String)
        Dim sLine As String = String.Empty
        For Each sWord As String In lb.Text.Split(" "c)
            Dim sTry As String = If(sLine = String.Empty, sWord, sLine & " " & sWord)
            If sLine <> String.Empty AndAlso g.MeasureString(sTry, lb.Font).Width > iWidth Then
                lines.Add(sLine)
                sLine = sWord
            Else
                sLine = sTry
            End If
        Next
        lines.Add(sLine)
        Return String.Join(vbCrLf, lines)
    End Function

    ''' <summary>
    ''' A drop-down width that shows the longest text of sMember (by default the display member),
    ''' and at least the box's own width.
    ''' </summary>
    Public Function getComboboxDropDownWidth(ByVal dt As DataTable, ByVal cb As ComboBox, ByVal g As Graphics, Optional ByVal sMember As String = Nothing) As Integer
        Dim texts As New List(Of String)
        For Each dr As DataRow In dt.Rows
            texts.Add(dr(If(sMember, cb.DisplayMember)).ToString)
        Next
        Return dropDownWidth(texts, cb, g)
    End Function

    Public Function getComboboxDropDownWidth(ByVal cb As ComboBox, ByVal g As Graphics) As Integer
        Dim texts As New List(Of String)
        For Each o As Object In cb.Items
            texts.Add(cb.GetItemText(o))
        Next
        Return dropDownWidth(texts, cb, g)
    End Function

    Private Function dropDownWidth(ByVal texts As List(Of String), ByVal cb As ComboBox, ByVal g As Graphics) As Integer
        Dim iWidth As Integer = cb.Width
        For Each s As String In texts
            iWidth = Math.Max(iWidth, CInt(g.MeasureString(s, cb.Font).Width) + SystemInformation.VerticalScrollBarWidth)
        Next
        Return iWidth
    End Function
#End Region

End Module
