' Stand-in for the meter communication library: connections (HID, RS-232, Bluetooth serial),
' meter drivers, the records they read and the record enums. It simulates ONE meter, described
' by a text file whose path is in the environment variable TELDALOR_METER_FILE. The variable is
' read each time a connection is opened. With it unset or the file missing no meter is attached,
' and every connect fails as with nothing plugged in.
'
' File format (UTF-8 text, one item per line; blank lines and lines starting with # ignored;
' keys case-insensitive; an unknown key or a line without '=' is a FormatException):
'   ProjectNo=4238      the model number MeterInfo.ProjectNo reports
'   SubModel=A          MeterInfo.SubModel
'   Link=HID            how it is attached: HID (any HID connection, SiliconLab or ST, reaches it)
'                       or COM<n>, e.g. COM3 (an RS232Connection or RS232Connection_forBT whose
'                       port name is that, case-insensitive, reaches it)
'   Baud=19200          optional: the rate the meter talks at; a connection opened with another
'                       BaudRateType (other than 0) fails to connect. Absent = any rate works.
'   Clock=2026/12/15 10:30:00
'                       optional; written by SetDateTime (the line is replaced, or appended when
'                       absent), format yyyy/MM/dd HH:mm:ss
'   R=<user>,<yyyy/MM/dd HH:mm>,<kind>,<v1>,<v2>,<v3>,<slot>,<testtype>,<status>
'                       one record per R= line, in memory order (index 0 = first R line of that
'                       user). user: meter user number (0 on a single-user meter, 1, 2 ... on
'                       multi-user ones). kind: BG (BloodGlucose: v1 value), BG2IN1
'                       (BloodGlucose2in1: v1 glucose), BP (BloodPressure: v1 systolic,
'                       v2 diastolic, v3 pulse), TEMP (Temperature: v1 object temperature,
'                       v2 ambient temperature, v3 TemperatureObject number). slot, testtype,
'                       status: the numbers of MeterSlot, BloodTestType and MeasuredStatus (0 where
'                       unused). Numbers use '.' as decimal point.
'
' Only the members the program calls are here.

Option Strict On

Imports System.Globalization
Imports System.IO
Imports System.Text
Imports TeldaLor.PcLink.Connection
Imports TeldaLor.PcLink.Helper
Imports TeldaLor.PcLink.Meter
Imports TeldaLor.PcLink.Meter.Record

Namespace TeldaLor.PcLink.Connection

    Public Enum BaudRateType
        Baud9600 = 9600
        Baud19200 = 19200
        Baud38400 = 38400
        Baud57600 = 57600
        Baud115200 = 115200
    End Enum

    ''' <summary>
    ''' A link to the meter. It reaches the simulated meter when the meter file's Link line names
    ''' this kind of link (HID, or this port name) and its Baud line, if any, matches the rate.
    ''' </summary>
    Public MustInherit Class MeterConnection

        Private ReadOnly m_IsHid As Boolean
        Private ReadOnly m_PortName As String
        Private ReadOnly m_Baud As BaudRateType
        Private m_MeterFilePath As String

        Protected Sub New(ByVal isHid As Boolean, ByVal portName As String, ByVal baud As BaudRateType)
            m_IsHid = isHid
            m_PortName = portName
            m_Baud = baud
        End Sub

        Friend ReadOnly Property IsConnected As Boolean
            Get
                Return m_MeterFilePath IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The meter file this link was opened on; throws when the link is not open.
        ''' </summary>
        Friend ReadOnly Property MeterFilePath As String
            Get
                If m_MeterFilePath Is Nothing Then
                    Throw New InvalidOperationException("The meter is not connected.")
                End If
                Return m_MeterFilePath
            End Get
        End Property

        ''' <summary>
        ''' Opens the link. True only when the simulated meter is attached on this link at a
        ''' matching rate.
        ''' </summary>
        Public Function ConnectMeter() As Boolean
            m_MeterFilePath = Nothing
            Dim path As String = Environment.GetEnvironmentVariable("TELDALOR_METER_FILE")
            If String.IsNullOrEmpty(path) OrElse Not File.Exists(path) Then Return False

            Dim lines As String() = MeterFile.ReadLines(path)
            Dim link As String = MeterFile.GetValue(lines, "LINK")
            If link Is Nothing Then Return False
            If m_IsHid Then
                If Not String.Equals(link, "HID", StringComparison.OrdinalIgnoreCase) Then Return False
            Else
                If Not String.Equals(link, m_PortName.Trim(), StringComparison.OrdinalIgnoreCase) Then Return False
            End If

            Dim baud As String = MeterFile.GetValue(lines, "BAUD")
            If baud IsNot Nothing AndAlso m_Baud <> CType(0, BaudRateType) Then
                If Integer.Parse(baud, CultureInfo.InvariantCulture) <> CInt(m_Baud) Then Return False
            End If

            m_MeterFilePath = path
            Return True
        End Function

        Public Sub DisconnectMeter()
            m_MeterFilePath = Nothing
        End Sub

        ''' <summary>
        ''' Sends a command and returns a reply of replyLength bytes: the command echoed, padded
        ''' with the low byte of the sum of the command bytes.
        ''' </summary>
        Public Function SendAndReceive(ByVal command As Byte(), ByVal replyLength As Integer) As Byte()
            If command Is Nothing Then Throw New ArgumentNullException(NameOf(command))
            If replyLength < 0 Then Throw New ArgumentOutOfRangeException(NameOf(replyLength))
            If Not IsConnected Then Throw New InvalidOperationException("The meter is not connected.")

            Dim sum As Integer = 0
            For Each b As Byte In command
                sum += b
            Next
            Dim reply(replyLength - 1) As Byte
            For i As Integer = 0 To replyLength - 1
                reply(i) = If(i < command.Length, command(i), CByte(sum And &HFF))
            Next
            Return reply
        End Function

    End Class

    Public Class SiliconLabHIDConnection
        Inherits MeterConnection

        Public Sub New(ByVal vid As UInt16, ByVal pid As UInt16, ByVal baud As BaudRateType)
            MyBase.New(True, Nothing, baud)
        End Sub
    End Class

    Public Class ST_HIDConnection
        Inherits MeterConnection

        Public Sub New(ByVal vid As UInt16, ByVal pid As UInt16)
            MyBase.New(True, Nothing, CType(0, BaudRateType))
        End Sub
    End Class

    Public Class RS232Connection
        Inherits MeterConnection

        Public Sub New(ByVal portName As String, ByVal baud As BaudRateType)
            MyBase.New(False, CheckPortName(portName), baud)
        End Sub

        Friend Shared Function CheckPortName(ByVal portName As String) As String
            If String.IsNullOrWhiteSpace(portName) Then
                Throw New ArgumentException("A port name is required.", NameOf(portName))
            End If
            Return portName
        End Function
    End Class

    Public Class RS232Connection_forBT
        Inherits MeterConnection

        Public Sub New(ByVal portName As String, ByVal baud As BaudRateType)
            MyBase.New(False, RS232Connection.CheckPortName(portName), baud)
        End Sub
    End Class

    ''' <summary>
    ''' Creates connections that are not yet open. A blank port name gives Nothing.
    ''' </summary>
    Public Class ConnectionManager

        Public Shared Function CreateSiliconLabHIDConnection(ByVal vid As UInt16, ByVal pid As UInt16, ByVal baud As BaudRateType) As SiliconLabHIDConnection
            Return New SiliconLabHIDConnection(vid, pid, baud)
        End Function

        Public Shared Function CreateRS232Connection(ByVal portName As String, ByVal baud As BaudRateType) As RS232Connection
            If String.IsNullOrWhiteSpace(portName) Then Return Nothing
            Return New RS232Connection(portName, baud)
        End Function

        Public Shared Function CreateBTRS232Connection(ByVal portName As String, ByVal baud As BaudRateType) As RS232Connection_forBT
            If String.IsNullOrWhiteSpace(portName) Then Return Nothing
            Return New RS232Connection_forBT(portName, baud)
        End Function

    End Class

End Namespace

Namespace TeldaLor.PcLink.Meter

    Public Class MeterInfo
        Public Property ProjectNo As String
        Public Property SubModel As String
    End Class

    ''' <summary>
    ''' The meter user number: 0 on a single-user meter, 1, 2 ... on multi-user ones. Other
    ''' numbers are given with CType.
    ''' </summary>
    Public Enum MeterUserNo
        DefaultUser = 0
        User1 = 1
        User2 = 2
    End Enum

    ''' <summary>
    ''' Reading and writing the simulated meter's file.
    ''' </summary>
    Friend NotInheritable Class MeterFile

        Private Shared ReadOnly Keys As String() = {"PROJECTNO", "SUBMODEL", "LINK", "BAUD", "CLOCK", "R"}

        Private Sub New()
        End Sub

        Public Shared Function ReadLines(ByVal path As String) As String()
            Return File.ReadAllLines(path, Encoding.UTF8)
        End Function

        Public Shared Sub WriteLines(ByVal path As String, ByVal lines As IEnumerable(Of String))
            File.WriteAllLines(path, lines, New UTF8Encoding(False))
        End Sub

        ''' <summary>
        ''' Splits an item line into its upper-case key and its value. False for a blank or
        ''' comment line.
        ''' </summary>
        Public Shared Function TrySplit(ByVal line As String, ByRef key As String, ByRef value As String) As Boolean
            Dim text As String = line.Trim()
            If text.Length = 0 OrElse text.StartsWith("#", StringComparison.Ordinal) Then Return False
            Dim eq As Integer = text.IndexOf("="c)
            If eq < 0 Then Throw New FormatException("Meter file line without '=': " & text)
            key = text.Substring(0, eq).Trim().ToUpperInvariant()
            value = text.Substring(eq + 1).Trim()
            If Array.IndexOf(Keys, key) < 0 Then Throw New FormatException("Unknown meter file key: " & text)
            Return True
        End Function

        ''' <summary>
        ''' The value of the last line with this key, or Nothing.
        ''' </summary>
        Public Shared Function GetValue(ByVal lines As String(), ByVal key As String) As String
            Dim result As String = Nothing
            Dim k As String = Nothing, v As String = Nothing
            For Each line As String In lines
                If TrySplit(line, k, v) AndAlso k = key Then result = v
            Next
            Return result
        End Function

        Public Shared Function IsRecordOf(ByVal line As String, ByVal user As Integer) As Boolean
            Dim k As String = Nothing, v As String = Nothing
            If Not TrySplit(line, k, v) OrElse k <> "R" Then Return False
            Dim comma As Integer = v.IndexOf(","c)
            Dim userText As String = If(comma < 0, v, v.Substring(0, comma))
            Return Integer.Parse(userText.Trim(), CultureInfo.InvariantCulture) = user
        End Function

        ''' <summary>
        ''' The R= lines of one user, in file order, trimmed.
        ''' </summary>
        Public Shared Function RecordLines(ByVal lines As String(), ByVal user As Integer) As List(Of String)
            Dim result As New List(Of String)
            For Each line As String In lines
                If IsRecordOf(line, user) Then result.Add(line.Trim())
            Next
            Return result
        End Function

        Public Shared Function ParseRecord(ByVal line As String) As AbstractRecord
            Dim k As String = Nothing, v As String = Nothing
            TrySplit(line, k, v)
            Dim f As String() = v.Split(","c)
            If f.Length <> 9 Then Throw New FormatException("A record needs 9 fields: " & line)
            For i As Integer = 0 To f.Length - 1
                f(i) = f(i).Trim()
            Next
            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            Dim time As DateTime = DateTime.ParseExact(f(1), "yyyy/MM/dd HH:mm", inv)
            Dim v1 As Double = Double.Parse(f(3), NumberStyles.Float, inv)
            Dim v2 As Double = Double.Parse(f(4), NumberStyles.Float, inv)
            Dim v3 As Double = Double.Parse(f(5), NumberStyles.Float, inv)
            Dim slot As MeterSlot = CType(Integer.Parse(f(6), inv), MeterSlot)
            Dim testType As BloodTestType = CType(Integer.Parse(f(7), inv), BloodTestType)
            Dim status As MeasuredStatus = CType(Integer.Parse(f(8), inv), MeasuredStatus)

            Select Case f(2).ToUpperInvariant()
                Case "BG"
                    Return New BloodGlucose With {.MeasureDateTime = time, .Value = v1,
                        .BloodPara1 = slot, .BloodPara2 = testType, .MeasuredStatus = status}
                Case "BG2IN1"
                    Return New BloodGlucose2in1 With {.MeasureDateTime = time, .Glucose = v1,
                        .BloodPara1 = slot, .BloodPara2 = testType, .MeasuredStatus = status}
                Case "BP"
                    Return New BloodPressure With {.MeasureDateTime = time,
                        .Systolic = CInt(v1), .Diastolic = CInt(v2), .Pulse = CInt(v3)}
                Case "TEMP"
                    Return New Temperature With {.MeasureDateTime = time, .ObjectTemperature = v1,
                        .AmbientTemperature = v2, .ObjectType = CType(CInt(v3), TemperatureObject)}
                Case Else
                    Throw New FormatException("Unknown record kind: " & line)
            End Select
        End Function

    End Class

    ''' <summary>
    ''' A meter driver on a connection. Every member but Connect and Disconnect needs the
    ''' connection open and throws InvalidOperationException otherwise.
    ''' </summary>
    Public MustInherit Class AbstractMeter

        Private ReadOnly m_Connection As MeterConnection

        Protected Sub New(ByVal connection As MeterConnection)
            If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
            m_Connection = connection
        End Sub

        ''' <summary>
        ''' The protocol timings are not needed by the simulated meter.
        ''' </summary>
        Protected Sub New(ByVal connection As MeterConnection, ByVal wakeUpCount As Integer, ByVal intervalMs As Integer, ByVal timeoutMs As Integer, ByVal retry As Integer)
            Me.New(connection)
        End Sub

        Public Function Connect() As Boolean
            Return m_Connection.ConnectMeter()
        End Function

        Public Sub Disconnect()
            m_Connection.DisconnectMeter()
        End Sub

        Private Function ReadMeter() As String()
            Return MeterFile.ReadLines(m_Connection.MeterFilePath)
        End Function

        Public Function GetMeterInfo() As MeterInfo
            Dim lines As String() = ReadMeter()
            Return New MeterInfo With {
                .ProjectNo = If(MeterFile.GetValue(lines, "PROJECTNO"), String.Empty),
                .SubModel = If(MeterFile.GetValue(lines, "SUBMODEL"), String.Empty)}
        End Function

        ''' <summary>
        ''' The number of the user's records; a user with none reports &HFFFF, the empty-memory
        ''' marker.
        ''' </summary>
        Public Function GetRecordAmount(ByVal user As MeterUserNo) As Integer
            Dim count As Integer = MeterFile.RecordLines(ReadMeter(), CInt(user)).Count
            Return If(count = 0, &HFFFF, count)
        End Function

        ''' <summary>
        ''' The record at index in the user's memory, or Nothing for an index out of range.
        ''' </summary>
        Public Overridable Function GetRecord(ByVal index As Integer, ByVal user As MeterUserNo) As AbstractRecord
            Dim records As List(Of String) = MeterFile.RecordLines(ReadMeter(), CInt(user))
            If index < 0 OrElse index >= records.Count Then Return Nothing
            Return MeterFile.ParseRecord(records(index))
        End Function

        Public Sub ClearAllRecords(ByVal user As MeterUserNo)
            Dim path As String = m_Connection.MeterFilePath
            Dim kept As New List(Of String)
            For Each line As String In MeterFile.ReadLines(path)
                If Not MeterFile.IsRecordOf(line, CInt(user)) Then kept.Add(line)
            Next
            MeterFile.WriteLines(path, kept)
        End Sub

        Public Sub SetDateTime(ByVal value As DateTime)
            Dim path As String = m_Connection.MeterFilePath
            Dim clock As String = "Clock=" & value.ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture)
            Dim lines As New List(Of String)(MeterFile.ReadLines(path))
            Dim replaced As Boolean = False
            Dim k As String = Nothing, v As String = Nothing
            For i As Integer = 0 To lines.Count - 1
                If MeterFile.TrySplit(lines(i), k, v) AndAlso k = "CLOCK" Then
                    lines(i) = clock
                    replaced = True
                End If
            Next
            If Not replaced Then lines.Add(clock)
            MeterFile.WriteLines(path, lines)
        End Sub

        ''' <summary>
        ''' The raw bytes (UTF-8) of the record line at index in the user's memory, or an empty
        ''' array when there is none.
        ''' </summary>
        Public Function GetMemoryData(ByVal user As Byte, ByVal index As Byte) As Byte()
            Dim records As List(Of String) = MeterFile.RecordLines(ReadMeter(), user)
            If index >= records.Count Then Return New Byte() {}
            Return Encoding.UTF8.GetBytes(records(index))
        End Function

    End Class

    ''' <summary>
    ''' Glucose-family meter. A range set (non-zero) for a test type makes GetRecord report a
    ''' reading of that type below Low as Lo and above High as Hi.
    ''' </summary>
    Public Class GenBgmMeter
        Inherits AbstractMeter

        Public Property SpecGlucoseLow As Integer
        Public Property SpecGlucoseHigh As Integer
        Public Property SpecKetoneLow As Integer
        Public Property SpecKetoneHigh As Integer
        Public Property SpecCHOLLow As Integer
        Public Property SpecCHOLHigh As Integer
        Public Property SpecUALow As Integer
        Public Property SpecUAHigh As Integer
        Public Property SpecLACLow As Integer
        Public Property SpecLACHigh As Integer
        Public Property SpecHbLow As Integer
        Public Property SpecHbHigh As Integer
        Public Property SpecHCTLow As Integer
        Public Property SpecHCTHigh As Integer

        Public Sub New(ByVal connection As MeterConnection)
            MyBase.New(connection)
        End Sub

        Public Sub New(ByVal connection As MeterConnection, ByVal wakeUpCount As Integer, ByVal intervalMs As Integer, ByVal timeoutMs As Integer, ByVal retry As Integer)
            MyBase.New(connection, wakeUpCount, intervalMs, timeoutMs, retry)
        End Sub

        Public Overrides Function GetRecord(ByVal index As Integer, ByVal user As MeterUserNo) As AbstractRecord
            Dim record As AbstractRecord = MyBase.GetRecord(index, user)
            If TypeOf record Is BloodGlucose2in1 Then
                Dim rd As BloodGlucose2in1 = CType(record, BloodGlucose2in1)
                rd.MeasuredStatus = RangeStatus(rd.BloodPara2, rd.Glucose, rd.MeasuredStatus)
            ElseIf TypeOf record Is BloodGlucose Then
                Dim rd As BloodGlucose = CType(record, BloodGlucose)
                rd.MeasuredStatus = RangeStatus(rd.BloodPara2, rd.Value, rd.MeasuredStatus)
            End If
            Return record
        End Function

        Private Function RangeStatus(ByVal testType As BloodTestType, ByVal value As Double, ByVal status As MeasuredStatus) As MeasuredStatus
            Dim low, high As Integer
            Select Case testType
                Case BloodTestType.Glucose : low = SpecGlucoseLow : high = SpecGlucoseHigh
                Case BloodTestType.Ketone : low = SpecKetoneLow : high = SpecKetoneHigh
                Case BloodTestType.Cholesterol : low = SpecCHOLLow : high = SpecCHOLHigh
                Case BloodTestType.UricAcid : low = SpecUALow : high = SpecUAHigh
                Case BloodTestType.Lactate : low = SpecLACLow : high = SpecLACHigh
                Case BloodTestType.Hemoglobin : low = SpecHbLow : high = SpecHbHigh
                Case BloodTestType.Hematocrit : low = SpecHCTLow : high = SpecHCTHigh
                Case Else : Return status
            End Select
            If low <> 0 AndAlso value < low Then Return MeasuredStatus.Lo
            If high <> 0 AndAlso value > high Then Return MeasuredStatus.Hi
            Return status
        End Function

    End Class

    Public Class GenBpmMeter
        Inherits AbstractMeter

        Public Sub New(ByVal connection As MeterConnection)
            MyBase.New(connection)
        End Sub
    End Class

    Public Class Td4243
        Inherits AbstractMeter

        Public Sub New(ByVal connection As MeterConnection, ByVal wakeUpCount As Integer, ByVal intervalMs As Integer, ByVal timeoutMs As Integer, ByVal retry As Integer)
            MyBase.New(connection, wakeUpCount, intervalMs, timeoutMs, retry)
        End Sub
    End Class

    Public Class Td4227
        Inherits AbstractMeter

        Public Sub New(ByVal connection As MeterConnection, ByVal wakeUpCount As Integer, ByVal intervalMs As Integer, ByVal timeoutMs As Integer, ByVal retry As Integer)
            MyBase.New(connection, wakeUpCount, intervalMs, timeoutMs, retry)
        End Sub
    End Class

    Public Class Td4222
        Inherits AbstractMeter

        Public Sub New(ByVal connection As MeterConnection, ByVal wakeUpCount As Integer, ByVal intervalMs As Integer, ByVal timeoutMs As Integer, ByVal retry As Integer)
            MyBase.New(connection, wakeUpCount, intervalMs, timeoutMs, retry)
        End Sub
    End Class

    Public Class Td3018_527
        Inherits AbstractMeter

        Public Sub New(ByVal connection As MeterConnection, ByVal wakeUpCount As Integer, ByVal intervalMs As Integer, ByVal timeoutMs As Integer, ByVal retry As Integer)
            MyBase.New(connection, wakeUpCount, intervalMs, timeoutMs, retry)
        End Sub
    End Class

    Public Class MeterManager

        ''' <summary>
        ''' Opens the connection and returns a driver for the attached model: GenBpmMeter when
        ''' ProjectNo starts with "3", else GenBgmMeter. Throws when no meter answers.
        ''' </summary>
        Public Shared Function GetConnectedMeter(ByVal connection As MeterConnection) As AbstractMeter
            If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
            If Not connection.ConnectMeter() Then
                Throw New InvalidOperationException("No meter answers on this connection.")
            End If
            Dim projectNo As String = MeterFile.GetValue(MeterFile.ReadLines(connection.MeterFilePath), "PROJECTNO")
            If projectNo IsNot Nothing AndAlso projectNo.StartsWith("3", StringComparison.Ordinal) Then
                Return New GenBpmMeter(connection)
            End If
            Return New GenBgmMeter(connection)
        End Function

    End Class

End Namespace

Namespace TeldaLor.PcLink.Meter.Record

    Public MustInherit Class AbstractRecord
        Public Property MeasureDateTime As DateTime
    End Class

    Public Class BloodGlucose
        Inherits AbstractRecord

        Public Property Value As Double
        ''' <summary>The meal slot.</summary>
        Public Property BloodPara1 As MeterSlot
        ''' <summary>The test type.</summary>
        Public Property BloodPara2 As BloodTestType
        Public Property MeasuredStatus As MeasuredStatus
    End Class

    Public Class BloodGlucose2in1
        Inherits AbstractRecord

        Public Property Glucose As Double
        ''' <summary>The meal slot.</summary>
        Public Property BloodPara1 As MeterSlot
        ''' <summary>The test type.</summary>
        Public Property BloodPara2 As BloodTestType
        Public Property MeasuredStatus As MeasuredStatus
    End Class

    Public Class BloodPressure
        Inherits AbstractRecord

        Public Property Systolic As Integer
        Public Property Diastolic As Integer
        Public Property Pulse As Integer
    End Class

    Public Class Temperature
        Inherits AbstractRecord

        Public Property ObjectType As TemperatureObject
        Public Property ObjectTemperature As Double
        Public Property AmbientTemperature As Double
    End Class

    Public Class Td3213
        Inherits AbstractMeter

        Public Sub New(ByVal connection As MeterConnection, ByVal wakeUpCount As Integer, ByVal intervalMs As Integer, ByVal timeoutMs As Integer, ByVal retry As Integer)
            MyBase.New(connection, wakeUpCount, intervalMs, timeoutMs, retry)
        End Sub
    End Class

End Namespace

Namespace TeldaLor.PcLink.Helper

    Public Enum MeterSlot
        General = 0
        AC = 1
        PC = 2
        HighsAndLows = 3
        Exercise = 4
        BedTime = 5
    End Enum

    Public Enum BloodTestType
        Glucose = 1
        Ketone = 2
        Cholesterol = 3
        UricAcid = 4
        Lactate = 5
        Hemoglobin = 6
        Hematocrit = 7
    End Enum

    Public Enum MeasuredStatus
        Normal = 0
        Lo = 1
        Hi = 2
    End Enum

    Public Enum TemperatureObject
        Body = 0
        Surface = 1
    End Enum

End Namespace
