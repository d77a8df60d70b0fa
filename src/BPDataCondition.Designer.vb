Partial Class BPDataCondition
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Required by the Windows Form Designer
    ''' </summary>
    ''' <remarks></remarks>
    Private components As System.ComponentModel.Container
    Friend CB_DataRange As System.Windows.Forms.ComboBox
    Friend DTP_BGFrom As System.Windows.Forms.DateTimePicker
    Friend DTP_BGTo As System.Windows.Forms.DateTimePicker
    Friend GroupBox1 As System.Windows.Forms.GroupBox
    Friend Label4 As System.Windows.Forms.Label
    Private lb_Date As System.Windows.Forms.Label
    Friend BpChartGroupComboBox1 As Teldalor.BPChartGroupComboBox
    Friend lb_Group As System.Windows.Forms.Label
    Private lb_Time As System.Windows.Forms.Label
    Friend Label3 As System.Windows.Forms.Label
    Friend DateTimePicker2 As System.Windows.Forms.DateTimePicker
    Friend DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend CB_TimeRange As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' 清除任何使用中的資源
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' 此為設計工具所需的程序
    ''' 請勿以程式碼編輯器進行修改
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeComponent()
        CB_DataRange = New ComboBox
        DTP_BGFrom = New DateTimePicker
        DTP_BGTo = New DateTimePicker
        GroupBox1 = New GroupBox
        BpChartGroupComboBox1 = New BPChartGroupComboBox
        lb_Group = New Label
        lb_Time = New Label
        DateTimePicker2 = New System.Windows.Forms.DateTimePicker
        DateTimePicker1 = New System.Windows.Forms.DateTimePicker
        CB_TimeRange = New System.Windows.Forms.ComboBox
        lb_Date = New Label
        Label4 = New Label
        Label3 = New System.Windows.Forms.Label
        GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CB_DataRange
        '
        CB_DataRange.DropDownStyle = ComboBoxStyle.DropDownList
        CB_DataRange.DropDownWidth = 200
        CB_DataRange.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        CB_DataRange.FormattingEnabled = True
        CB_DataRange.Location = New System.Drawing.Point(156, 16)
        CB_DataRange.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        CB_DataRange.Name = "CB_DataRange"
        CB_DataRange.Size = New System.Drawing.Size(148, 25)
        CB_DataRange.TabIndex = 13
        AddHandler CB_DataRange.SelectionChangeCommitted, AddressOf CB_DataRange_SelectionChangeCommitted
        '
        'DTP_BGFrom
        '
        DTP_BGFrom.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DTP_BGFrom.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        DTP_BGFrom.Location = New System.Drawing.Point(313, 18)
        DTP_BGFrom.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        DTP_BGFrom.Name = "DTP_BGFrom"
        DTP_BGFrom.Size = New System.Drawing.Size(105, 25)
        DTP_BGFrom.TabIndex = 11
        '
        'DTP_BGTo
        '
        DTP_BGTo.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DTP_BGTo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        DTP_BGTo.Location = New System.Drawing.Point(432, 18)
        DTP_BGTo.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        DTP_BGTo.Name = "DTP_BGTo"
        DTP_BGTo.Size = New System.Drawing.Size(105, 25)
        DTP_BGTo.TabIndex = 12
        '
        'GroupBox1
        '
        GroupBox1.Controls.Add(Me.BpChartGroupComboBox1)
        GroupBox1.Controls.Add(Me.lb_Group)
        GroupBox1.Controls.Add(Me.lb_Time)
        GroupBox1.Controls.Add(Me.DateTimePicker2)
        GroupBox1.Controls.Add(Me.DateTimePicker1)
        GroupBox1.Controls.Add(Me.CB_TimeRange)
        GroupBox1.Controls.Add(lb_Date)
        GroupBox1.Controls.Add(DTP_BGTo)
        GroupBox1.Controls.Add(DTP_BGFrom)
        GroupBox1.Controls.Add(CB_DataRange)
        GroupBox1.Controls.Add(Label4)
        GroupBox1.Controls.Add(Me.Label3)
        GroupBox1.Location = New System.Drawing.Point(3, 0)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        GroupBox1.Size = New System.Drawing.Size(687, 139)
        GroupBox1.TabIndex = 14
        GroupBox1.TabStop = False
        '
        'BpChartGroupComboBox1
        '
        BpChartGroupComboBox1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        BpChartGroupComboBox1.Location = New System.Drawing.Point(156, 95)
        BpChartGroupComboBox1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        BpChartGroupComboBox1.Name = "BpChartGroupComboBox1"
        BpChartGroupComboBox1.Size = New System.Drawing.Size(148, 32)
        BpChartGroupComboBox1.TabIndex = 27
        BpChartGroupComboBox1.Visible = False
        '
        'lb_Group
        '
        lb_Group.AutoSize = True
        lb_Group.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lb_Group.ForeColor = System.Drawing.Color.White
        lb_Group.Location = New System.Drawing.Point(6, 100)
        lb_Group.Name = "lb_Group"
        lb_Group.Size = New System.Drawing.Size(46, 16)
        lb_Group.TabIndex = 26
        lb_Group.Text = "Label2"
        lb_Group.Visible = False
        '
        'lb_Time
        '
        lb_Time.AutoSize = True
        lb_Time.Font = New System.Drawing.Font("Arial", 9.75!)
        lb_Time.ForeColor = System.Drawing.Color.White
        lb_Time.Location = New System.Drawing.Point(6, 57)
        lb_Time.Name = "lb_Time"
        lb_Time.Size = New System.Drawing.Size(42, 16)
        lb_Time.TabIndex = 24
        lb_Time.Text = "label1"
        '
        'DateTimePicker2
        '
        DateTimePicker2.CustomFormat = "tt HH"
        DateTimePicker2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DateTimePicker2.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        DateTimePicker2.Location = New System.Drawing.Point(432, 57)
        DateTimePicker2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        DateTimePicker2.Name = "DateTimePicker2"
        DateTimePicker2.ShowUpDown = True
        DateTimePicker2.Size = New System.Drawing.Size(105, 21)
        DateTimePicker2.TabIndex = 23
        '
        'DateTimePicker1
        '
        DateTimePicker1.CustomFormat = "tt HH"
        DateTimePicker1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        DateTimePicker1.Location = New System.Drawing.Point(313, 58)
        DateTimePicker1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        DateTimePicker1.Name = "DateTimePicker1"
        DateTimePicker1.ShowUpDown = True
        DateTimePicker1.Size = New System.Drawing.Size(105, 21)
        DateTimePicker1.TabIndex = 22
        '
        'CB_TimeRange
        '
        CB_TimeRange.DropDownStyle = ComboBoxStyle.DropDownList
        CB_TimeRange.DropDownWidth = 148
        CB_TimeRange.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        CB_TimeRange.FormattingEnabled = True
        CB_TimeRange.Location = New System.Drawing.Point(156, 56)
        CB_TimeRange.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        CB_TimeRange.Name = "CB_TimeRange"
        CB_TimeRange.Size = New System.Drawing.Size(148, 23)
        CB_TimeRange.TabIndex = 21
        AddHandler CB_TimeRange.SelectionChangeCommitted, AddressOf CB_TimeRange_SelectionChangeCommitted
        '
        'lb_Date
        '
        lb_Date.AutoSize = True
        lb_Date.Font = New System.Drawing.Font("Arial", 9.75!)
        lb_Date.ForeColor = System.Drawing.Color.White
        lb_Date.Location = New System.Drawing.Point(6, 18)
        lb_Date.Name = "lb_Date"
        lb_Date.Size = New System.Drawing.Size(42, 16)
        lb_Date.TabIndex = 17
        lb_Date.Text = "label1"
        '
        'Label4
        '
        Label4.AutoSize = True
        Label4.ForeColor = System.Drawing.Color.White
        Label4.Location = New System.Drawing.Point(418, 22)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(14, 15)
        Label4.TabIndex = 16
        Label4.Text = "~"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(418, 60)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(14, 15)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "~"
        '
        'BPDataCondition
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(GroupBox1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "BPDataCondition"
        Me.Size = New System.Drawing.Size(697, 165)
        AddHandler Load, AddressOf BPDataCondition_Load
        AddHandler Invalidated, AddressOf BPDataCondition_Invalidated
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
