Namespace My

    ''' <summary>
    ''' The program starts with MainForm and writes My.Settings when it ends.
    ''' </summary>
    Partial Friend Class MyApplication

        Public Sub New()
            Me.SaveMySettingsOnExit = True
        End Sub

        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shutdown
            If Me.SaveMySettingsOnExit Then My.Settings.Save()
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Teldalor.MainForm
        End Sub

    End Class

End Namespace
