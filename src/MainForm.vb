Imports System.IO
Imports System.Resources

''' <summary>
''' The program's main window. At start it opens the database (made from Database\Teldalor.sql
''' when the file is missing), loads the soft settings, the meter list and the current user profile,
''' and then creates the pages: meter, chart, report, blood-pressure conditions and export.
''' </summary>
Public Class MainForm

    Public Shared ReadOnly rm As New ResourceManager("Teldalor.Lang", GetType(MainForm).Assembly)
    Public Const APP_Title As String = "Teldalor"
    Public Const sDateFormat As String = "yyyy/MM/dd"
    Public Const sTimeFormat As String = "HH:mm"
    Public Shared ReadOnly MSChart_color As Color() = {Color.RoyalBlue, Color.OrangeRed, Color.SeaGreen, Color.DarkOrange, Color.MediumPurple}
    ''' <summary>
    ''' The database file, beside the program.
    ''' </summary>
    Public Shared ReadOnly DBFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Teldalor.db3")

    ''' <summary>
    ''' The running main window.
    ''' </summary>
    Public Shared ReadOnly Property [Default] As MainForm

    Friend WithEvents UC_Meter1 As UC_Meter
    Friend BPDataCondition1 As BPDataCondition
    ' What the meter page chose: set by its events.
    Private sMeterID As String
    Private bMultiUser As Boolean
    Private sMeterAutoNo As String
    Private bIsCable As Boolean
    Private iComPort As Integer

    Public Sub New()
        InitializeComponent()
        _Default = Me
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Text = APP_Title
        Dim bNew As Boolean = Not File.Exists(DBFile)
        DB.createConnectionString("SQLite", DBFile)
        If bNew Then
            Using sr As New StreamReader(GetType(MainForm).Assembly.GetManifestResourceStream("Teldalor.sql"))
                DB.ExecuteNonQuery(sr.ReadToEnd())
            End Using
        End If
        loadUserData()

        ' The pages read the profile as they are made, so they come last.
        tp_Meter.Text = rm.GetString("Tab_Meter")
        tp_Chart.Text = rm.GetString("Tab_Chart")
        tp_Report.Text = rm.GetString("Report")
        tp_BP.Text = rm.GetString("MP_BP")
        tp_Export.Text = rm.GetString("Export")
        btn_Download.Text = rm.GetString("Download")
        btn_ClearMemory.Text = rm.GetString("ClearMemory")
        btn_SetClock.Text = rm.GetString("SetClock")
        btn_Export.Text = rm.GetString("Export")
        UC_Meter1 = New UC_Meter(True, Color.White, UC_Step12.setMode.download) With {.Dock = DockStyle.Left}
        tp_Meter.Controls.Add(UC_Meter1)
        tp_Chart.Controls.Add(New BGChartScatter)
        tp_Report.Controls.Add(New BGPrintReport)
        BPDataCondition1 = New BPDataCondition With {.ConditionType = BPDataCondition.DataConditionType.Chart}
        tp_BP.Controls.Add(BPDataCondition1)
        BPDataCondition1.addComboBoxData()
    End Sub

    Private Sub UC_Meter1_rtEvent_MeterID(ByVal MeterID As String, ByVal bMulti As Boolean, ByVal Meter_AutoNo As String) Handles UC_Meter1.rtEvent_MeterID
        sMeterID = MeterID
        bMultiUser = bMulti
        sMeterAutoNo = Meter_AutoNo
    End Sub

    Private Sub UC_Meter1_rtEvent_CONNECT(ByVal bCable As Boolean, ByVal iCOM As Integer) Handles UC_Meter1.rtEvent_CONNECT
        bIsCable = bCable
        iComPort = iCOM
    End Sub

    ''' <summary>
    ''' Connects to the chosen meter; Nothing, after the message, when no meter answers.
    ''' </summary>
    Private Function connectMeter() As PCLinkLib_Connect
        Dim link As New PCLinkLib_Connect
        Dim sPort As String = iComPort.ToString
        If link.Connect2Meter(sPort, sMeterID, bIsCable, sPort) Then Return link
        MessageBox.Show(rm.GetString("Msg_ComError"), APP_Title)
        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps the meter page's choices in the user profile, downloads the chosen meter user's
    ''' readings and saves them for the current user.
    ''' </summary>
    Private Sub btn_Download_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_Download.Click
        Select Case UC_Meter1.checkUIbySave()
            Case 1
                MessageBox.Show(rm.GetString("Msg_SelectConway"), APP_Title)
                Exit Sub
            Case 2
                MessageBox.Show(rm.GetString("Msg_SelectComPort"), APP_Title)
                Exit Sub
        End Select
        Dim dtPara As DataTable = UC_Meter1.getParameter()
        If dtPara Is Nothing Then Exit Sub
        Dim sSet As New List(Of String)
        Dim values As New List(Of Object)
        For Each dr As DataRow In dtPara.Rows
            sSet.Add(dr("Name").ToString & " = @p" & values.Count)
            values.Add(dr("Value").ToString.Trim("'"c))
        Next
        values.Add(dr_Now_UserProfile("UserNo"))
        DB.ExecuteNonQuery("update UserProfile set " & String.Join(", ", sSet) & " where UserNo = @p" & (values.Count - 1), values.ToArray)
        loadUserData()

        Dim link As PCLinkLib_Connect = connectMeter()
        If link Is Nothing Then Exit Sub
        Dim dt As DataTable = Nothing
        Dim bUserNo As Byte = If(bMultiUser, Convert.ToByte(dr_Now_UserProfile("MeterUserNo")), CByte(0))
        If Not link.DownLoad(bUserNo, Short.MaxValue, dt) Then Exit Sub

        Dim sColumns As New List(Of String)
        Dim sParams As New List(Of String)
        For Each c As DataColumn In dt.Columns
            sColumns.Add(c.ColumnName)
            sParams.Add("@p" & c.Ordinal)
        Next
        Dim sSQL As String = "insert into MResult (" & String.Join(", ", sColumns) & ") values (" & String.Join(", ", sParams) & ")"
        Dim sSaveTime As String = DateTime2String_Date(Now) & " " & Now.ToString("HH:mm:ss")
        For Each dr As DataRow In dt.Rows
            dr("UserNo") = dr_Now_UserProfile("UserNo")
            dr("MeterNo") = sMeterAutoNo
            dr("SaveDTime") = sSaveTime
            DB.ExecuteNonQuery(sSQL, dr.ItemArray)
        Next
        MessageBox.Show(String.Format(rm.GetString("Msg_DownloadCount"), dt.Rows.Count), APP_Title)
    End Sub

    Private Sub btn_ClearMemory_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_ClearMemory.Click
        Dim link As PCLinkLib_Connect = connectMeter()
        If link Is Nothing Then Exit Sub
        MessageBox.Show(rm.GetString(If(link.ClearRecord(bMultiUser), "Msg_ClearOK", "Msg_ComError")), APP_Title)
    End Sub

    Private Sub btn_SetClock_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_SetClock.Click
        Dim link As PCLinkLib_Connect = connectMeter()
        If link Is Nothing Then Exit Sub
        MessageBox.Show(rm.GetString(If(link.setTime(Now, sMeterID), "Msg_SetClockOK", "Msg_ComError")), APP_Title)
    End Sub

    ''' <summary>
    ''' Writes the current user's readings as comma-separated text, with a header line, to the
    ''' path the Export dialog gives; a cancelled dialog gives none.
    ''' </summary>
    Private Sub btn_Export_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_Export.Click
        Dim sPath As String
        Using frm As New Export
            frm.ShowDialog(Me)
            sPath = frm.tb_Path.Text
        End Using
        If sPath = String.Empty Then Exit Sub
        Dim dt As DataTable = DB.getDataTable("select MDate, MTime, PParasType, PParasSubType, PValue1, PValue2, PValue3, PMeterSlotType, SMPType, SValue1, PMeasuredStatus, SMeasuredStatus, Note from MResult where UserNo = @p0 order by MDate, MTime", dr_Now_UserProfile("UserNo"))
        Using sw As New StreamWriter(sPath)
            sw.WriteLine(String.Join(",", dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
            For Each dr As DataRow In dt.Rows
                sw.WriteLine(String.Join(",", dr.ItemArray))
            Next
        End Using
        MessageBox.Show(String.Format(rm.GetString("Msg_ExportOK"), dt.Rows.Count, sPath), APP_Title)
    End Sub

End Class
