''' <summary>
''' Displays the report object passed to the constructor in a Crystal Reports viewer, titled with
''' the application title.
''' </summary>
Public Class ReportViewForm

    Dim ReportObject As Object

    Public Sub New(ByVal Rep As Object)

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        CrystalReportViewer1.ReportSource = Rep
    End Sub

    Private Sub ReportViewForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = MainForm.APP_Title
    End Sub
End Class
