''' <summary>
''' The progress window shown while readings are downloaded. Each setContent is one record.
''' </summary>
Public Class DownLoadState
    Inherits Form

    Friend Label1 As New Label With {.Location = New Point(12, 12), .AutoSize = True}
    Friend ProgressBar1 As New ProgressBar With {.Location = New Point(12, 40), .Size = New Size(300, 20)}

    Public Sub New()
        Text = MainForm.APP_Title
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(324, 72)
        ControlBox = False
        ShowInTaskbar = False
        Controls.Add(Label1)
        Controls.Add(ProgressBar1)
    End Sub

    Public Sub setContent(ByVal sText As String)
        Label1.Text = sText
        ' Advances one step per call and stops at Maximum, so extra calls leave the bar full
        ' instead of going past its range.
        If ProgressBar1.Value < ProgressBar1.Maximum Then ProgressBar1.Value += 1
        ' Repaints at once so that each record's text shows while the caller is still busy.
        Refresh()
    End Sub

End Class
