' Connects to a measuring meter over USB HID, a wired serial port or a Bluetooth serial port, then
' downloads its records, clears them or sets its clock through the meter library. Connect2Meter
' fixes the link type and stores the port that worked. ClearRecord, setTime and DownLoad later
' reconnect through ConnectMeter with that stored port and the stored model code, do their work
' and then call disConnect. On a cable link ConnectByHID is tried first and ConnectByRS232 second,
' while a Bluetooth link goes straight to ConnectByRS232, which finds a port with connectRS232 and
' then builds the model-specific meter on it. The connection fields and the remembered baud rate
' are Shared and carry over between instances, while myMeter, MeterID and the stored port belong
' to each instance.
Option Strict On
Imports TeldaLor.PcLink.Connection
Imports TeldaLor.PcLink.Meter
Imports TeldaLor.PcLink.Meter.Record
Imports TeldaLor.PcLink.Helper
Imports System.Threading
Imports System.Text

Public Class PCLinkLib_Connect

    ''' <summary>
    ''' Vendor and product IDs for every SiliconLabHIDConnection. The _ST pair below is used only
    ''' for the ST_HIDConnection in the HID case "4261".
    ''' </summary>
    Const MeterVID As UInt16 = &H10C4
    Const MeterPID As UInt16 = &HEA80

    Const MeterVID_ST As UInt16 = &H255A
    Const MeterPID_ST As UInt16 = &H4FFF

    ''' <summary>
    ''' Four-character model code taken from characters three to six of the caller's meter ID, so
    ''' "XY4243" gives "4243". It picks the connection recipe in both connect methods and is
    ''' compared with the project number the meter reports.
    ''' </summary>
    Private MeterID As String
    ''' <summary>
    ''' Port number string from the last successful Connect2Meter. clearMemory, setTime and DownLoad
    ''' pass it back to ConnectMeter so they reconnect to the same port.
    ''' </summary>
    Private sMeterMAC_ComPort As String
    ''' <summary>
    ''' Shared, so every instance sees the same connection objects. disConnect sets the two serial
    ''' fields to Nothing but only disconnects myConn.
    ''' </summary>
    Shared myConn As SiliconLabHIDConnection
    Shared myRSConn As RS232Connection
    Shared myRSConn_BT As RS232Connection_forBT
    ''' <summary>
    ''' Meter object built by the last connect. Every read, clear and clock call goes through it.
    ''' Unlike the connection fields it belongs to one instance.
    ''' </summary>
    Private myMeter As AbstractMeter
    ''' <summary>
    ''' Remembered serial baud rate, shared by all instances. The zero value means unknown and makes
    ''' connectRS232 probe rates again. It is set after a successful probe and reset to zero when a
    ''' connect at the remembered rate fails.
    ''' </summary>
    Shared connectBaudRateType As BaudRateType
    ''' <summary>
    ''' Link type. cable covers HID plus wired serial ports, and V2_3 covers the Bluetooth serial
    ''' path, which uses the Bluetooth port list and RS232Connection_forBT.
    ''' </summary>
    Private Enum Connectby
        cable = 0
        V2_3 = 1
    End Enum
    ''' <summary>
    ''' Set only by Connect2Meter and read by every later call, so clearMemory, setTime and DownLoad
    ''' reuse the link type of the last Connect2Meter.
    ''' </summary>
    Private connectWay As Connectby
    ''' <summary>
    ''' Retry count passed as the last constructor argument to the meters that ConnectByRS232 builds
    ''' with explicit settings. ConnectByHID passes literal values instead.
    ''' </summary>
    private iretry as integer = 3
    ''' <summary>
    ''' Pause in milliseconds on the V2_3 path. connectRS232 applies it after creating a Bluetooth
    ''' connection, and the Case Else branch of ConnectByRS232 applies it both before and after.
    ''' </summary>
    Private iV2_V3_delay As Integer = 500

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Public entry point: sets the link type, connects, and on success stores Successful_Port for
    ''' later reconnects. Only the serial paths write Successful_Port, so after a HID success the
    ''' caller's original value is what gets stored.
    ''' </summary>
    Friend Function Connect2Meter(ByVal sMAC As String, ByVal Meter_ID As String, ByVal IsCable As Boolean, ByRef Successful_Port As String) As Boolean
        connectWay = Connectby.V2_3
        If IsCable Then
            connectWay = Connectby.cable
        End If
        Dim b As Boolean = ConnectMeter(sMAC, Meter_ID, Successful_Port)
        If b Then
            sMeterMAC_ComPort = Successful_Port
        End If
        Connect2Meter = b
    End Function


    ''' <summary>
    ''' Chooses the connection path from connectWay. On cable it takes the model code when Meter_ID
    ''' has at least six characters (otherwise the previous MeterID stays), tries HID, and falls
    ''' back to serial. On Bluetooth it accepts only the values checked below.
    ''' </summary>
    Private Function ConnectMeter(ByVal sMAC As String, ByVal Meter_ID As String, ByRef Successful_Port As String) As Boolean
        If connectWay = Connectby.cable Then
            If Meter_ID.Length >= 6 Then MeterID = Meter_ID.Substring(2, 4)
            If ConnectByHID() Then Return True
            ' An empty value or one of 12 or more characters becomes "0", which ConnectByRS232
            ' treats as a request to scan every cable port. Any other text must parse as an
            ' integer, or Integer.Parse throws to the caller.
            If sMAC = String.Empty OrElse sMAC.Length >= 12 Then sMAC = "0"
            Return ConnectByRS232(Integer.Parse(sMAC), Successful_Port)
        Else
            ' Stored before the connect, so it holds this value even when the connect fails.
            sMeterMAC_ComPort = sMAC
            ' Values that are not 12 characters long, plus the one 12-character literal, go on to
            ' the Bluetooth serial connect with their parsed number as the port. A parsed number
            ' of zero or less means scan every Bluetooth port. Any other 12-character value
            ' returns False without trying.
            If sMAC = "000000000000" OrElse sMAC.Length <> "000000000000".Length Then
                If Meter_ID.Length >= 6 Then MeterID = Meter_ID.Substring(2, 4)
                connectWay = Connectby.V2_3
                Return ConnectByRS232(Integer.Parse(sMAC), Successful_Port)
            End If
            Return False
        End If
    End Function


    ''' <summary>
    ''' Opens a HID connection with the recipe chosen by MeterID, sometimes retrying at another baud
    ''' rate or with another meter class, and leaves the result in myConn and myMeter. Every case
    ''' decides bSuccessful. The shared check after the Select then decides for most meter classes.
    ''' </summary>
    Private Function ConnectByHID() As Boolean
        Dim bSuccessful As Boolean = False
        Try
            Select Case MeterID
                ' Td4243 at 9600 baud. Its Connect result is the outcome, and an exception falls
                ' to the outer Catch.
                Case "4243"
                    'TD-4243
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                    myMeter = New Td4243(myConn, 7, 50, 500, 3)
                    bSuccessful = myMeter.Connect
                ' Three attempts in order: library auto-detection at 9600 followed by a probe
                ' exchange, then auto-detection at 19200, then Td4243 at 9600. triedTD4237Connect
                ' records whether the first auto-detection returned. So the 19200 attempt runs
                ' only when that call threw, not when only the probe failed.
                Case "4231"
                    'TD-4237
                    Dim triedTD4237Connect As Boolean = False
                    myConn = ConnectionManager.CreateSiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                    Try
                        myMeter = MeterManager.GetConnectedMeter(myConn)
                        triedTD4237Connect = True
                    Catch
                        bSuccessful = False
                        myConn.DisconnectMeter()
                    End Try
                    If triedTD4237Connect Then
                        Try
                            ' Only whether this exchange throws decides success; its reply is not
                            ' examined.
                            Dim cmd As Byte() = {&H51, &H24, 0, 0, 0, 0, &HA3}
                            myConn.SendAndReceive(cmd, 8)
                            bSuccessful = True
                        Catch
                            bSuccessful = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                    ' Reached only when the 9600 auto-detection itself threw.
                    If bSuccessful = False AndAlso triedTD4237Connect = False Then
                        myConn = ConnectionManager.CreateSiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                        Try
                            myMeter = MeterManager.GetConnectedMeter(myConn)
                            bSuccessful = True
                        Catch
                            bSuccessful = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                    ' Last attempt for this model: treat it as a Td4243 at 9600. Td4243 is exempt
                    ' from the project-number check below, so success here rests on Connect alone.
                    If bSuccessful = False Then
                        myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                        Try
                            myMeter = New Td4243(myConn, 7, 50, 500, 3)
                            bSuccessful = myMeter.Connect
                        Catch
                            bSuccessful = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                ' Model "4223" uses the Td4243 class too, so it also skips the project-number
                ' check.
                Case "4223"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                    myMeter = New Td4243(myConn, 7, 50, 500, 3)
                    bSuccessful = myMeter.Connect
                ' GenBgmMeter at 19200 first, falling back to Td4222 at 9600 when that attempt
                ' fails or throws.
                Case "4225"
                    'TD-4225
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                    Try
                        myMeter = New GenBgmMeter(myConn)
                        bSuccessful = myMeter.Connect
                    Catch
                        myMeter.Disconnect()
                        bSuccessful = False
                    End Try
                    If bSuccessful = False Then
                        myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                        myMeter = New Td4222(myConn, 1, 50, 1000, 1)
                        Try
                            bSuccessful = myMeter.Connect
                            bSuccessful = True
                        Catch
                            bSuccessful = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                ' Td4227 is not in the exemption list below, so its reported project number must
                ' still match MeterID.
                Case "4227"
                    'TD-4227
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                    myMeter = New Td4227(myConn, 7, 50, 500, 3)
                    bSuccessful = myMeter.Connect
                ' Over HID, "4222" uses GenBgmMeter at 19200. The serial path handles the same
                ' code with Td4222 at 9600.
                Case "4222"
                    myConn = ConnectionManager.CreateSiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                    myMeter = New GenBgmMeter(myConn, 1, 50, 500, 3)
                    bSuccessful = myMeter.Connect
                ' Td4222 at 9600 for both codes. Td4222 is exempt from the project-number check.
                Case "4209", "4207"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                    myMeter = New Td4222(myConn, 1, 50, 1000, 1)
                    bSuccessful = myMeter.Connect
                ' Generic meter class at 19200. The project-number check below confirms the model.
                Case "4238", "4253", "4255"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                    myMeter = New GenBgmMeter(myConn, 1, 50, 500, 2)
                    bSuccessful = myMeter.Connect

                ' Uses the ST connection with its own vendor and product IDs. myConn is not
                ' assigned here, so this connection is reached only through myMeter.
                Case "4261"
                    Dim STMyConnection As New ST_HIDConnection(MeterVID_ST, MeterPID_ST)
                    myMeter = New GenBgmMeter(STMyConnection, 1, 50, 500, 3)
                    bSuccessful = myMeter.Connect
                ' Td3213 at 19200, retried at 9600 when the first try returns False or throws.
                Case "3213", "3215"
                    'TD-3213
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                    Try
                        myMeter = New Record.Td3213(myConn, 7, 50, 500, 3)
                        bSuccessful = myMeter.Connect
                    Catch
                        bSuccessful = False
                        myConn.DisconnectMeter()
                    End Try
                    If bSuccessful = False Then
                        myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                        Try
                            myMeter = New Record.Td3213(myConn, 7, 50, 500, 3)
                            bSuccessful = myMeter.Connect
                        Catch
                            bSuccessful = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                ' GenBpmMeter at 19200 with its default settings.
                Case "3128"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                    myMeter = New GenBpmMeter(myConn)
                    bSuccessful = myMeter.Connect
                ' GenBpmMeter at 19200 first. The Td3018_527 fallback at 9600 also needs a
                ' GetMemoryData call to complete without throwing before it counts as connected.
                Case "3022", "3018", "3026"
                    myConn = ConnectionManager.CreateSiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                    Try
                        myMeter = New GenBpmMeter(myConn)
                        bSuccessful = myMeter.Connect
                    Catch
                        myMeter.Disconnect()
                        bSuccessful = False
                    End Try
                    If bSuccessful = False Then
                        'TD-3018
                        myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud9600)
                        myMeter = New Td3018_527(myConn, 10, 50, 500, 1)
                        Try
                            bSuccessful = myMeter.Connect
                            myMeter.GetMemoryData(CByte(0), CByte(0))
                            bSuccessful = True
                        Catch
                            bSuccessful = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                ' Unknown model code: let the library detect the meter at 19200. Success here only
                ' means the connection was created and detection returned, and the project-number
                ' check then decides.
                Case Else
                    myConn = ConnectionManager.CreateSiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.Baud19200)
                    If myConn IsNot Nothing Then
                        myMeter = MeterManager.GetConnectedMeter(myConn)
                        bSuccessful = True
                    End If
            End Select

            ' Td3018_527, Td4222 and Td4243 meters skip this check. For the others, a project
            ' number of six or more characters is cut from its third character, so "AB4238" gives
            ' "4238", and a shorter one keeps its first four. The result is compared with MeterID
            ' ignoring case, and a number shorter than four characters throws into the Catch.
            If Not TypeOf myMeter Is Td3018_527 AndAlso Not TypeOf myMeter Is Td4222 AndAlso Not TypeOf myMeter Is Td4243 Then
                If bSuccessful Then
                    Dim mf As MeterInfo = myMeter.GetMeterInfo()
                    Dim sProjectNo As String = If(mf.ProjectNo.Length >= 6, mf.ProjectNo.Substring(2, 4), mf.ProjectNo.Substring(0, 4))
                    If sProjectNo.ToLower = MeterID.ToLower Then
                        bSuccessful = True
                    Else
                        bSuccessful = False
                        disConnect()
                    End If
                End If
            End If
        Catch
            bSuccessful = False
            disConnect()

        End Try


        Return bSuccessful
    End Function

    ''' <summary>
    ''' Finds a working serial port, then builds the model-specific meter on it. A ComPort of zero
    ''' or less scans the port list for the current link type; a positive ComPort is tried alone.
    ''' connectRS232 only proves a port answers at some baud rate and closes it again, so the Select
    ''' below reopens the port for the meter and repeats the project-number check from ConnectByHID.
    ''' </summary>
    Private Function ConnectByRS232(ByVal ComPort As Integer, ByRef Successful_Port As String) As Boolean
        Dim b As Boolean = False
        Dim i As Integer = 0
        ' Set to the given port now. During a scan it is overwritten with each port tried, so
        ' afterwards it names the accepted port, or the last one tried if none answered.
        Dim strPort As String = "COM" & ComPort
        If ComPort <= 0 Then
            Dim list As List(Of String)
            If connectWay = Connectby.cable Then
                list = PublicFunction.getTeldalor_COM_Port_List()
            Else
                list = PublicFunction.getBluetooth_COM_Port_List()
            End If

            Dim newlist As List(Of Short) = New List(Of Short)
            Dim strNumber, str As String
            'accept: ["1", "2", "5"]
            '"COM8   Standard Serial over Bluetooth link (COM8)"
            For Each str In list
                ' Keeps only the digits, so an entry "COM5" gives 5. TryParse sets i to 0 when no
                ' number results, and the check below skips that entry.
                strNumber = System.Text.RegularExpressions.Regex.Replace(str, "[^0-9]", "")
                Integer.TryParse(strNumber, i)
                If i > 0 Then
                    newlist.Add(CShort(i))
                End If
            Next
            ' Sorting makes the scan try lower port numbers first, so the lowest answering port
            ' wins.
            newlist.Sort()
            ' The two loops differ only in the link type passed to connectRS232. Successful_Port
            ' receives the bare number, such as "5", not "COM5".
            If connectWay = Connectby.cable Then
                For i = 0 To newlist.Count - 1
                    strPort = "COM" & newlist.Item(i)

                    If connectRS232(strPort, MeterID, Connectby.cable) Then
                        Successful_Port = newlist.Item(i).ToString
                        b = True
                        Exit For
                    End If
                Next
            Else
                For i = 0 To newlist.Count - 1
                    strPort = "COM" & newlist.Item(i)
                    If connectRS232(strPort, MeterID, Connectby.V2_3) Then
                        Successful_Port = newlist.Item(i).ToString
                        b = True
                        Exit For
                    End If
                Next
            End If
        Else
            ' A fixed port is written to Successful_Port before it is tested. Connect2Meter keeps
            ' it only when the connect succeeds.
            Successful_Port = ComPort.ToString
            b = connectRS232(strPort, MeterID, connectWay)
        End If


        ' Each case reopens the port found above, mostly at a fixed baud rate for its model. Cases
        ' "4243" and "4261" and Case Else reuse connectBaudRateType, the rate connectRS232 just
        ' confirmed.
        If b Then
            Try
                Select Case MeterID
                    Case "4243"
                        'TD-4243
                        If connectWay = Connectby.cable Then
                            myRSConn = New RS232Connection(strPort, connectBaudRateType)
                            myMeter = New Td4243(myRSConn, 7, 50, 500, iretry)
                        Else
                            myRSConn_BT = New RS232Connection_forBT(strPort, connectBaudRateType)
                            myMeter = New Td4243(myRSConn_BT, 7, 50, 500, iretry)
                        End If
                        b = myMeter.Connect
                    ' Same three-step order as the HID path: auto-detection at 9600 plus the
                    ' probe, auto-detection at 19200 only if the first auto-detection threw, then
                    ' Td4243 at 9600.
                    Case "4231"
                        'TD-4237
                        Dim triedTD4237Connect As Boolean = False
                        Try
                            If connectWay = Connectby.cable Then
                                myRSConn = ConnectionManager.CreateRS232Connection(strPort, BaudRateType.Baud9600)
                                myMeter = MeterManager.GetConnectedMeter(myRSConn)
                            Else
                                myRSConn_BT = ConnectionManager.CreateBTRS232Connection(strPort, BaudRateType.Baud9600)
                                myMeter = MeterManager.GetConnectedMeter(myRSConn_BT)
                            End If
                            triedTD4237Connect = True
                        Catch
                            b = False
                            If connectWay = Connectby.cable Then
                                myRSConn.DisconnectMeter()
                            Else
                                myRSConn_BT.DisconnectMeter()
                            End If
                        End Try
                        If triedTD4237Connect Then
                            Try
                                ' As on the HID path, only whether this exchange throws matters.
                                Dim cmd As Byte() = {&H51, &H24, 0, 0, 0, 0, &HA3}
                                If connectWay = Connectby.cable Then
                                    myRSConn.SendAndReceive(cmd, 8)
                                Else
                                    myRSConn_BT.SendAndReceive(cmd, 8)
                                End If
                                b = True
                            Catch
                                b = False
                                If connectWay = Connectby.cable Then
                                    myRSConn.DisconnectMeter()
                                Else
                                    myRSConn_BT.DisconnectMeter()
                                End If
                            End Try
                        End If
                        If b = False AndAlso triedTD4237Connect = False Then
                            Try
                                If connectWay = Connectby.cable Then
                                    myRSConn = ConnectionManager.CreateRS232Connection(strPort, BaudRateType.Baud19200)
                                    myMeter = MeterManager.GetConnectedMeter(myRSConn)
                                Else
                                    myRSConn_BT = ConnectionManager.CreateBTRS232Connection(strPort, BaudRateType.Baud19200)
                                    myMeter = MeterManager.GetConnectedMeter(myRSConn_BT)
                                End If
                                b = True
                            Catch
                                b = False
                                If connectWay = Connectby.cable Then
                                    myRSConn.DisconnectMeter()
                                Else
                                    myRSConn_BT.DisconnectMeter()
                                End If
                            End Try
                        End If
                        If b = False Then
                            Try
                                If connectWay = Connectby.cable Then
                                    myRSConn = New RS232Connection(strPort, BaudRateType.Baud9600)
                                    myMeter = New Td4243(myRSConn, 7, 50, 500, iretry)
                                Else
                                    myRSConn_BT = New RS232Connection_forBT(strPort, BaudRateType.Baud9600)
                                    myMeter = New Td4243(myRSConn_BT, 7, 50, 500, iretry)
                                End If

                                b = myMeter.Connect
                            Catch
                                b = False
                                If connectWay = Connectby.cable Then
                                    myRSConn.DisconnectMeter()
                                Else
                                    myRSConn_BT.DisconnectMeter()
                                End If
                            End Try
                        End If
                    ' Model "4223" uses the Td4243 class at 9600, exempt from the project-number
                    ' check.
                    Case "4223"
                        If connectWay = Connectby.cable Then
                            myRSConn = New RS232Connection(strPort, BaudRateType.Baud9600)
                            myMeter = New Td4243(myRSConn, 7, 50, 500, iretry)
                        Else
                            myRSConn_BT = New RS232Connection_forBT(strPort, BaudRateType.Baud9600)
                            myMeter = New Td4243(myRSConn_BT, 7, 50, 500, iretry)
                        End If
                        b = myMeter.Connect
                    ' GenBgmMeter at 19200 first, falling back to Td4222 at 9600 when it returns
                    ' False or throws.
                    Case "4225"
                        'TD-4225
                        Try
                            If connectWay = Connectby.cable Then
                                myRSConn = New RS232Connection(strPort, BaudRateType.Baud19200)
                                myMeter = New GenBgmMeter(myRSConn)
                            Else
                                myRSConn_BT = New RS232Connection_forBT(strPort, BaudRateType.Baud19200)
                                myMeter = New GenBgmMeter(myRSConn_BT)
                            End If
                            b = myMeter.Connect
                        Catch
                            myMeter.Disconnect()
                            b = False
                        End Try
                        If b = False Then
                            If connectWay = Connectby.cable Then
                                myRSConn = New RS232Connection(strPort, BaudRateType.Baud9600)
                                myMeter = New Td4222(myRSConn, 1, 50, 1000, iretry)
                            Else
                                myRSConn_BT = New RS232Connection_forBT(strPort, BaudRateType.Baud9600)
                                myMeter = New Td4222(myRSConn_BT, 1, 50, 1000, iretry)
                            End If
                            Try
                                b = myMeter.Connect
                                b = True
                            Catch
                                b = False
                                If connectWay = Connectby.cable Then
                                    myRSConn.DisconnectMeter()
                                Else
                                    myRSConn_BT.DisconnectMeter()
                                End If
                            End Try
                        End If
                    Case "4227"
                        'TD-4227
                        If connectWay = Connectby.cable Then
                            myRSConn = New RS232Connection(strPort, BaudRateType.Baud9600)
                            myMeter = New Td4227(myRSConn, 7, 50, 500, iretry)
                        Else
                            myRSConn_BT = New RS232Connection_forBT(strPort, BaudRateType.Baud9600)
                            myMeter = New Td4227(myRSConn_BT, 7, 50, 500, iretry)
                        End If
                        b = myMeter.Connect
                    ' All three codes use Td4222 at 9600 on serial links and skip the
                    ' project-number check.
                    Case "4222", "4209", "4207"
                        'TD-4222
                        'TD-4209A
                        'TD-4207
                        If connectWay = Connectby.cable Then
                            myRSConn = New RS232Connection(strPort, BaudRateType.Baud9600)
                            myMeter = New Td4222(myRSConn, 1, 50, 1000, iretry)
                        Else
                            myRSConn_BT = New RS232Connection_forBT(strPort, BaudRateType.Baud9600)
                            myMeter = New Td4222(myRSConn_BT, 1, 50, 1000, iretry)
                        End If
                        b = myMeter.Connect
                    ' Generic meter class at 19200 with the retry count. The project-number check
                    ' confirms which of the three models answered.
                    Case "4238", "4253", "4255"
                        'TD-4238,TD-4253,TD-4255
                        If connectWay = Connectby.cable Then
                            myRSConn = New RS232Connection(strPort, BaudRateType.Baud19200)
                            myMeter = New GenBgmMeter(myRSConn, 1, 50, 500, iretry)
                        Else
                            myRSConn_BT = New RS232Connection_forBT(strPort, BaudRateType.Baud19200)
                            myMeter = New GenBgmMeter(myRSConn_BT, 1, 50, 500, iretry)
                        End If
                        b = myMeter.Connect
                    ' Uses the rate confirmed by connectRS232, not a fixed one.
                    Case "4261"
                        'TD-4261
                        If connectWay = Connectby.cable Then
                            myRSConn = New RS232Connection(strPort, connectBaudRateType)
                            myMeter = New GenBgmMeter(myRSConn, 1, 50, 500, iretry)
                        Else
                            myRSConn_BT = New RS232Connection_forBT(strPort, connectBaudRateType)
                            myMeter = New GenBgmMeter(myRSConn_BT, 1, 50, 500, iretry)
                        End If
                        b = myMeter.Connect


                    ' 19200 first, then 9600 after a failure or an exception.
                    Case "3213", "3215"
                        'TD-3213
                        'TD-3215

                        Try
                            If connectWay = Connectby.cable Then
                                myRSConn = New RS232Connection(strPort, BaudRateType.Baud19200)
                                myMeter = New Record.Td3213(myRSConn, 7, 50, 500, iretry)
                            Else
                                myRSConn_BT = New RS232Connection_forBT(strPort, BaudRateType.Baud19200)
                                myMeter = New Record.Td3213(myRSConn_BT, 7, 50, 500, iretry)
                            End If
                            b = myMeter.Connect
                        Catch
                            b = False
                            If connectWay = Connectby.cable Then
                                myRSConn.DisconnectMeter()
                            Else
                                myRSConn_BT.DisconnectMeter()
                            End If
                        End Try
                        If b = False Then
                            Try
                                If connectWay = Connectby.cable Then
                                    myRSConn = New RS232Connection(strPort, BaudRateType.Baud9600)
                                    myMeter = New Record.Td3213(myRSConn, 7, 50, 500, iretry)
                                Else
                                    myRSConn_BT = New RS232Connection_forBT(strPort, BaudRateType.Baud9600)
                                    myMeter = New Record.Td3213(myRSConn_BT, 7, 50, 500, iretry)
                                End If
                                b = myMeter.Connect
                            Catch
                                b = False
                                If connectWay = Connectby.cable Then
                                    myRSConn.DisconnectMeter()
                                Else
                                    myRSConn_BT.DisconnectMeter()
                                End If
                            End Try
                        End If

                    Case "3128"
                        'old TD-3128
                        If connectWay = Connectby.cable Then
                            myRSConn = New RS232Connection(strPort, BaudRateType.Baud19200)
                            myMeter = New GenBpmMeter(myRSConn)
                        Else
                            myRSConn_BT = New RS232Connection_forBT(strPort, BaudRateType.Baud19200)
                            myMeter = New GenBpmMeter(myRSConn_BT)
                        End If
                        b = myMeter.Connect
                    ' GenBpmMeter at 19200 first. The Td3018_527 fallback at 9600 also needs
                    ' GetMemoryData to complete, or its Catch disconnects and reports False.
                    Case "3022", "3018", "3026"
                        'TD-3022
                        'TD-3018
                        'TD-3026
                        Try
                            If connectWay = Connectby.cable Then
                                myRSConn = ConnectionManager.CreateRS232Connection(strPort, BaudRateType.Baud19200)
                                myMeter = New GenBpmMeter(myRSConn)
                            Else
                                myRSConn_BT = ConnectionManager.CreateBTRS232Connection(strPort, BaudRateType.Baud19200)
                                myMeter = New GenBpmMeter(myRSConn_BT)
                            End If
                            b = myMeter.Connect
                        Catch
                            myMeter.Disconnect()
                            b = False
                        End Try
                        If b = False Then
                            If connectWay = Connectby.cable Then
                                myRSConn = New RS232Connection(strPort, BaudRateType.Baud9600)
                                myMeter = New Td3018_527(myRSConn, 10, 50, 500, iretry)
                            Else
                                myRSConn_BT = New RS232Connection_forBT(strPort, BaudRateType.Baud9600)
                                myMeter = New Td3018_527(myRSConn_BT, 10, 50, 500, iretry)
                            End If
                            Try
                                b = myMeter.Connect
                                myMeter.GetMemoryData(CByte(0), CByte(0))
                            Catch
                                b = False
                                If connectWay = Connectby.cable Then
                                    myRSConn.DisconnectMeter()
                                Else
                                    myRSConn_BT.DisconnectMeter()
                                End If
                            End Try
                        End If
                    ' Unknown model: library auto-detection at the confirmed rate. It counts as
                    ' connected once the connection object exists and detection returns.
                    Case Else
                        If connectWay = Connectby.cable Then
                            myRSConn = ConnectionManager.CreateRS232Connection(strPort, connectBaudRateType)
                            If myRSConn IsNot Nothing Then
                                myMeter = MeterManager.GetConnectedMeter(myRSConn)
                                b = True
                            End If
                        Else
                            If connectWay = Connectby.V2_3 Then
                                System.Threading.Thread.Sleep(iV2_V3_delay)
                            End If

                            myRSConn_BT = ConnectionManager.CreateBTRS232Connection(strPort, connectBaudRateType)
                            If connectWay = Connectby.V2_3 Then
                                System.Threading.Thread.Sleep(iV2_V3_delay)
                            End If
                            If myRSConn_BT IsNot Nothing Then
                                myMeter = MeterManager.GetConnectedMeter(myRSConn_BT)
                                b = True
                            End If
                        End If
                End Select

                ' Same project-number check as in ConnectByHID, so a reported "AB4238" must match
                ' MeterID "4238".
                If Not TypeOf myMeter Is Td3018_527 AndAlso Not TypeOf myMeter Is Td4222 AndAlso Not TypeOf myMeter Is Td4243 Then
                    If b Then
                        Dim mf As MeterInfo = myMeter.GetMeterInfo()
                        Dim sProjectNo As String = If(mf.ProjectNo.Length >= 6, mf.ProjectNo.Substring(2, 4), mf.ProjectNo.Substring(0, 4))
                        If sProjectNo.ToLower = MeterID.ToLower Then
                            b = True
                        Else
                            b = False
                            disConnect()
                        End If
                    End If
                End If
            Catch
                b = False
            End Try
        End If

        Return b
    End Function

#Region "RS232"

    ''' <summary>
    ''' Tests whether a meter answers on portName and remembers the working rate in the shared
    ''' connectBaudRateType. With no remembered rate it probes rates in turn. With a remembered rate
    ''' it tries only that rate and forgets it on failure.
    ''' </summary>
    Private Function connectRS232(ByVal portName As String, ByVal sMeterID As String, connectWay As Connectby) As Boolean
        Dim bSuccessful As Boolean = False
        Try
            If connectBaudRateType = CType(0, BaudRateType) Then
                Dim triedBaudRateType As BaudRateType = CType(0, BaudRateType)
                Dim iStartLoop As Integer = 0
                Dim iEndLoop As Integer = 0

                iStartLoop = 0
                iEndLoop = 1
                Try
                    ' With bounds 0 to 1 the loop tries 19200 and then 9600, stopping at the first
                    ' rate whose ConnectMeter returns True.
                    For index As Integer = iStartLoop To iEndLoop
                        If index = 0 Then
                            triedBaudRateType = BaudRateType.Baud19200
                        ElseIf index = 1 Then
                            triedBaudRateType = BaudRateType.Baud9600
                        ElseIf index = 2 Then
                            triedBaudRateType = BaudRateType.Baud115200
                        ElseIf index = 3 Then
                            triedBaudRateType = BaudRateType.Baud38400
                        ElseIf index = 4 Then
                            triedBaudRateType = BaudRateType.Baud57600
                        ElseIf index = 5 Then
                            triedBaudRateType = CType(0, BaudRateType)
                        End If
                        ' A missing connection or a False from ConnectMeter moves on to the next
                        ' rate. A success stores the rate, so later calls skip the probing.
                        If connectWay = Connectby.cable Then
                            myRSConn = ConnectionManager.CreateRS232Connection(portName, triedBaudRateType)
                            If myRSConn Is Nothing Then
                                bSuccessful = False
                                Continue For
                            End If
                            bSuccessful = myRSConn.ConnectMeter
                            If bSuccessful = False Then Continue For
                            'save baud rate
                            connectBaudRateType = triedBaudRateType
                            Exit For
                        Else
                            ' The Bluetooth attempt waits iV2_V3_delay after creating the
                            ' connection and before ConnectMeter.
                            If connectWay = Connectby.V2_3 Then
                                myRSConn_BT = ConnectionManager.CreateBTRS232Connection(portName, triedBaudRateType)
                                System.Threading.Thread.Sleep(iV2_V3_delay)

                                If myRSConn_BT Is Nothing Then
                                    bSuccessful = False
                                Else
                                    bSuccessful = myRSConn_BT.ConnectMeter
                                    If bSuccessful Then
                                        'save baud rate
                                        connectBaudRateType = triedBaudRateType
                                        Exit For
                                    End If
                                End If
                            Else
                                Exit For
                            End If

                        End If

                    Next
                Catch
                    ' An exception stops the remaining rates from being tried and closes and
                    ' clears the connection for this link type.
                    If connectWay = Connectby.cable Then
                        If myRSConn IsNot Nothing Then
                            myRSConn.DisconnectMeter()
                        End If
                        myRSConn = Nothing
                    Else
                        If myRSConn_BT IsNot Nothing Then
                            myRSConn_BT.DisconnectMeter()
                        End If
                        myRSConn_BT = Nothing
                    End If
                End Try
            Else
                'save baud rate

                If connectWay = Connectby.cable Then

                    ' Remembered rate: one attempt only. A failure resets connectBaudRateType to
                    ' zero, so the next call probes both rates again.
                    myRSConn = ConnectionManager.CreateRS232Connection(portName, connectBaudRateType)
                    If myRSConn Is Nothing Then
                        bSuccessful = False
                    Else
                        bSuccessful = myRSConn.ConnectMeter
                        If bSuccessful = False Then
                            connectBaudRateType = CType(0, BaudRateType)
                        End If
                    End If
                Else
                    ' Bluetooth counterpart of the single attempt above, with the same pause
                    ' before ConnectMeter.
                    myRSConn_BT = ConnectionManager.CreateBTRS232Connection(portName, connectBaudRateType)
                    If connectWay = Connectby.V2_3 Then
                        System.Threading.Thread.Sleep(iV2_V3_delay)
                    End If

                    If myRSConn_BT Is Nothing Then
                        bSuccessful = False
                    Else
                        bSuccessful = myRSConn_BT.ConnectMeter
                        If bSuccessful = False Then
                            connectBaudRateType = CType(0, BaudRateType)
                        End If
                    End If
                End If
            End If
        Catch
            ' Any other exception also closes and clears the connection for this link type and
            ' reports failure.
            bSuccessful = False
            If connectWay = Connectby.cable Then
                If myRSConn IsNot Nothing Then
                    myRSConn.DisconnectMeter()
                End If
                myRSConn = Nothing
            Else
                If myRSConn_BT IsNot Nothing Then
                    myRSConn_BT.DisconnectMeter()
                End If
                myRSConn_BT = Nothing
            End If
        End Try
        ' Closes the probe connection whatever the outcome, so only the result and the remembered
        ' rate outlive this call. ConnectByRS232 opens the port again for the meter.
        If connectWay = Connectby.cable Then
            If myRSConn IsNot Nothing Then
                myRSConn.DisconnectMeter()
            End If
            myRSConn = Nothing
        Else
            If myRSConn_BT IsNot Nothing Then
                myRSConn_BT.DisconnectMeter()
            End If
            myRSConn_BT = Nothing
        End If

        Return bSuccessful
    End Function


#End Region

    ''' <summary>
    ''' Public way to close whatever connection the last connect left open.
    ''' </summary>
    Public Sub DisConnect2Meter()
        disConnect()
    End Sub

    ''' <summary>
    ''' Closes the meter and every connection field. Exceptions are swallowed, so cleanup never
    ''' throws to the caller. The serial fields are set to Nothing; myMeter and myConn keep their
    ''' references after being disconnected.
    ''' </summary>
    Private Sub disConnect()
        Try

            If myMeter IsNot Nothing Then
                myMeter.Disconnect()
            End If

            If myConn IsNot Nothing Then
                myConn.DisconnectMeter()
            End If

            If myRSConn IsNot Nothing Then
                myRSConn.DisconnectMeter()
                myRSConn = Nothing
            End If
            If myRSConn_BT IsNot Nothing Then
                myRSConn_BT.DisconnectMeter()
                myRSConn_BT = Nothing
            End If
        Catch

        End Try


    End Sub
    ''' <summary>
    ''' Clears the meter's stored records, then disconnects. In multi-user mode the saved user
    ''' number is forced to 1 and saved first, so user 1 is cleared; otherwise user 0 is passed. The
    ''' project 3261 sub-model E case in clearMemory overrides the user number either way.
    ''' </summary>
    Friend Function ClearRecord(bMultiUser As Boolean) As Boolean
        Dim b As Boolean = True

        If bMultiUser Then
            My.Settings.SUserNo = 1
            My.Settings.Save()
            ' The value just saved is read back, so this always passes 1.
            b = clearMemory(Convert.ToByte(My.Settings.SUserNo))
            disConnect()
        Else
            b = clearMemory(0)
            disConnect()
        End If

        Return b
    End Function
    ''' <summary>
    ''' Reconnects with the stored port and model code, then clears records through myMeter. A
    ''' connected clear returns True. A failed connect or any exception calls disConnect and returns
    ''' False.
    ''' </summary>
    Private Function clearMemory(UserNo As Byte) As Boolean
        Try
            Dim bSuccessful As Boolean = False
            Dim temp As String = ""
            bSuccessful = ConnectMeter(sMeterMAC_ComPort, MeterID, temp)

            If bSuccessful Then
                If connectWay = Connectby.cable OrElse connectWay = Connectby.V2_3 Then
                    ' The byte is cast straight to the library's user enum. ClearRecord passes 0
                    ' for single-user mode or 1 for multi-user mode.
                    Dim _userNo As MeterUserNo = CType(UserNo, MeterUserNo)
                    Dim mf As MeterInfo = myMeter.GetMeterInfo()
                    ' Project 3261 with sub-model E holds two users, so both are cleared whatever
                    ' UserNo says.
                    If (mf.ProjectNo = "3261") AndAlso (mf.SubModel.ToUpper = "E") Then
                        myMeter.ClearAllRecords(CType(1, MeterUserNo))
                        myMeter.ClearAllRecords(CType(2, MeterUserNo))
                    Else
                        myMeter.ClearAllRecords(_userNo)
                    End If
                End If
                Return True
            End If
            disConnect()
            Return bSuccessful
        Catch
            disConnect()
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Reconnects using the stored MeterID and port from the last Connect2Meter, writes dateTime to
    ''' the meter clock, and disconnects whether or not that worked.
    ''' </summary>
    Friend Function setTime(dateTime As Date, sMeterID As String) As Boolean

        Dim bSuccessful As Boolean = False
        Dim temp As String = ""
        bSuccessful = ConnectMeter(sMeterMAC_ComPort, MeterID, temp)


        If bSuccessful Then
            Try
                If connectWay = Connectby.cable OrElse connectWay = Connectby.V2_3 Then
                    myMeter.SetDateTime(dateTime)
                End If
                bSuccessful = True
            Catch
                bSuccessful = False
            End Try
        End If
        disConnect()
        Return bSuccessful
    End Function

    ''' <summary>
    ''' Reconnects and reads up to DataNum recent records for UserNo into DT through getLastNRecord.
    ''' A failed connect shows the communication error message. A Nothing table makes the result
    ''' False; getLastNRecord has already shown its own message in that case. The connection is
    ''' closed either way.
    ''' </summary>
    Friend Function DownLoad(UserNo As Byte, DataNum As Integer, ByRef DT As DataTable) As Boolean
        Dim bSuccessful As Boolean = True

        Dim temp As String = ""
        bSuccessful = ConnectMeter(sMeterMAC_ComPort, MeterID, temp)

        If bSuccessful Then

            DT = getLastNRecord(CShort(DataNum), UserNo)
            If DT Is Nothing Then bSuccessful = False
        Else
            MessageBox.Show(MainForm.Default.rm.GetString("Msg_ComError"), MainForm.APP_Title)
        End If

        disConnect()

        Return bSuccessful
    End Function

#Region "GetAllData"

    ''' <summary>
    ''' Reads up to N records from the connected meter into a new table, showing a progress form
    ''' while it runs. Project 3261 sub-model E is read for users 1 and 2. Every other meter is read
    ''' for userNo, and a pair of rows taken at the same minute may merge. An error before reading
    ''' starts returns Nothing; an error on a record stops reading but keeps the rows gathered so
    ''' far.
    ''' </summary>
    Public Function getLastNRecord(ByVal N As Short, ByVal userNo As Short) As DataTable
        Dim bSuccessful As Boolean = True
        Dim frmDownloadState As New DownLoadState
        Dim IsMultiDevice As Boolean = False

        Dim dt_Data As New DataTable
        ' Columns added by name alone hold strings, so the numbers assigned below are stored as
        ' text.
        dt_Data.Columns.Add("UserNo")
        dt_Data.Columns.Add("MDate")
        dt_Data.Columns.Add("MTime")
        dt_Data.Columns.Add("PParasType")
        dt_Data.Columns.Add("PParasSubType")
        dt_Data.Columns.Add("PValue1")
        dt_Data.Columns.Add("PValue2")
        dt_Data.Columns.Add("PValue3")
        dt_Data.Columns.Add("PMeterSlotType")
        dt_Data.Columns.Add("PAPSlot")
        dt_Data.Columns.Add("SMPType")
        dt_Data.Columns.Add("SValue1")
        dt_Data.Columns.Add("Note")
        dt_Data.Columns.Add("MeterNo")
        dt_Data.Columns.Add("SaveDTime")
        dt_Data.Columns.Add("PMeasuredStatus")
        dt_Data.Columns.Add("SMeasuredStatus")

        Dim i As Integer
        Dim dr As System.Data.DataRow
        Dim mInfo As MeterInfo
        Try
            mInfo = myMeter.GetMeterInfo()

            ' Only GenBgmMeter receives spec limits, taken from the meter row whose MeterID digits
            ' equal the reported project number.
            If TypeOf myMeter Is GenBgmMeter Then
                For Each dr_meter As DataRow In PublicFunction.dt_AllMeter.Rows
                    ' Non-digits are stripped before comparing, so "XY-4238" matches a project
                    ' number of exactly "4238".
                    If System.Text.RegularExpressions.Regex.Replace(dr_meter("MeterID").ToString(), "[^0-9]", "") = mInfo.ProjectNo Then
                        ' MPShow is written in binary, padded to eight digits and reversed, so
                        ' c(0) is the lowest bit. MPShow 5 gives "00000101", reversed "10100000",
                        ' which turns on the glucose limits (bit 0) and the CHOL limits (bit 2).
                        Dim t As String = Convert.ToString(Convert.ToInt32(PublicFunction.dt_SoftSetting.Rows(0)("MPShow").ToString()), 2)
                        t = t.PadLeft(8, "0"c)
                        Dim c As Char() = t.ToCharArray()
                        Array.Reverse(c)
                        If c(0) = "1"c Then
                            ' An empty cell leaves the meter's current limit. Non-numeric text
                            ' makes Integer.Parse throw into the outer Catch.
                            If dr_meter("SpecGlucoseLow").ToString() <> String.Empty Then
                                CType(myMeter, GenBgmMeter).SpecGlucoseLow = Integer.Parse(dr_meter("SpecGlucoseLow").ToString())
                            End If
                            If dr_meter("SpecGlucoseHigh").ToString() <> String.Empty Then
                                CType(myMeter, GenBgmMeter).SpecGlucoseHigh = Integer.Parse(dr_meter("SpecGlucoseHigh").ToString())
                            End If
                        End If
                        If c(1) = "1"c Then
                            If dr_meter("SpecKetoneLow").ToString() <> String.Empty Then
                                CType(myMeter, GenBgmMeter).SpecKetoneLow = Integer.Parse(dr_meter("SpecKetoneLow").ToString())
                            End If
                            If dr_meter("SpecKetoneHigh").ToString() <> String.Empty Then
                                CType(myMeter, GenBgmMeter).SpecKetoneHigh = Integer.Parse(dr_meter("SpecKetoneHigh").ToString())
                            End If
                        End If
                        If c(2) = "1"c Then
                            If dr_meter("SpecCHOLLow").ToString() <> String.Empty Then
                                CType(myMeter, GenBgmMeter).SpecCHOLLow = Integer.Parse(dr_meter("SpecCHOLLow").ToString())
                            End If
                            If dr_meter("SpecCHOLHigh").ToString() <> String.Empty Then
                                CType(myMeter, GenBgmMeter).SpecCHOLHigh = Integer.Parse(dr_meter("SpecCHOLHigh").ToString())
                            End If
                        End If
                        If c(3) = "1"c Then
                            If dr_meter("SpecUALow").ToString() <> String.Empty Then
                                CType(myMeter, GenBgmMeter).SpecUALow = Integer.Parse(dr_meter("SpecUALow").ToString())
                            End If
                            If dr_meter("SpecUAHigh").ToString() <> String.Empty Then
                                CType(myMeter, GenBgmMeter).SpecUAHigh = Integer.Parse(dr_meter("SpecUAHigh").ToString())
                            End If
                        End If
                        If c(4) = "1"c Then
                            If dr_meter("SpecLACLow").ToString() <> String.Empty Then
                                CType(myMeter, GenBgmMeter).SpecLACLow = Integer.Parse(dr_meter("SpecLACLow").ToString())
                            End If
                            If dr_meter("SpecLACHigh").ToString() <> String.Empty Then
                                CType(myMeter, GenBgmMeter).SpecLACHigh = Integer.Parse(dr_meter("SpecLACHigh").ToString())
                            End If
                        End If
                        If c(5) = "1"c Then
                            If dr_meter("SpecHbLow").ToString() <> String.Empty Then
                                CType(myMeter, GenBgmMeter).SpecHbLow = Integer.Parse(dr_meter("SpecHbLow").ToString())
                            End If
                            If dr_meter("SpecHbHigh").ToString() <> String.Empty Then
                                CType(myMeter, GenBgmMeter).SpecHbHigh = Integer.Parse(dr_meter("SpecHbHigh").ToString())
                            End If
                        End If
                        ' Either bit 6 or bit 7 turns on the HCT limits.
                        If c(6) = "1"c OrElse c(7) = "1"c Then
                            If dr_meter("SpecHCTLow").ToString() <> String.Empty Then
                                CType(myMeter, GenBgmMeter).SpecHCTLow = Integer.Parse(dr_meter("SpecHCTLow").ToString())
                            End If
                            If dr_meter("SpecHCTHigh").ToString() <> String.Empty Then
                                CType(myMeter, GenBgmMeter).SpecHCTHigh = Integer.Parse(dr_meter("SpecHCTHigh").ToString())
                            End If
                        End If
                    End If
                Next
            End If

            Dim readAmount_1 As Integer = 0
            Dim readAmount_2 As Integer = 0

            Dim iTotalRecord As Integer = 0


            ' Project 3261 with sub-model E is read as two users.
            If mInfo.ProjectNo = "3261" AndAlso mInfo.SubModel.ToUpper = "E" Then
                IsMultiDevice = True
            End If

            If IsMultiDevice Then
                readAmount_1 = myMeter.GetRecordAmount(CType(1, MeterUserNo))
                readAmount_2 = myMeter.GetRecordAmount(CType(2, MeterUserNo))
                ' A user whose memory is empty reports 65535, which counts as no records.
                If readAmount_1 = &HFFFF Then readAmount_1 = 0
                If readAmount_2 = &HFFFF Then readAmount_2 = 0
                iTotalRecord = readAmount_1 + readAmount_2

                ' A total of 0 or 65535 counts as an empty meter, and a negative total as a
                ' library error.
                If iTotalRecord = 0 OrElse iTotalRecord = &HFFFF Then
                    MessageBox.Show(MainForm.Default.rm.GetString("Msg_NoDataInMeter"), MainForm.APP_Title)
                    Return Nothing
                ElseIf iTotalRecord < 0 Then
                    MessageBox.Show(MainForm.Default.rm.GetString("Msg_DllError"), MainForm.APP_Title)
                    Return Nothing
                End If

                ' Each user is capped at N separately, so up to twice N rows can come back. With N
                ' 10 and counts of 30 and 4, reads are 10 and 4, while the progress bar maximum
                ' stays at the uncapped 34.
                readAmount_1 = Math.Min(readAmount_1, N)
                readAmount_2 = Math.Min(readAmount_2, N)
                With frmDownloadState
                    .Owner = Form.ActiveForm
                    .Label1.Text = "abc"
                    .ProgressBar1.Maximum = iTotalRecord
                    .Show()
                End With
                Dim iprogress As Integer = 0
                ' readAmount_1 is the loop limit for the current user. For user 2 it takes user
                ' 2's capped count.
                For userNoNum As Integer = 1 To 2
                    If userNoNum = 2 Then
                        readAmount_1 = readAmount_2
                    End If
                    ' Record indexes start at 0 again for each user.
                    i = 0
                    While i < readAmount_1
                        iprogress += 1
                        frmDownloadState.setContent(MainForm.Default.rm.GetString("Download") + "...")

                        ' Defaults for the columns that the record branches may not fill. Rows
                        ' whose branch sets no status, such as blood pressure, keep 3 for
                        ' PMeasuredStatus.
                        dr = dt_Data.NewRow
                        dr("UserNo") = 0
                        dr("SMPType") = 0
                        dr("SValue1") = 0
                        dr("PAPSlot") = 0
                        dr("Note") = String.Empty
                        dr("MeterNo") = 0
                        dr("SaveDTime") = " "
                        dr("PMeasuredStatus") = 3
                        dr("SMeasuredStatus") = 3

                        Dim record As Object = myMeter.GetRecord(i, CType(userNoNum, MeterUserNo))

                        If record IsNot Nothing Then
                            ' The 2in1 test must come before the plain BloodGlucose test, because
                            ' a type name containing "BloodGlucose2in1" also contains
                            ' "BloodGlucose".
                            If record.GetType().ToString().Contains("BloodGlucose2in1") Then
                                Dim rd = CType(record, BloodGlucose2in1)
                                Dim mt As DateTime = rd.MeasureDateTime

                                ' Dates are stored as year/MM/dd and times as HH:mm. Seconds are
                                ' dropped, so readings in the same minute look identical.
                                dr("MDate") = mt.Year & "/" & mt.Month.ToString("00") & "/" & mt.Day.ToString("00")
                                dr("MTime") = mt.Hour.ToString("00") & ":" & mt.Minute.ToString("00")
                                dr("PParasType") = 3
                                dr("PParasSubType") = CType(rd.BloodPara2, Int32).ToString
                                dr("PMeasuredStatus") = CInt(rd.MeasuredStatus)
                                dr("PValue1") = rd.Glucose.ToString()
                                dr("PValue2") = "0"
                                dr("PValue3") = "0"
                                dr("PMeterSlotType") = CType(rd.BloodPara1, Int32).ToString
                            ElseIf record.GetType().ToString().Contains("BloodGlucose") Then
                                Dim rd = CType(record, BloodGlucose)
                                Dim mt As DateTime = rd.MeasureDateTime

                                dr("MDate") = mt.Year & "/" & mt.Month.ToString("00") & "/" & mt.Day.ToString("00")
                                dr("MTime") = mt.Hour.ToString("00") & ":" & mt.Minute.ToString("00")
                                dr("PParasType") = CInt(DB_PParas_Type_Enum.BG)
                                dr("PParasSubType") = CType(rd.BloodPara2, Int32).ToString
                                dr("PMeasuredStatus") = CInt(rd.MeasuredStatus)
                                dr("PValue1") = rd.Value.ToString()
                                dr("PValue2") = "0"
                                dr("PValue3") = "0"
                                dr("PMeterSlotType") = CType(rd.BloodPara1, Int32).ToString
                            ElseIf record.GetType().ToString().Contains("BloodPressure") Then
                                Dim rd = CType(record, BloodPressure)
                                Dim mt As DateTime = rd.MeasureDateTime

                                dr("MDate") = mt.Year & "/" & mt.Month.ToString("00") & "/" & mt.Day.ToString("00")
                                dr("MTime") = mt.Hour.ToString("00") & ":" & mt.Minute.ToString("00")
                                dr("PParasType") = CInt(DB_PParas_Type_Enum.BP)
                                dr("PParasSubType") = "0"
                                dr("PValue1") = rd.Systolic.ToString()
                                dr("PValue2") = rd.Diastolic.ToString()
                                dr("PValue3") = rd.Pulse.ToString()
                                dr("PMeterSlotType") = "0"
                            ElseIf record.GetType().ToString().Contains("Temperature") Then
                                Dim rd = CType(record, Temperature)
                                Dim mt As DateTime = rd.MeasureDateTime

                                dr("MDate") = mt.Year & "/" & mt.Month.ToString("00") & "/" & mt.Day.ToString("00")
                                dr("MTime") = mt.Hour.ToString("00") & ":" & mt.Minute.ToString("00")
                                dr("PParasType") = CInt(DB_PParas_Type_Enum.TEMP)
                                dr("PParasSubType") = CType(rd.ObjectType, Int32).ToString
                                ' Temperatures are stored as tenths rounded to an integer, so
                                ' 36.57 becomes 366.
                                dr("PValue1") = Convert.ToInt32(rd.ObjectTemperature * 10).ToString
                                dr("PValue2") = Convert.ToInt32(rd.AmbientTemperature * 10).ToString
                                dr("PValue3") = "0"
                                dr("PMeterSlotType") = "0"
                            Else
                                bSuccessful = False
                            End If
                            If bSuccessful Then
                                dt_Data.Rows.Add(dr)
                            Else
                                MessageBox.Show(MainForm.Default.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title)
                                Exit While
                            End If
                        Else
                            MessageBox.Show(MainForm.Default.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title)
                            Exit While
                        End If
                        i += 1
                    End While
                Next

            Else

                If connectWay = Connectby.cable OrElse connectWay = Connectby.V2_3 Then
                    ' Count for the requested user only.
                    readAmount_1 = myMeter.GetRecordAmount(CType(userNo, MeterUserNo))
                End If

                ' The uncapped count is kept to detect that N truncated the read and to recompute
                ' the limit after a merge.
                Dim readAmount_1_backup As Integer = readAmount_1
                ' 0 or 65535 counts as an empty meter, and a negative count as a library error.
                If readAmount_1 = 0 OrElse readAmount_1 = &HFFFF Then
                    MessageBox.Show(MainForm.Default.rm.GetString("Msg_NoDataInMeter"), MainForm.APP_Title)
                    Return Nothing
                ElseIf readAmount_1 < 0 Then
                    MessageBox.Show(MainForm.Default.rm.GetString("Msg_DllError"), MainForm.APP_Title)
                    Return Nothing
                End If

                ' N caps the read, so with 50 records and N 10 only indexes 0 to 9 are read unless
                ' a merge widens the limit.
                readAmount_1 = Math.Min(readAmount_1, N)

                Dim bHasTempData As Boolean = False
                Dim bFoundRelatedBPG As Boolean = False
                With frmDownloadState
                    .Owner = Form.ActiveForm
                    .Label1.Text = "abc"

                    ' When N cuts the count down to exactly 1, one extra record is read (limit 2),
                    ' so a partner taken at the same minute can merge into the first. bHasTempData
                    ' marks that this extra row is dropped if no merge happens.
                    If readAmount_1_backup <> readAmount_1 AndAlso readAmount_1 = 1 Then
                        bHasTempData = True
                        readAmount_1 += 1
                    End If
                    .ProgressBar1.Maximum = readAmount_1

                    .Show()

                End With
                i = 0
                While i < readAmount_1
                    ' Set again on every pass because a merge below can change readAmount_1.
                    frmDownloadState.ProgressBar1.Maximum = readAmount_1
                    frmDownloadState.setContent(MainForm.Default.rm.GetString("Download") + "...")
                    dr = dt_Data.NewRow
                    dr("UserNo") = 0
                    dr("SMPType") = 0
                    dr("SValue1") = 0
                    dr("PAPSlot") = 0
                    dr("Note") = String.Empty
                    dr("MeterNo") = 0
                    dr("SaveDTime") = " "
                    dr("PMeasuredStatus") = 3
                    dr("SMeasuredStatus") = 3
                    ' Records are read from index 0 upward.
                    Dim record As AbstractRecord = myMeter.GetRecord(i, CType(userNo, MeterUserNo))


                    If record IsNot Nothing Then
                        If record.GetType().ToString().Contains("BloodGlucose2in1") Then
                            Dim rd = CType(record, BloodGlucose2in1)
                            Dim mt As DateTime = rd.MeasureDateTime

                            dr("MDate") = mt.Year & "/" & mt.Month.ToString("00") & "/" & mt.Day.ToString("00")
                            dr("MTime") = mt.Hour.ToString("00") & ":" & mt.Minute.ToString("00")
                            dr("PParasType") = 3
                            dr("PParasSubType") = CType(rd.BloodPara2, Int32).ToString
                            dr("PMeasuredStatus") = CInt(rd.MeasuredStatus)
                            dr("PValue1") = rd.Glucose.ToString()
                            dr("PValue2") = "0"
                            dr("PValue3") = "0"
                            dr("PMeterSlotType") = CType(rd.BloodPara1, Int32).ToString
                        ElseIf record.GetType().ToString().Contains("BloodGlucose") Then
                            Dim rd = CType(record, BloodGlucose)
                            Dim mt As DateTime = rd.MeasureDateTime

                            dr("MDate") = mt.Year & "/" & mt.Month.ToString("00") & "/" & mt.Day.ToString("00")
                            dr("MTime") = mt.Hour.ToString("00") & ":" & mt.Minute.ToString("00")
                            dr("PParasType") = CInt(DB_PParas_Type_Enum.BG)
                            dr("PParasSubType") = CType(rd.BloodPara2, Int32).ToString
                            dr("PMeasuredStatus") = CInt(rd.MeasuredStatus)
                            dr("PValue1") = rd.Value.ToString()
                            dr("PValue2") = "0"
                            dr("PValue3") = "0"
                            dr("PMeterSlotType") = CType(rd.BloodPara1, Int32).ToString
                        ElseIf record.GetType().ToString().Contains("BloodPressure") Then
                            Dim rd = CType(record, BloodPressure)
                            Dim mt As DateTime = rd.MeasureDateTime

                            dr("MDate") = mt.Year & "/" & mt.Month.ToString("00") & "/" & mt.Day.ToString("00")
                            dr("MTime") = mt.Hour.ToString("00") & ":" & mt.Minute.ToString("00")
                            dr("PParasType") = CInt(DB_PParas_Type_Enum.BP)
                            dr("PParasSubType") = "0"
                            dr("PValue1") = rd.Systolic.ToString()
                            dr("PValue2") = rd.Diastolic.ToString()
                            dr("PValue3") = rd.Pulse.ToString()
                            dr("PMeterSlotType") = "0"
                        ElseIf record.GetType().ToString().Contains("Temperature") Then
                            Dim rd = CType(record, Temperature)
                            Dim mt As DateTime = rd.MeasureDateTime

                            dr("MDate") = mt.Year & "/" & mt.Month.ToString("00") & "/" & mt.Day.ToString("00")
                            dr("MTime") = mt.Hour.ToString("00") & ":" & mt.Minute.ToString("00")
                            dr("PParasType") = CInt(DB_PParas_Type_Enum.TEMP)
                            dr("PParasSubType") = CType(rd.ObjectType, Int32).ToString
                            ' Single-user temperature rows take status 0, not the default 3.
                            dr("PMeasuredStatus") = 0
                            dr("PValue1") = Convert.ToInt32(rd.ObjectTemperature * 10).ToString
                            dr("PValue2") = Convert.ToInt32(rd.AmbientTemperature * 10).ToString
                            dr("PValue3") = "0"
                            dr("PMeterSlotType") = "0"
                        Else
                            bSuccessful = False
                        End If
                        If bSuccessful Then
                            dt_Data.Rows.Add(dr)
                        Else
                            MessageBox.Show(MainForm.Default.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title)
                            Exit While
                        End If
                        ' When the newest row shares date and minute with the previous one and its
                        ' slot type is Highs_and_Lows, its sub type, value and status move into
                        ' the earlier row's SMPType, SValue1 and SMeasuredStatus. The newest row
                        ' is then removed, so two records become one table row.
                        If dt_Data.Rows.Count >= 2 AndAlso
                            dt_Data.Rows(dt_Data.Rows.Count - 2)("MDate").ToString = dt_Data.Rows(dt_Data.Rows.Count - 1)("MDate").ToString AndAlso
                            dt_Data.Rows(dt_Data.Rows.Count - 2)("MTime").ToString = dt_Data.Rows(dt_Data.Rows.Count - 1)("MTime").ToString Then
                            If dt_Data.Rows(dt_Data.Rows.Count - 1)("PMeterSlotType").ToString = CInt(DB_MPMeterSlotType_Enum.Highs_and_Lows).ToString() Then
                                bFoundRelatedBPG = True
                                dt_Data.Rows(dt_Data.Rows.Count - 2)("SMPType") = dt_Data.Rows(dt_Data.Rows.Count - 1)("PParasSubType").ToString
                                dt_Data.Rows(dt_Data.Rows.Count - 2)("SValue1") = dt_Data.Rows(dt_Data.Rows.Count - 1)("PValue1").ToString
                                dt_Data.Rows(dt_Data.Rows.Count - 2)("SMeasuredStatus") = dt_Data.Rows(dt_Data.Rows.Count - 1)("PMeasuredStatus").ToString
                                dt_Data.Rows.RemoveAt(dt_Data.Rows.Count - 1)
                                ' After a merge, if N capped the count, the limit widens to cover
                                ' N pairs: twice min(total, N), or the total when that is smaller.
                                ' Total 50 with N 10 gives 20; total 15 with N 10 gives 20, which
                                ' exceeds 15, so the limit is 15.
                                If readAmount_1_backup <> readAmount_1 Then
                                    If Math.Min(readAmount_1_backup, N) * 2 > readAmount_1_backup Then
                                        readAmount_1 = readAmount_1_backup
                                    Else
                                        readAmount_1 = Math.Min(readAmount_1_backup, N) * 2
                                    End If


                                End If
                            End If
                        End If
                    Else
                        MessageBox.Show(MainForm.Default.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title)
                        Exit While
                    End If
                    i += 1
                End While
                ' The extra record read for N = 1 is dropped when no merge used it.
                If bHasTempData AndAlso bFoundRelatedBPG = False Then
                    dt_Data.Rows.RemoveAt(dt_Data.Rows.Count - 1)
                End If
            End If
            ' The progress form is closed on the normal path here and in the Catch on failure.
            frmDownloadState.Close()
            Return dt_Data
        Catch
            MessageBox.Show(MainForm.Default.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title)
            disConnect()
            frmDownloadState.Close()
            Return Nothing
        End Try

    End Function

#End Region

End Class
