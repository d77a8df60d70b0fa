Namespace My

    ''' <summary>
    ''' The program starts with MainForm.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Teldalor.MainForm
        End Sub

    End Class

End Namespace
