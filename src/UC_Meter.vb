' Lets the user pick a meter, its user number, a connection way (wired or wireless) and, for
' wireless, a Bluetooth COM port, and reports each choice to the host through two events. On Load,
' UI_setup places the group box, picture and meter label, then loadLists fills the meter and
' connection lists from the saved user profile and soft settings. Picking a meter fills the user
' list and raises rtEvent_MeterID; changing the way or the port raises rtEvent_CONNECT. The host
' then calls checkUIbySave to validate and getParameter to collect the choices as Name/Value rows.
Imports System.Text.RegularExpressions

Public Class UC_Meter
    'bluetooth
    Private bIsSetDataSource_Conway As Boolean
    '-----------------------------
    'soft setting - show multi user or not
    Private bMultiUser As Boolean
    '----------------------------------
    Friend Delegate Sub returnMeterIDEvent(ByVal MeterID As String, ByVal bMultiUser As Boolean, ByVal Meter_AutoNo As String)
    ''' <summary>
    ''' bIsCable is True with iCOM 0 for wired; for wireless it is False with the selected port
    ''' value, 0 for the auto-link entry, or -1 when no port was found.
    ''' </summary>
    Friend Delegate Sub returnConnectEvent(ByVal bIsCable As Boolean, ByVal iCOM As Integer)
    Friend Event rtEvent_MeterID As returnMeterIDEvent
    Friend Event rtEvent_CONNECT As returnConnectEvent
    Public Sub New(ByVal bShowPicture As Boolean, ByVal textColor As System.Drawing.Color, ByVal MODE As UC_Step12.setMode)
        ' Setup用，不需秀照片(只有METER純文字)
        ' Download用，需要秀照片

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        ShowPicture = bShowPicture
        ' The user number row is offered only in download and soft-setting modes; in other modes
        ' it stays hidden even for multi-user meters.
        If MODE = UC_Step12.setMode.download OrElse MODE = UC_Step12.setMode.softsetting Then
            m_ShowUserNo = True
        Else
            m_ShowUserNo = False
        End If

        'soft setting-user color
        lb_NoComMsg.ForeColor = textColor
        Me.lb_comport.ForeColor = textColor
        Me.lbConway.ForeColor = textColor
        Me.l_UserNo.ForeColor = textColor
        Me.Label3.ForeColor = textColor
        lb_NoComMsg.Text = MainForm.Default.rm.GetString("ComPort_Non")
    End Sub
    Private Sub UI_setup(ByVal ShowPicture As Boolean)
        ' 依ShowPicture是否秀照片，調整Label3的位置
        Me.GroupBox1.Location = New System.Drawing.Point(2, 2)
        Me.GroupBox1.Size = New System.Drawing.Size(Me.Size.Width - 4, Me.Size.Height - 4)
        Me.PB_MeterPicture.Location = New System.Drawing.Point(5, 12)
        ' The picture is square, its height equal to its width, 10 px narrower than the group box.
        Me.PB_MeterPicture.Size = New System.Drawing.Size(Me.GroupBox1.Size.Width - 10, Me.GroupBox1.Size.Width - 10)
        Me.PB_MeterPicture.Visible = ShowPicture
        If (ShowPicture = False) Then
            Me.Label3.Location = New System.Drawing.Point(Me.PB_MeterPicture.Location.X, Me.PB_MeterPicture.Location.Y + 10)
        Else
            Me.Label3.Location = New System.Drawing.Point(Me.PB_MeterPicture.Location.X - 2, Me.PB_MeterPicture.Location.Y + Me.PB_MeterPicture.Size.Height + 10)
        End If
    End Sub
    Private ShowPicture As Boolean
    Private m_ShowUserNo As Boolean
    Private Sub showUserNo(ByVal p As Boolean)
        l_UserNo.Visible = p
        cb_UserNo.Visible = p
        cb_UserNo.Enabled = p
        'layout

        Me.CB_Meter.Location = New System.Drawing.Point(Label3.Location.X + 155, Label3.Location.Y - 4)
        ' Rows are stacked 33 px apart, and each combo sits 155 px right of its label and 4 px
        ' higher so their text lines up.
        Me.l_UserNo.Location = New System.Drawing.Point(Label3.Location.X, Label3.Location.Y + 33)
        Me.cb_UserNo.Location = New System.Drawing.Point(l_UserNo.Location.X + 155, l_UserNo.Location.Y - 4)

        Dim Point_X As Integer = Me.Label3.Location.X
        Dim Point_Y As Integer = Me.Label3.Location.Y

        ' Without the user row, the connection row moves up to take its place 33 px under Label3.
        If p = True Then

            Point_X = Me.l_UserNo.Location.X
            Point_Y = Me.l_UserNo.Location.Y


        End If

        Me.lbConway.Location = New System.Drawing.Point(Point_X, Point_Y + 33)
        Me.lb_comport.Location = New System.Drawing.Point(lbConway.Location.X, lbConway.Location.Y + 33)
        Me.cb_Conway.Location = New System.Drawing.Point(lbConway.Location.X + 155, lbConway.Location.Y - 4)

        Me.cb_comport.Location = New System.Drawing.Point(lb_comport.Location.X + 155, lb_comport.Location.Y - 4)
        ' The group box ends 32 px below the port label, so it grows or shrinks with the user row.
        Me.GroupBox1.Size = New System.Drawing.Size(GroupBox1.Size.Width, lb_comport.Location.Y + lb_comport.Size.Height + 32)

        ' The no-port message takes the port row's place, and showNoCom hides that row whenever
        ' the message shows.
        lb_NoComMsg.Location = lb_comport.Location
    End Sub
    Private Sub UC_Meter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' UI_setup must come first, because selecting a meter in loadLists calls showUserNo, which
        ' places every row from Label3's location.
        UI_setup(ShowPicture)
        loadLists()
    End Sub
    Friend Sub loadLists()
        bIsSetDataSource_Conway = True
        CB_Meter.Items.Clear()
        Me.Label3.Text = MainForm.Default.rm.GetString("DownLoad_Step2_Meter")
        Me.l_UserNo.Text = MainForm.Default.rm.GetString("UserNo")
        'Get Meter List
        DT_MeterInfo = getMeterInfo_ALL()
        Dim iSelectIndex As Integer = 0
        Dim i As Integer = 0
        ' tmpAutoNo runs parallel to CB_Meter.Items and is kept in Tag so getParameter can map the
        ' selected index back to the meter's AutoNo.
        Dim tmpAutoNo(DT_MeterInfo.Rows.Count - 1) As String
        For Each dr As DataRow In DT_MeterInfo.Rows
            tmpAutoNo(i) = dr("AutoNo").ToString
            CB_Meter.Items.Add(dr("MeterName").ToString)
            ' Preselects the meter saved in the profile; if none matches, the first meter stays
            ' selected.
            If dr("AutoNo").ToString.Equals(dr_Now_UserProfile("MeterNo").ToString) Then
                iSelectIndex = i
            End If
            i += 1
        Next
        CB_Meter.Tag = tmpAutoNo
        ' After Items.Clear the index is -1, so this always raises CB_Meter_SelectedIndexChanged,
        ' which fills the user list and raises rtEvent_MeterID.
        CB_Meter.SelectedIndex = iSelectIndex

        'Get Conway List
        Dim dt_Conway As New DataTable
        dt_Conway.Columns.Add("Display", GetType(String))
        dt_Conway.Columns.Add("Value", GetType(Integer))
        cb_Conway.DataSource = Nothing
        cb_Conway.Items.Clear()

        ' cable & bluetooth
        lb_comport.Text = MainForm.Default.rm.GetString("DownLoad_Step2_Comport")

        lbConway.Text = MainForm.Default.rm.GetString("Conway")
        cb_Conway.Visible = True
        lbConway.Visible = True

        ' ConWayShow 1 offers only wired and hides the row, 2 offers only wireless, and any other
        ' value offers both.
        If Convert.ToInt32(dt_SoftSetting.Rows(0)("ConWayShow").ToString) = 1 Then
            cb_Conway.Visible = False
            lbConway.Visible = False

            Dim dr As DataRow = dt_Conway.NewRow
            dr("Display") = MainForm.Default.rm.GetString("Conway_Wired")
            dr("Value") = 1
            dt_Conway.Rows.Add(dr)

        ElseIf Convert.ToInt32(dt_SoftSetting.Rows(0)("ConWayShow").ToString) = 2 Then
            Dim dr_BT As DataRow = dt_Conway.NewRow
            dr_BT("Display") = MainForm.Default.rm.GetString("Conway_Wireless")
            dr_BT("Value") = 2
            dt_Conway.Rows.Add(dr_BT)

        Else
            Dim dr_Cable As DataRow = dt_Conway.NewRow
            dr_Cable("Display") = MainForm.Default.rm.GetString("Conway_Wired")
            dr_Cable("Value") = 1
            dt_Conway.Rows.Add(dr_Cable)

            Dim dr_BT As DataRow = dt_Conway.NewRow
            dr_BT("Display") = MainForm.Default.rm.GetString("Conway_Wireless")
            dr_BT("Value") = 2
            dt_Conway.Rows.Add(dr_BT)

        End If

        cb_Conway.DisplayMember = "Display"
        cb_Conway.ValueMember = "Value"
        cb_Conway.DataSource = dt_Conway

        ' Profile ConWay 2 means wireless; any other value is treated as wired.
        If dr_Now_UserProfile("ConWay").ToString = 2.ToString Then
            cb_Conway.SelectedValue = 2
            'load com port
            LoadBluetoothComPort(Convert.ToInt32(dr_Now_UserProfile("MeterComPort")))
        Else
            ' cable
            cb_Conway.SelectedValue = 1

        End If
        ' A saved way that the soft setting no longer offers leaves no selection; the first offered
        ' way is taken instead.
        If cb_Conway.SelectedIndex = -1 Then cb_Conway.SelectedIndex = 0
        ' Called directly because the flag still blocks the handler; the handler is called again
        ' once the flag clears, so the selection logic runs twice on load.
        cb_Conway_select_Event()

        '--------------
        Dim g As Graphics = Me.CreateGraphics
        cb_Conway.DropDownWidth = getComboboxDropDownWidth(dt_Conway, cb_Conway, g)
        CB_Meter.DropDownWidth = getComboboxDropDownWidth(CB_Meter, g)
        g.Dispose()

        Me.PB_MeterPicture.BackgroundImageLayout = ImageLayout.Stretch

        bIsSetDataSource_Conway = False
        cb_Conway_SelectedIndexChanged(Nothing, Nothing)

    End Sub
    'bluetooth
    Private Function LoadBluetoothComPort(ByVal i As Integer) As Boolean

        ' Rebuilds the port list from the Bluetooth COM ports found, preselecting port i when
        ' present. When none is found it returns False, leaves the list empty and shows the
        ' no-port message.
        cb_comport.DataSource = Nothing
        cb_comport.Items.Clear()


        Dim dt_port As New DataTable
        dt_port.Columns.Add("Display", GetType(String))
        dt_port.Columns.Add("Value", GetType(Integer))

        Dim li As List(Of String) = getBluetooth_COM_Port_List()
        If li.Count > 0 Then
            Dim iPortNo As Integer = 0
            Me.showNoCom(False)
            For Each s As String In li

                ' The port number is the digits of the name, so "COM12" gives "12"; it is the
                ' saved port when it equals i.
                Dim iStr As String = Regex.Replace(s, "[^0-9]", "")
                If iStr = i.ToString Then
                    iPortNo = i
                End If
                Dim dr As DataRow = dt_port.NewRow
                dr("Display") = "COM" + iStr
                dr("Value") = Integer.Parse(iStr)
                dt_port.Rows.Add(dr)

            Next
            ' The binding below uses this sorted view, so ports appear in numeric order and the
            ' auto-link row, Value 0, sorts ahead of positive port numbers.
            dt_port.DefaultView.Sort = "Value ASC"

            Dim dr_AutoLink As DataRow = dt_port.NewRow
            dr_AutoLink("Display") = MainForm.Default.rm.GetString("DownLoad_Step2_AutoLink")
            ' The Integer column stores the string "0" as 0, the value getParameter saves as
            ' MeterComPort for auto link.
            dr_AutoLink("Value") = "0"
            dt_port.Rows.InsertAt(dr_AutoLink, 0)

            cb_comport.DataSource = dt_port
            cb_comport.DisplayMember = "Display"
            cb_comport.ValueMember = "Value"

            ' With the saved port absent, Rows(0), the inserted auto-link row, is selected; saved
            ' port 7 with COM3 and COM5 found selects auto link.
            If iPortNo <> 0 Then
                cb_comport.SelectedValue = iPortNo
            Else
                If dt_port.Rows.Count >= 1 Then
                    cb_comport.SelectedValue = dt_port.Rows(0)("Value")

                End If
            End If
            Return True
        Else
            Me.showNoCom(True)

            Return False
        End If

    End Function
    Private Sub showNoCom(ByVal p As Boolean)
        lb_NoComMsg.Visible = p
        showComPort(Not p)
    End Sub
    Private Sub cb_comport_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_comport.SelectedIndexChanged
        'bluetooth , select COMX
        Try
            ' Values that fail to parse, such as the row object returned while the list is bound
            ' before ValueMember is set, are swallowed so no event is raised.
            RaiseEvent rtEvent_CONNECT(False, Integer.Parse(Me.cb_comport.SelectedValue.ToString))
        Catch
        End Try

    End Sub
    Private Sub cb_Conway_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_Conway.SelectedIndexChanged

        If bIsSetDataSource_Conway = True Then Exit Sub
        ' beacuse , select is changed before datasource is setted !
        cb_Conway_select_Event()

    End Sub
    Private Sub cb_Conway_select_Event()

        ' Wireless reloads the ports using the profile's saved port rather than the current
        ' choice, then reports the selected port, or -1 when no port exists.
        If cb_Conway.SelectedValue.ToString = 2.ToString Then
            'set blustooth bound style
            Dim bIsSet As Boolean = LoadBluetoothComPort(Convert.ToInt32(dr_Now_UserProfile("MeterComPort")))
            'MeterComPort : AutoNo of dbo_Com
            If cb_comport.SelectedValue IsNot Nothing Then
                RaiseEvent rtEvent_CONNECT(False, Integer.Parse(Me.cb_comport.SelectedValue.ToString))
            End If
            If bIsSet = False Then
                RaiseEvent rtEvent_CONNECT(False, -1)
            End If

        Else
            'set cable bound style
            RaiseEvent rtEvent_CONNECT(True, 0)


            ' Wired needs no port, so both the port row and the no-port message are hidden.
            showNoCom(False)

            showComPort(False)
        End If

    End Sub
    Private Sub cb_Conway_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_Conway.SelectionChangeCommitted



    End Sub
    Private Sub showComPort(ByVal p As Boolean)
        cb_comport.Visible = p
        lb_comport.Visible = p
    End Sub


    Private DT_MeterInfo As DataTable

    Private Sub CB_Meter_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_Meter.SelectedIndexChanged

        Dim dr As DataRow = Nothing
        For Each dr1 As DataRow In DT_MeterInfo.Rows
            If DT_MeterInfo.Rows.IndexOf(dr1) = CB_Meter.SelectedIndex Then
                dr = dr1
                Exit For
            End If
        Next

        Dim iUserNo As Integer = 0
        ' The rows run parallel to the combo items, so the row is found by SelectedIndex, as
        ' getParameter finds the AutoNo.
        iUserNo = Convert.ToInt16(dr("UserNo").ToString)


        bMultiUser = False
        ' A meter with UserNo of 1 or less is single-user: bMultiUser stays False and the user row
        ' is hidden.
        If iUserNo > 1 Then
            bMultiUser = True
            If m_ShowUserNo = True Then
                showUserNo(True)
            Else
                showUserNo(False)
            End If

            Me.cb_UserNo.DataSource = Nothing
            Dim DT_UserNo As New DataTable
            DT_UserNo.Columns.Add("Display", GetType(String))
            DT_UserNo.Columns.Add("Value", GetType(Integer))
            Dim i As Integer
            ' Users are numbered 1 to UserNo in order, so a row's index plus one equals its value,
            ' which getParameter relies on.
            For i = 1 To iUserNo
                Dim dr3 As DataRow = DT_UserNo.NewRow
                dr3("Display") = MainForm.Default.rm.GetString("User") & " " & i
                dr3("Value") = i
                DT_UserNo.Rows.Add(dr3)
            Next
            Me.cb_UserNo.DataSource = DT_UserNo
            Me.cb_UserNo.DisplayMember = "Display"
            Me.cb_UserNo.ValueMember = "Value"

            ' The last committed user is restored only when it fits this meter; a saved 5 on a
            ' 3-user meter falls back to user 1.
            If My.Settings.SUserNo = 0 OrElse My.Settings.SUserNo > iUserNo Then
                Me.cb_UserNo.SelectedValue = 1

            Else
                Me.cb_UserNo.SelectedValue = My.Settings.SUserNo

            End If

        Else
            showUserNo(False)
        End If

        ' Image.FromFile keeps its file open, so the previous image is disposed before the next is
        ' loaded.
        If Me.PB_MeterPicture.Image IsNot Nothing Then Me.PB_MeterPicture.Image.Dispose()
        Try
            ' The path is relative to the working directory and named after MeterName; a missing
            ' or unreadable file leaves no image on a plain background.
            Me.PB_MeterPicture.Image = Image.FromFile("image\" & dr("MeterName").ToString & ".jpg")
        Catch ex As Exception
            Me.PB_MeterPicture.Image = Nothing
            Me.PB_MeterPicture.BackColor = System.Drawing.Color.LightSteelBlue
        End Try
        RaiseEvent rtEvent_MeterID(dr("MeterID").ToString, bMultiUser, dr("AutoNo").ToString)

    End Sub

    ''' <summary>
    ''' Returns 0 when valid, 1 when no connection way is chosen, and 2 when the port row is shown
    ''' but no port is selected.
    ''' </summary>
    Friend Function checkUIbySave() As Integer
        If cb_Conway.SelectedIndex = -1 Then
            '1 : please select Conway
            Return 1
        ElseIf cb_comport.Visible = True Then
            If cb_comport.SelectedValue Is Nothing Then
                'meter_connect is visiable but not select _> error
                Return 2
            Else
                Return 0
            End If
        Else
            Return 0
        End If
    End Function
    Friend Function getParameter() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("Value", GetType(String))
        Dim Meter_AutoNo() As String

        ' Tag holds the AutoNo array built in loadLists, indexed like CB_Meter's items.
        Meter_AutoNo = CType(CB_Meter.Tag, String())
        dt.Rows.Add("MeterNo", Meter_AutoNo(CB_Meter.SelectedIndex))

        If bMultiUser Then
            ' The user number is wrapped in single quotes, unlike the other values.
            dt.Rows.Add("MeterUserNo", "'" & (cb_UserNo.SelectedIndex + 1).ToString & "'")
        End If
        dt.Rows.Add("ConWay", cb_Conway.SelectedValue.ToString)
        ' Wired always stores port 0.
        If cb_Conway.SelectedValue.ToString = 1.ToString Then
            dt.Rows.Add("MeterComPort", "0")
        Else
            ' With no port found the port list is left empty and the "no port" message shows.
            If cb_comport.Items.Count = 0 Then
                ' Wireless with no port found shows an error and returns Nothing instead of a
                ' table, so callers must check for it.
                MessageBox.Show(MainForm.Default.rm.GetString("Msg_ComError"), MainForm.APP_Title)
                Return Nothing
            Else
                If cb_comport.SelectedValue Is Nothing Then
                    dt.Rows.Add("MeterComPort", "0")
                Else
                    dt.Rows.Add("MeterComPort", cb_comport.SelectedValue.ToString)
                End If
            End If
        End If

        Return dt
    End Function

    Private Sub cb_UserNo_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_UserNo.SelectionChangeCommitted
        ' Only user commits reach My.Settings, so the programmatic selection in
        ' CB_Meter_SelectedIndexChanged leaves the saved user unchanged.
        My.Settings.SUserNo = Convert.ToInt32(Me.cb_UserNo.SelectedValue.ToString)

    End Sub

End Class
