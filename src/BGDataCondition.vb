''' <summary>
''' The condition panel of the glucose chart and report pages: date range, measurement type, slot
''' and, on those pages, the chart style. addComboBoxData fills it.
''' </summary>
Public Class BGDataCondition
    Inherits UserControl

    ''' <summary>
    ''' The page the panel serves. The chart style row shows on the Chart and Report pages.
    ''' </summary>
    Enum DataConditionType
        DataList = 0
        Chart = 1
        Report = 2
    End Enum

    ''' <summary>
    ''' Read only inside addComboBoxData, so set it before that call; changing it afterwards does
    ''' not show or hide the chart style row again.
    ''' </summary>
    Public Property ConditionType As DataConditionType

    ''' <summary>
    ''' Rows sit at fixed pixel tops 8, 46 and 84, with each label 4 pixels lower; the 588 by 130
    ''' size set in New holds all three rows.
    ''' </summary>
    Friend lb_Date As New Label With {.Location = New Point(6, 12), .AutoSize = True, .ForeColor = Color.White}
    Friend WithEvents CB_Date_Range As New ComboBox With {.Location = New Point(150, 8), .Width = 148, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend DTP_BGFrom As New DateTimePicker With {.Location = New Point(306, 8), .Width = 110, .Format = DateTimePickerFormat.Custom}
    Friend Label3 As New Label With {.Location = New Point(420, 12), .AutoSize = True, .ForeColor = Color.White, .Text = "~"}
    Friend DTP_BGTo As New DateTimePicker With {.Location = New Point(440, 8), .Width = 110, .Format = DateTimePickerFormat.Custom}
    Friend lb_MPType As New Label With {.Location = New Point(6, 50), .AutoSize = True, .ForeColor = Color.White}
    Friend cb_MP_Type As New ComboBox With {.Location = New Point(150, 46), .Width = 148, .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend lb_Slot As New Label With {.Location = New Point(306, 50), .AutoSize = True, .ForeColor = Color.White}
    Friend SlotComboBox1 As New SlotComboBox With {.Location = New Point(400, 46)}
    Friend lb_Group As New Label With {.Location = New Point(6, 88), .AutoSize = True, .ForeColor = Color.White}
    Friend ChartGroupComboBox1 As New ChartGroupComboBox With {.Location = New Point(150, 84), .Width = 148}

    Public Sub New()
        Controls.AddRange(New Control() {lb_Date, CB_Date_Range, DTP_BGFrom, Label3, DTP_BGTo, lb_MPType, cb_MP_Type, lb_Slot, SlotComboBox1, lb_Group, ChartGroupComboBox1})
        Size = New Size(588, 130)
    End Sub

    ''' <summary>
    ''' Reads MPShow from row 0 of dt_SoftSetting, which must hold a row; each call rebuilds both
    ''' tables and rebinds the boxes.
    ''' </summary>
    Sub addComboBoxData()
        lb_Date.Text = MainForm.rm.GetString("Condition_Range")
        lb_MPType.Text = MainForm.rm.GetString("Parameter_Type")
        lb_Slot.Text = MainForm.rm.GetString("AcPcGen")
        lb_Group.Text = MainForm.rm.GetString("Condition_CharGroup")
        DTP_BGFrom.CustomFormat = MainForm.sDateFormat
        DTP_BGTo.CustomFormat = MainForm.sDateFormat

        Dim dtRange As New DataTable
        dtRange.Columns.Add("name", GetType(String))
        dtRange.Columns.Add("value", GetType(Integer))
        ' GetValues yields the ranges in ascending value order, so the list runs Month_1, Month_2,
        ' halfyear, year, All, Userdefine and index 0 is Month_1.
        For Each r As PublicFunction.DateRange In [Enum].GetValues(GetType(PublicFunction.DateRange))
            dtRange.Rows.Add(DateRange2Lang(r), r)
        Next
        CB_Date_Range.DataSource = dtRange
        CB_Date_Range.DisplayMember = "name"
        CB_Date_Range.ValueMember = "value"
        CB_Date_Range.SelectedIndex = 0
        ' Setting SelectedIndex in code does not raise SelectionChangeCommitted, so the handler is
        ' called directly to put the pickers in the one-month state.
        CB_Date_Range_SelectionChangeCommitted(Nothing, Nothing)

        ' The types SoftSetting.MPShow enables, by their bit, then All last.
        Dim dtType As New DataTable
        dtType.Columns.Add("name", GetType(String))
        dtType.Columns.Add("value", GetType(Integer))
        Dim iMPShow As Integer = Convert.ToInt32(dt_SoftSetting.Rows(0)("MPShow"))
        For Each t As UseMPType In [Enum].GetValues(GetType(UseMPType))
            ' All is skipped here so that it is added once, unconditionally, below. Example:
            ' MPShow 5 (binary 101) sets bits 0 and 2, giving Glucose and CHOL, then All.
            If t <> UseMPType.All AndAlso ((iMPShow >> t) And 1) = 1 Then dtType.Rows.Add(getParasTypeName2(DB_PParas_Type_Enum.BG, t), t)
        Next
        dtType.Rows.Add(MainForm.rm.GetString("RAll"), UseMPType.All)
        cb_MP_Type.DataSource = dtType
        cb_MP_Type.DisplayMember = "name"
        cb_MP_Type.ValueMember = "value"
        ' All is always the last row, so index 0 is the first enabled type, or All when MPShow
        ' enables none.
        cb_MP_Type.SelectedIndex = 0

        SlotComboBox1.addSlotData(SlotComboBox.ComboBoxType.Query)
        ChartGroupComboBox1.addChartGroupData()
        lb_Group.Visible = ConditionType <> DataConditionType.DataList
        ChartGroupComboBox1.Visible = lb_Group.Visible
    End Sub

    ''' <summary>
    ''' A fixed range sets both pickers up to today; All hides them; User defined frees them.
    ''' </summary>
    Private Sub CB_Date_Range_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles CB_Date_Range.SelectionChangeCommitted
        Dim iRange As Integer = CInt(CB_Date_Range.SelectedValue)
        DTP_BGFrom.Visible = iRange <> DateRange.All
        Label3.Visible = DTP_BGFrom.Visible
        DTP_BGTo.Visible = DTP_BGFrom.Visible
        DTP_BGFrom.Enabled = iRange = DateRange.Userdefine
        DTP_BGTo.Enabled = DTP_BGFrom.Enabled
        ' Indexed by the DateRange value: Month_1 (1) gives 1 month, Month_2 (2) gives 2, halfyear
        ' (3) gives 6 and year (4) gives 12; index 0 matches no range.
        Dim iMonths() As Integer = {0, 1, 2, 6, 12}
        ' All (99) and Userdefine (100) fail this test and keep the pickers' current dates;
        ' halfyear, for example, sets From to six months before today.
        If iRange <= DateRange.year Then
            DTP_BGFrom.Value = DateAdd(DateInterval.Month, -iMonths(iRange), Today)
            DTP_BGTo.Value = Today
        End If
    End Sub

End Class
