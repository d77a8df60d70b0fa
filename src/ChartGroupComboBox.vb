''' <summary>
''' Drop-down of the chart styles, in Chart_enum order.
''' </summary>
Public Class ChartGroupComboBox
    Inherits UserControl

    Public WithEvents ComboBox1 As New ComboBox With {.Dock = DockStyle.Fill, .DropDownStyle = ComboBoxStyle.DropDownList}

    Public Sub New()
        Controls.Add(ComboBox1)
        Size = New Size(155, 26)
    End Sub

    Public Sub addChartGroupData()
        ' Cleared first so that a repeated call does not add the styles twice.
        ComboBox1.Items.Clear()
        For Each c As Chart_enum In [Enum].GetValues(GetType(Chart_enum))
            ComboBox1.Items.Add(MainForm.rm.GetString("Chart_" & c.ToString))
        Next
        ' Items go in enum value order 0, 1, 2, so the index equals the Chart_enum value.
        ComboBox1.SelectedIndex = Chart_enum.LinearTrend
    End Sub

End Class
