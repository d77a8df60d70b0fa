' Shows a small export dialog that proposes a CSV path in My Documents with a timestamped default
' name, and lets the user pick another path through a save dialog opened by clicking the path box.
' The form is clipped to a rounded rectangle on load, and its picture-box buttons swap images for
' hover and press states. Next closes the dialog with OK and the chosen path in tb_Path. Cancel
' empties tb_Path and closes with Cancel, so a caller can read the path together with the dialog
' result.
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions

Public Class Export

    ''' <summary>
    ''' Base name without extension, built on load and reused as the save dialog's default name.
    ''' </summary>
    Dim sFileName As String

    Public Sub New()

        ' Add any initialization after the InitializeComponent() call.
        InitializeComponent()


        l_Path.Text = MainForm.rm.GetString("Export_FileName")
    End Sub

    Private Sub Export_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setToolTip()
        ' The formatted date and time are stripped to digits only, so separators such as ":" or
        ' "/" never reach the file name; a time shown as 13:05:09 contributes 130509.
        sFileName = "ExportFile_" & Regex.Replace(Date.Now.ToString(MainForm.sDateFormat), "[^0-9]", "") & Regex.Replace(Date.Now.ToString(MainForm.sTimeFormat), "[^0-9]", "")
        tb_Path.Text = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\" & sFileName & ".csv"

        ' The region is built from the size the form has at load time, so a later resize keeps the
        ' old outline.
        adjustForm()
    End Sub

    Private Sub adjustForm()

        Dim gp As New GraphicsPath

        Dim x As Single = 0
        Dim y As Single = 0

        Dim xwidth As Single = Me.Size.Width
        Dim ywidth As Single = Me.Size.Height

        Dim xround As Single = 20
        Dim yround As Single = 20

        ' Each corner arc sits in a 20x20 box and sweeps 90 degrees from 180, 270, 0 and 90 in
        ' turn, tracing the corners clockwise with a radius of 10; CloseAllFigures joins them with
        ' the straight edges.
        gp.AddArc(x, y, xround, yround, 180, 90)
        gp.AddArc(xwidth - xround, y, xround, yround, 270, 90)
        gp.AddArc(xwidth - xround, ywidth - yround, xround, yround, 0, 90)
        gp.AddArc(x, ywidth - yround, xround, yround, 90, 90)
        gp.CloseAllFigures()

        Me.Region = New Region(gp)

        gp.Dispose()

    End Sub

    Private Sub setToolTip()
        tt_Export.SetToolTip(Me.PB_Next, MainForm.rm.GetString("Button_OK"))
        tt_Export.SetToolTip(Me.PB_Cancel, MainForm.rm.GetString("Button_Cancel"))

    End Sub

    Private Sub PB_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_Cancel.Click
        ' Cleared so a caller that reads tb_Path after a cancel gets an empty path.
        tb_Path.Text = String.Empty
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub PB_Next_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_Next.MouseDown
        ' Pressed state; MouseUp returns to the hover image and MouseLeave to the plain image.
        PB_Next.Image = My.Resources.Button_Next_Enter
    End Sub

    Private Sub PB_Next_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_Next.MouseEnter
        PB_Next.Image = My.Resources.Button_Next_Select
    End Sub

    Private Sub PB_Next_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_Next.MouseLeave
        PB_Next.Image = My.Resources.Button_Next
    End Sub

    Private Sub PB_Next_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_Next.MouseUp
        PB_Next.Image = My.Resources.Button_Next_Select
    End Sub

    Private Sub PB_Cancel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_Cancel.MouseDown
        PB_Cancel.Image = My.Resources.Button_Cancel_Enter
    End Sub

    Private Sub PB_Cancel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_Cancel.MouseEnter
        PB_Cancel.Image = My.Resources.Button_Cancel_Select
    End Sub

    Private Sub PB_Cancel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_Cancel.MouseLeave
        PB_Cancel.Image = My.Resources.Button_Cancel
    End Sub
    Private Sub PB_Cancel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_Cancel.MouseUp
        PB_Cancel.Image = My.Resources.Button_Cancel_Select
    End Sub

    Private Sub tb_Path_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tb_Path.Click
        ' FilterIndex counts from 1, so 2 preselects the csv entry.
        sfd_FileName.Filter = "text file (*.txt)|*.txt|csv file (*.csv)|*.csv"
        sfd_FileName.FilterIndex = 2

        sfd_FileName.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        sfd_FileName.DefaultExt = "csv"
        sfd_FileName.AddExtension = True
        sfd_FileName.RestoreDirectory = True
        ' The name has no extension; with AddExtension set, the dialog appends the extension of
        ' the chosen filter or DefaultExt.
        sfd_FileName.FileName = sFileName
        sfd_FileName.SupportMultiDottedExtensions = False

        ' If the user cancels, the path box keeps its previous value.
        If sfd_FileName.ShowDialog = Windows.Forms.DialogResult.OK Then
            tb_Path.Text = sfd_FileName.FileName
        End If
    End Sub


    Private Sub PB_Next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_Next.Click
        ' Setting DialogResult on a modally shown form closes it and returns OK to the caller.
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
