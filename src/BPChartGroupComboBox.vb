''' <summary>
''' Drop-down of the blood-pressure chart styles: the trend over the dates, by time of day and by
''' weekday, as for the other readings.
''' </summary>
Public Class BPChartGroupComboBox
    Inherits ChartGroupComboBox

    Public Sub addBPChartGroupData()
        addChartGroupData()
    End Sub

End Class
