''' <summary>
''' A user control that lets the user choose filter conditions: a date range, a time-of-day range
''' and, for charts, a chart group. ConditionType should be set before the control loads, because
''' Load, addComboBoxData, selectLabelObjectMaxX and AdjustObject all branch on it to show the group
''' row and size the group box. addComboBoxData fills both range combo boxes with localized text,
''' wraps the labels, then calls AdjustObject so the combos line up after the widest label. The two
''' SelectionChangeCommitted handlers then copy the chosen preset into their picker pair, and they
''' enable the pickers only for the user-defined entry.
''' </summary>
Public Class BPDataCondition

#Region "Enum"
    ''' <summary>
    ''' idnetify controls type
    ''' </summary>
    Enum DataConditionType
        ''' <summary>
        ''' Normal Type
        ''' </summary>
        DataList = 0
        ''' <summary>
        ''' type
        ''' </summary>
        Chart = 1
        ''' <summary>
        ''' type
        ''' </summary>
        Report = 2
    End Enum
#End Region

    Private Lang As String
    ''' <summary>
    ''' Stays at DataList (0) until ConditionType is set, so an unset control lays out only the date
    ''' and time rows.
    ''' </summary>
    Private DCType As DataConditionType

    Public Sub New()
        ' 此為設計工具所需的程序
        InitializeComponent()

        ' 在 InitializeComponent 呼叫之後加入任何初始設定
    End Sub
    ''' <summary>
    ''' set the type of controls
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ConditionType() As DataConditionType
        Get
            Return DCType
        End Get
        Set(value As DataConditionType)
            DCType = value
        End Set
    End Property
    ''' <summary>
    ''' Keeps the group box 10 pixels narrower than the control whenever the control is invalidated.
    ''' </summary>
    Private Sub BPDataCondition_Invalidated(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs)
        GroupBox1.Width = Me.Width - 10
    End Sub

    Private Sub BPDataCondition_Load(sender As Object, e As EventArgs)
        ' The first picker pair uses the main form's date format and the second pair its time
        ' format, so the second pair shows only the time of day.
        DTP_BGFrom.Format = DateTimePickerFormat.Custom
        DTP_BGFrom.CustomFormat = MainForm.sDateFormat
        DTP_BGTo.Format = DateTimePickerFormat.Custom
        DTP_BGTo.CustomFormat = MainForm.sDateFormat

        DateTimePicker1.Format = DateTimePickerFormat.Custom
        DateTimePicker1.CustomFormat = MainForm.sTimeFormat
        DateTimePicker2.Format = DateTimePickerFormat.Custom
        DateTimePicker2.CustomFormat = MainForm.sTimeFormat

        ' The pickers start read-only, running from one month back to today, which are the same
        ' values the Month_1 preset writes on selection.
        DTP_BGFrom.Enabled = False
        DTP_BGTo.Enabled = False
        DTP_BGFrom.Value = DateAdd(DateInterval.Month, -1, Today)
        DTP_BGTo.Value = Today
        DateTimePicker1.Enabled = False
        DateTimePicker2.Enabled = False
        GroupBox1.Width = Me.Width - 10
        CB_TimeRange.SelectedValue = 1

        ' The base height of 115 fits the date and time rows, and Chart and Report raise it to 139
        ' to make room for the group row.
        GroupBox1.Size = New Size(687, 115)
        If DCType = DataConditionType.Chart Then
            lb_Group.Visible = True
            BpChartGroupComboBox1.Visible = True
            GroupBox1.Size = New Size(687, 139)
        ElseIf DCType = DataConditionType.Report Then
            GroupBox1.Size = New Size(687, 139)
            lb_Group.Visible = True
            lb_Group.Text = MainForm.Default.rm.GetString("Condition_CharGroup")
        End If
    End Sub
    ''' <summary>
    ''' Add data to comboBox
    ''' </summary>
    ''' <remarks></remarks>
    Sub addComboBoxData()
        ' Labels get their localized text first because stringWrap fits each label to the X of the
        ' combo beside it, and AdjustObject later reads the resulting label widths.
        lb_Date.Text = MainForm.Default.rm.GetString("Condition_Range")
        lb_Time.Text = MainForm.Default.rm.GetString("Condition_Range_Time")
        lb_Group.Text = MainForm.Default.rm.GetString("Condition_CharGroup")
        ' One Graphics object serves both the label wrapping and the drop-down width measurements,
        ' and it is disposed at the end of the method.
        Dim g As Graphics = CreateGraphics()

        lb_Date.Text = Teldalor.PublicFunction.stringWrap(lb_Date, CB_DataRange.Location.X, g)
        lb_Time.Text = Teldalor.PublicFunction.stringWrap(lb_Time, CB_TimeRange.Location.X, g)
        lb_Group.Text = Teldalor.PublicFunction.stringWrap(lb_Group, BpChartGroupComboBox1.Location.X, g)

        ' Each row holds localized display text plus the DateRange value as the integer
        ' ValueMember, which CB_DataRange_SelectionChangeCommitted reads back through CInt.
        Dim dt1 As New DataTable
        dt1.Columns.Add("name", GetType(String))
        dt1.Columns.Add("value", GetType(Integer))
        dt1.Rows.Add(Teldalor.PublicFunction.DateRange2Lang(DateRange.Month_1), Teldalor.PublicFunction.DateRange.Month_1)
        dt1.Rows.Add(Teldalor.PublicFunction.DateRange2Lang(DateRange.Month_2), Teldalor.PublicFunction.DateRange.Month_2)
        dt1.Rows.Add(Teldalor.PublicFunction.DateRange2Lang(DateRange.halfyear), Teldalor.PublicFunction.DateRange.halfyear)
        dt1.Rows.Add(Teldalor.PublicFunction.DateRange2Lang(DateRange.year), Teldalor.PublicFunction.DateRange.year)
        dt1.Rows.Add(Teldalor.PublicFunction.DateRange2Lang(DateRange.All), Teldalor.PublicFunction.DateRange.All)
        dt1.Rows.Add(Teldalor.PublicFunction.DateRange2Lang(DateRange.Userdefine), Teldalor.PublicFunction.DateRange.Userdefine)
        CB_DataRange.DataSource = dt1
        CB_DataRange.DisplayMember = "name"
        CB_DataRange.ValueMember = "value"
        ' Index 0 is Month_1, which matches the picker defaults set in Load.
        CB_DataRange.SelectedIndex = 0

        Dim dt2 As New DataTable
        dt2.Columns.Add("name", GetType(String))
        dt2.Columns.Add("value", GetType(Integer))
        ' The values 0 to 3 follow the same order as the indices that
        ' CB_TimeRange_SelectionChangeCommitted switches on.
        dt2.Rows.Add(MainForm.Default.rm.GetString("RAll"), 0)
        dt2.Rows.Add(MainForm.Default.rm.GetString("Time_AM"), 1)
        dt2.Rows.Add(MainForm.Default.rm.GetString("Time_PM"), 2)
        dt2.Rows.Add(MainForm.Default.rm.GetString("UserDefine"), 3)
        CB_TimeRange.DataSource = dt2
        CB_TimeRange.DisplayMember = "name"
        CB_TimeRange.ValueMember = "value"
        CB_TimeRange.SelectedIndex = 0
        If DCType = DataConditionType.Chart Then
            BpChartGroupComboBox1.addBPChartGroupData()
        End If
        ' This must run after the labels are wrapped, because the layout depends on their final
        ' widths.
        AdjustObject()
        ' Drop-down widths are measured from the bound tables' display text so that long localized
        ' entries are not cut off.
        CB_DataRange.DropDownWidth = PublicFunction.getComboboxDropDownWidth(dt1, CB_DataRange, g, CB_DataRange.DisplayMember)
        CB_TimeRange.DropDownWidth = PublicFunction.getComboboxDropDownWidth(dt2, CB_TimeRange, g, CB_TimeRange.DisplayMember)
        g.Dispose()
    End Sub

    Private Sub CB_DataRange_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs)
        DTP_BGFrom.Visible = True
        Label4.Visible = True
        DTP_BGTo.Visible = True
        ' Every selection first disables and reshows the pickers, so only Userdefine leaves them
        ' editable and only All leaves them hidden.
        DTP_BGFrom.Enabled = False
        DTP_BGTo.Enabled = False
        ' When today's day number does not exist in the target month, DateAdd falls back to that
        ' month's last day. For example, one month back from the 31st lands on the last day of a
        ' shorter previous month.
        Select Case CInt(CB_DataRange.SelectedValue)
            Case DateRange.Month_1 '過去一個月
                DTP_BGFrom.Value = DateAdd(DateInterval.Month, -1, Today)
                DTP_BGTo.Value = Today
            Case DateRange.Month_2 '過去兩個月
                DTP_BGFrom.Value = DateAdd(DateInterval.Month, -2, Today)
                DTP_BGTo.Value = Today
            Case DateRange.halfyear '過去半年
                DTP_BGFrom.Value = DateAdd(DateInterval.Month, -6, Today)
                DTP_BGTo.Value = Today
            Case DateRange.year '過去一年
                DTP_BGFrom.Value = DateAdd(DateInterval.Year, -1, Today)
                DTP_BGTo.Value = Today
            Case DateRange.All '所有資料
                DTP_BGFrom.Visible = False
                Label4.Visible = False
                DTP_BGTo.Visible = False


            Case DateRange.Userdefine
                DTP_BGFrom.Enabled = True
                DTP_BGTo.Enabled = True

        End Select

    End Sub

    Private Sub CB_TimeRange_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs)
        DateTimePicker1.Enabled = False
        DateTimePicker2.Enabled = False
        ' The switch is on the index, not the value, so reordering the rows in addComboBoxData
        ' would change what each case means.
        Select Case CB_TimeRange.SelectedIndex
            Case 0 '所有資料

                ' The presets share a fixed date, and only the time of day matters given the time
                ' format. AM ends at 11:59 and PM starts at 12:00, so the two halves meet without
                ' overlap at minute granularity.
                DateTimePicker1.Value = Convert.ToDateTime("2006/10/20 00:00")
                DateTimePicker2.Value = Convert.ToDateTime("2006/10/20 23:59")
            Case 1 'AM
                DateTimePicker1.Value = Convert.ToDateTime("2006/10/20 00:00")
                DateTimePicker2.Value = Convert.ToDateTime("2006/10/20 11:59")
            Case 2 'PM
                DateTimePicker1.Value = Convert.ToDateTime("2006/10/20 12:00")
                DateTimePicker2.Value = Convert.ToDateTime("2006/10/20 23:59")
            Case 3 'Userdefine
                DateTimePicker1.Enabled = True
                DateTimePicker2.Enabled = True
        End Select
    End Sub
    ''' <summary>
    ''' get lb_date or lb_time object max goal's X
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function selectLabelObjectMaxX() As Integer
        ' The list always holds at least the date and time widths. After the ascending sort, the
        ' last element is therefore the widest label and is never out of range.
        Dim Tempvalue As New List(Of Integer)
        Tempvalue.Add(lb_Date.Size.Width)
        Tempvalue.Add(lb_Time.Size.Width)
        ' The group label is counted only for Chart, which matches the third row that AdjustObject
        ' lays out.
        If DCType = DataConditionType.Chart Then
            Tempvalue.Add(lb_Group.Size.Width)
        End If

        Tempvalue.Sort()

        Return Tempvalue(Tempvalue.Count - 1)
    End Function
    ''' <summary>
    ''' adjust all object locaion
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub AdjustObject()
        ' The combos start 5 pixels past the widest label but never before X 190. A widest label
        ' of 150 gives 155, which is raised to 190; a widest label of 200 gives 205.
        Dim MaxX As Integer = selectLabelObjectMaxX()
        If MaxX + 5 < 190 Then
            MaxX = 190

        Else
            MaxX = MaxX + 5
        End If
        ' Chart packs three rows at Y 22, 62 and 102, 40 apart, while other types get two rows at
        ' Y 25 and 75, 50 apart. Every label reuses lb_Date's X so the left edges stay aligned.
        If DCType = DataConditionType.Chart Then
            lb_Date.Location = New Point(lb_Date.Location.X, 22)
            lb_Time.Location = New Point(lb_Date.Location.X, lb_Date.Location.Y + 40)
            lb_Group.Location = New Point(lb_Time.Location.X, lb_Time.Location.Y + 40)
        Else
            lb_Date.Location = New Point(lb_Date.Location.X, 25)
            lb_Time.Location = New Point(lb_Date.Location.X, lb_Date.Location.Y + 50)

        End If
        CB_DataRange.Location = New Point(MaxX, lb_Date.Location.Y)
        ' Each row chains left to right: the first picker sits 12 pixels after the combo, the
        ' separator label 5 after it, and the second picker 5 after the label. The +1 and +2
        ' offsets nudge the pickers and the label to line up vertically with the combo.
        DTP_BGFrom.Location = New Point(CB_DataRange.Location.X + CB_DataRange.Size.Width + 12, CB_DataRange.Location.Y + 1)
        Label4.Location = New Point(DTP_BGFrom.Location.X + DTP_BGFrom.Size.Width + 5, CB_DataRange.Location.Y + 2)
        DTP_BGTo.Location = New Point(Label4.Location.X + Label4.Size.Width + 5, CB_DataRange.Location.Y + 1)

        CB_TimeRange.Location = New Point(MaxX, lb_Time.Location.Y)
        DateTimePicker1.Location = New Point(CB_TimeRange.Location.X + CB_TimeRange.Size.Width + 12, CB_TimeRange.Location.Y + 1)
        Label3.Location = New Point(DateTimePicker1.Location.X + DateTimePicker1.Size.Width + 5, CB_TimeRange.Location.Y + 2)
        DateTimePicker2.Location = New Point(Label3.Location.X + Label3.Size.Width + 5, CB_TimeRange.Location.Y + 1)

        ' The group combo follows lb_Group's Y for every type, though only Chart repositions that
        ' label.
        BpChartGroupComboBox1.Location = New Point(MaxX, lb_Group.Location.Y)

    End Sub

End Class
