' Stand-in for the chart library PCLinkMSChart (namespace PCLinkMSChart): turns MResult rows into
' points and draws line charts of them (over dates, over the hours of a day, over the weekdays)
' with System.Drawing. Only the members the program calls are here.

Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO

Namespace PCLinkMSChart

    Public Enum LTParaEnum
        Glucose = 0
        GLU = 0
        KET
        CHOL
        UA
        TG
        SpO2
        WT
        BP
        BT
        PO
    End Enum

    Public Enum MPUnitEnum
        mg_dL
        mmol_L
        umol_L
        Percent
        kg
        Temp
        SpO2
    End Enum

    Public Enum MPTimeTrendEnum
        SingleDay
        Full_Day
    End Enum

    ''' <summary>One reading: when it was taken, the value as stored, its slot and its Lo/Hi status.</summary>
    Public Class MPPoint
        Public Property MeasureTime As DateTime
        Public Property Value As Double
        Public Property Slot As Integer
        Public Property Status As Integer

        Public Sub New()
        End Sub

        Public Sub New(measureTime As DateTime, value As Double, slot As Integer, status As Integer)
            Me.MeasureTime = measureTime
            Me.Value = value
            Me.Slot = slot
            Me.Status = status
        End Sub
    End Class

    Public Structure stTOchart
        Public retList As List(Of MPPoint)
        Public i1DayMaxCount As Integer
    End Structure

    ''' <summary>Turns MResult rows into chart points.</summary>
    Public Class Record2CarolChart
        Public Sub New()
        End Sub

        ''' <summary>
        ''' One point per row, in row order, and the largest number of readings on one date.
        ''' Rows whose MDate/MTime or PValue1 cannot be read are left out.
        ''' </summary>
        Public Function setSource2MP(dt As DataTable) As stTOchart
            Dim result As New stTOchart
            result.retList = New List(Of MPPoint)
            result.i1DayMaxCount = 0
            If dt Is Nothing Then Return result

            Dim perDay As New Dictionary(Of DateTime, Integer)
            For Each row As DataRow In dt.Rows
                Dim stamp As DateTime
                Dim text As String = row("MDate").ToString().Trim() & " " & row("MTime").ToString().Trim()
                If Not DateTime.TryParseExact(text, "yyyy/MM/dd HH:mm", CultureInfo.InvariantCulture, DateTimeStyles.None, stamp) Then Continue For
                Dim value As Double
                If Not Double.TryParse(row("PValue1").ToString().Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, value) Then Continue For

                result.retList.Add(New MPPoint(stamp, value, ToInt(row("PMeterSlotType"), 0), ToInt(row("PMeasuredStatus"), 3)))
                Dim count As Integer = 0
                perDay.TryGetValue(stamp.Date, count)
                perDay(stamp.Date) = count + 1
                If count + 1 > result.i1DayMaxCount Then result.i1DayMaxCount = count + 1
            Next
            Return result
        End Function

        Private Shared Function ToInt(value As Object, fallback As Integer) As Integer
            Dim n As Integer
            If value Is Nothing OrElse IsDBNull(value) Then Return fallback
            If Integer.TryParse(value.ToString().Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, n) Then Return n
            Return fallback
        End Function
    End Class

    ''' <summary>One series of a chart: the readings of one slot, under a name.</summary>
    Public Class Series_infomation
        Private ReadOnly _slot As Integer
        Private ReadOnly _name As String

        Public Sub New(slot As Integer, name As String)
            _slot = slot
            _name = name
        End Sub

        Public ReadOnly Property Slot As Integer
            Get
                Return _slot
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property
    End Class

    Public Class Series_infomation_Linear
        Inherits Series_infomation
        Public Sub New(slot As Integer, name As String)
            MyBase.New(slot, name)
        End Sub
    End Class

    Public Class Series_infomation_Time
        Inherits Series_infomation
        Public Sub New(slot As Integer, name As String)
            MyBase.New(slot, name)
        End Sub
    End Class

    Public Class Series_infomation_Week
        Inherits Series_infomation
        Public Sub New(slot As Integer, name As String)
            MyBase.New(slot, name)
        End Sub
    End Class

    ''' <summary>
    ''' What the three charts share: settings, unit conversion and the drawing. A subclass's ExeQuery
    ''' fills the plotted points (x in its own axis units) and BuildXAxis gives the x range and labels.
    ''' </summary>
    Public MustInherit Class TrendChartBase
        Inherits UserControl

        Protected Structure PlotPoint
            Public X As Double
            Public Y As Double
            Public Status As Integer
        End Structure

        Private Shared ReadOnly DefaultColors As Color() = {Color.RoyalBlue, Color.OrangeRed, Color.ForestGreen, Color.DarkOrchid, Color.DarkGoldenrod, Color.Teal}

        Protected ReadOnly DateFormat As String
        Protected ReadOnly TimeFormat As String
        Private ReadOnly _colors As Color()
        Private _series As New List(Of Series_infomation)
        Private _hiLoNames As String() = {"Lo", "Hi"}
        Private _title As String = ""
        Private _titleOffsetX As Integer
        Private _titleOffsetY As Integer
        Private _yTitle As String = ""
        Private _paraName As String = ""
        Private _unitName As String = ""
        Private _targetLow As Single
        Private _targetHigh As Single
        Private _targetName As String = ""
        Private _showHiLo As Boolean
        Protected AverageName As String = ""
        Protected LegendFirst As Integer
        Protected LegendLast As Integer

        ''' <summary>Plotted points, one list per series (same order as the series list).</summary>
        Protected SeriesPoints As New List(Of List(Of PlotPoint))
        ''' <summary>Average line, or Nothing when none is shown.</summary>
        Protected AveragePoints As List(Of PlotPoint)
        Protected XMin As Double = 0
        Protected XMax As Double = 1
        Protected XTicks As New List(Of KeyValuePair(Of Double, String))

        Protected Sub New(dateFormat As String, timeFormat As String, colors As Color())
            Me.DateFormat = If(String.IsNullOrEmpty(dateFormat), "yyyy/MM/dd", dateFormat)
            Me.TimeFormat = If(String.IsNullOrEmpty(timeFormat), "HH:mm", timeFormat)
            _colors = If(colors Is Nothing OrElse colors.Length = 0, DefaultColors, colors)
            Me.Size = New Size(684, 395)
            Me.BackColor = Color.White
            Me.BackgroundImageLayout = ImageLayout.None
            Para1DataList = New List(Of MPPoint)
        End Sub

        Public Property Para1DataList As List(Of MPPoint)

        Protected Sub SetSeriesList(list As IEnumerable(Of Series_infomation))
            _series = If(list Is Nothing, New List(Of Series_infomation), list.ToList())
        End Sub

        ''' <summary>Labels for Lo and Hi readings: names(0) for Lo, names(1) for Hi.</summary>
        Public Sub setHiLoName(names As String())
            If names IsNot Nothing AndAlso names.Length >= 2 Then _hiLoNames = names
        End Sub

        ''' <summary>Chart title and y-axis title. titleOffsetX/Y move the title by that many pixels; the rest are ignored.</summary>
        Public Sub setAxisTitle(title As String, Optional titleOffsetX As Integer = 0, Optional titleOffsetY As Integer = 0,
                                Optional a As Integer = 0, Optional b As Integer = 0, Optional yTitle As String = "",
                                Optional c As Integer = 0, Optional d As Integer = 0, Optional e As Integer = 0, Optional f As Integer = 0)
            _title = If(title, "")
            _titleOffsetX = titleOffsetX
            _titleOffsetY = titleOffsetY
            _yTitle = If(yTitle, "")
        End Sub

        Public WriteOnly Property setShowP1Para As String
            Set(value As String)
                _paraName = If(value, "")
            End Set
        End Property

        ''' <summary>A band from low to high, named in the legend. Not drawn when high is not above low.</summary>
        Public Sub setPara1TargetRange(low As Single, high As Single, name As String)
            _targetLow = low
            _targetHigh = high
            _targetName = If(name, "")
        End Sub

        ''' <summary>Draws the chart as the control's background image.</summary>
        Public Sub showChart()
            Dim old As Image = Me.BackgroundImage
            Me.BackgroundImage = RenderBitmap()
            If old IsNot Nothing Then old.Dispose()
        End Sub

        ''' <summary>The chart as PNG bytes, the size of the control.</summary>
        Public Function getImage() As Byte()
            Using bmp As Bitmap = RenderBitmap(), ms As New MemoryStream()
                bmp.Save(ms, ImageFormat.Png)
                Return ms.ToArray()
            End Using
        End Function

        ''' <summary>Sets XMin, XMax and XTicks.</summary>
        Protected MustOverride Sub BuildXAxis()

        ''' <summary>The stored value in the unit asked for.</summary>
        Protected Shared Function ConvertValue(para As LTParaEnum, unit As MPUnitEnum, value As Double) As Double
            If para = LTParaEnum.Glucose AndAlso unit = MPUnitEnum.mmol_L Then Return value / 18.0
            If para = LTParaEnum.CHOL AndAlso unit = MPUnitEnum.mmol_L Then Return value / 38.67
            If para = LTParaEnum.UA AndAlso unit = MPUnitEnum.umol_L Then Return value * 59.48
            Return value
        End Function

        Private Function IsHiLo(status As Integer) As Boolean
            Return _showHiLo AndAlso (status = 1 OrElse status = 2)
        End Function

        ''' <summary>
        ''' Fills SeriesPoints from the points (matched to series by Slot, sorted by x) and, when
        ''' bucketOf is given, AveragePoints: the mean per bucket of all series' readings except
        ''' Lo/Hi ones, drawn at bucketX(bucket).
        ''' </summary>
        Protected Sub Prepare(points As IEnumerable(Of MPPoint), para As LTParaEnum, unit As MPUnitEnum, unitName As String,
                              showHiLo As Boolean, xOf As Func(Of MPPoint, Double),
                              bucketOf As Func(Of MPPoint, Integer), bucketX As Func(Of Integer, Double))
            _unitName = If(unitName, "")
            _showHiLo = showHiLo
            SeriesPoints = New List(Of List(Of PlotPoint))
            AveragePoints = Nothing
            Dim sums As New SortedDictionary(Of Integer, Double())
            For Each s As Series_infomation In _series
                Dim list As New List(Of PlotPoint)
                For Each p As MPPoint In points
                    If p Is Nothing OrElse p.Slot <> s.Slot Then Continue For
                    Dim pp As New PlotPoint With {.X = xOf(p), .Y = ConvertValue(para, unit, p.Value), .Status = p.Status}
                    list.Add(pp)
                    If bucketOf IsNot Nothing AndAlso Not IsHiLo(pp.Status) Then
                        Dim key As Integer = bucketOf(p)
                        If Not sums.ContainsKey(key) Then sums(key) = New Double() {0, 0}
                        sums(key)(0) += pp.Y
                        sums(key)(1) += 1
                    End If
                Next
                SeriesPoints.Add(list.OrderBy(Function(q) q.X).ToList())
            Next
            If bucketOf IsNot Nothing Then
                AveragePoints = New List(Of PlotPoint)
                For Each kv In sums
                    AveragePoints.Add(New PlotPoint With {.X = bucketX(kv.Key), .Y = kv.Value(0) / kv.Value(1), .Status = 0})
                Next
            End If
        End Sub

        Private Function RenderBitmap() As Bitmap
            Dim w As Integer = Math.Max(Me.Width, 200)
            Dim h As Integer = Math.Max(Me.Height, 150)
            Dim bmp As New Bitmap(w, h)
            Using g As Graphics = Graphics.FromImage(bmp)
                Render(g, w, h)
            End Using
            Return bmp
        End Function

        Private Sub Render(g As Graphics, w As Integer, h As Integer)
            BuildXAxis()
            g.Clear(Color.White)
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

            Using font As New Font(FontFamily.GenericSansSerif, 8.0F), titleFont As New Font(FontFamily.GenericSansSerif, 11.0F, FontStyle.Bold),
                  axisPen As New Pen(Color.Black), gridPen As New Pen(Color.Gainsboro)

                ' Title
                Dim titleSize As SizeF = g.MeasureString(_title, titleFont)
                g.DrawString(_title, titleFont, Brushes.Black, (w - titleSize.Width) / 2 + _titleOffsetX, 6 + _titleOffsetY)

                Dim plot As New Rectangle(62, 34, w - 62 - 150, h - 34 - 40)

                ' Y range from the values and the target band
                Dim ys As New List(Of Double)
                For Each list In SeriesPoints
                    ys.AddRange(list.Where(Function(p) Not IsHiLo(p.Status)).Select(Function(p) p.Y))
                Next
                If AveragePoints IsNot Nothing Then ys.AddRange(AveragePoints.Select(Function(p) p.Y))
                Dim hasBand As Boolean = _targetHigh > _targetLow
                If hasBand Then
                    ys.Add(_targetLow)
                    ys.Add(_targetHigh)
                End If
                Dim yMin As Double = If(ys.Count > 0, ys.Min(), 0)
                Dim yMax As Double = If(ys.Count > 0, ys.Max(), 100)
                If yMax - yMin < 0.000001 Then
                    yMin -= Math.Max(1, Math.Abs(yMin) * 0.1)
                    yMax += Math.Max(1, Math.Abs(yMax) * 0.1)
                End If
                Dim margin As Double = (yMax - yMin) * 0.1
                If yMin >= 0 Then yMin = Math.Max(0, yMin - margin) Else yMin -= margin
                yMax += margin
                Dim yStep As Double = NiceStep((yMax - yMin) / 6)
                yMin = Math.Floor(yMin / yStep) * yStep
                yMax = Math.Ceiling(yMax / yStep) * yStep

                Dim xSpan As Double = If(XMax > XMin, XMax - XMin, 1)
                Dim toX As Func(Of Double, Single) = Function(x) CSng(plot.Left + (x - XMin) / xSpan * plot.Width)
                Dim toY As Func(Of Double, Single) = Function(y) CSng(plot.Bottom - (y - yMin) / (yMax - yMin) * plot.Height)
                Dim pointY As Func(Of PlotPoint, Single) =
                    Function(p)
                        If IsHiLo(p.Status) Then Return If(p.Status = 1, CSng(plot.Bottom), CSng(plot.Top))
                        Return toY(p.Y)
                    End Function

                ' Grid and y labels
                Dim yDecimals As Integer = Math.Max(0, CInt(Math.Ceiling(-Math.Log10(yStep))))
                Dim yv As Double = yMin
                While yv <= yMax + yStep / 2
                    Dim py As Single = toY(yv)
                    g.DrawLine(gridPen, plot.Left, py, plot.Right, py)
                    Dim label As String = yv.ToString("F" & yDecimals, CultureInfo.InvariantCulture)
                    Dim sz As SizeF = g.MeasureString(label, font)
                    g.DrawString(label, font, Brushes.Black, plot.Left - sz.Width - 3, py - sz.Height / 2)
                    yv += yStep
                End While

                ' Target band
                If hasBand Then
                    Dim top As Single = Math.Max(plot.Top, toY(_targetHigh))
                    Dim bottom As Single = Math.Min(plot.Bottom, toY(_targetLow))
                    Using bandBrush As New SolidBrush(Color.FromArgb(70, 60, 179, 113))
                        g.FillRectangle(bandBrush, plot.Left, top, plot.Width, bottom - top)
                    End Using
                End If

                ' X ticks and labels
                For Each t In XTicks
                    Dim px As Single = toX(t.Key)
                    g.DrawLine(axisPen, px, plot.Bottom, px, plot.Bottom + 4)
                    Dim sz As SizeF = g.MeasureString(t.Value, font)
                    g.DrawString(t.Value, font, Brushes.Black, px - sz.Width / 2, plot.Bottom + 5)
                Next

                ' Axes and y title
                g.DrawRectangle(axisPen, plot)
                Dim yTitle As String = _yTitle
                If yTitle = "" Then yTitle = If(_unitName = "" OrElse _paraName = "", _paraName & _unitName, _paraName & " (" & _unitName & ")")
                If yTitle <> "" Then
                    Dim sz As SizeF = g.MeasureString(yTitle, font)
                    Dim state As GraphicsState = g.Save()
                    g.TranslateTransform(4, plot.Top + plot.Height / 2.0F + sz.Width / 2)
                    g.RotateTransform(-90)
                    g.DrawString(yTitle, font, Brushes.Black, 0, 0)
                    g.Restore(state)
                End If

                ' Series, then the average line
                g.SetClip(New Rectangle(plot.Left - 5, plot.Top - 5, plot.Width + 10, plot.Height + 10))
                For i As Integer = 0 To SeriesPoints.Count - 1
                    DrawLine(g, SeriesPoints(i), _colors(i Mod _colors.Length), False, toX, pointY, font)
                Next
                If AveragePoints IsNot Nothing Then DrawLine(g, AveragePoints, Color.Black, True, toX, pointY, font)
                g.ResetClip()

                ' Legend
                Dim lx As Single = plot.Right + 12
                Dim ly As Single = plot.Top
                If hasBand Then
                    Using bandBrush As New SolidBrush(Color.FromArgb(70, 60, 179, 113))
                        g.FillRectangle(bandBrush, lx, ly + 2, 20, 10)
                    End Using
                    ly = LegendText(g, _targetName, font, lx, ly)
                End If
                For i As Integer = 0 To _series.Count - 1
                    If LegendLast >= 1 AndAlso (i + 1 < LegendFirst OrElse i + 1 > LegendLast) Then Continue For
                    Using pen As New Pen(_colors(i Mod _colors.Length), 2)
                        g.DrawLine(pen, lx, ly + 7, lx + 20, ly + 7)
                    End Using
                    ly = LegendText(g, _series(i).Name, font, lx, ly)
                Next
                If AveragePoints IsNot Nothing Then
                    Using pen As New Pen(Color.Black, 2) With {.DashStyle = DashStyle.Dash}
                        g.DrawLine(pen, lx, ly + 7, lx + 20, ly + 7)
                    End Using
                    ly = LegendText(g, AverageName, font, lx, ly)
                End If
            End Using
        End Sub

        Private Shared Function LegendText(g As Graphics, text As String, font As Font, x As Single, y As Single) As Single
            Dim box As New RectangleF(x + 24, y, 112, 40)
            Dim sz As SizeF = g.MeasureString(If(text, ""), font, CInt(box.Width))
            g.DrawString(If(text, ""), font, Brushes.Black, box)
            Return y + Math.Max(16, sz.Height + 4)
        End Function

        Private Sub DrawLine(g As Graphics, points As List(Of PlotPoint), lineColor As Color, dashed As Boolean,
                             toX As Func(Of Double, Single), pointY As Func(Of PlotPoint, Single), font As Font)
            If points.Count = 0 Then Return
            Dim pts As PointF() = points.Select(Function(p) New PointF(toX(p.X), pointY(p))).ToArray()
            Using pen As New Pen(lineColor, 2), brush As New SolidBrush(lineColor)
                If dashed Then pen.DashStyle = DashStyle.Dash
                If pts.Length > 1 Then g.DrawLines(pen, pts)
                For i As Integer = 0 To pts.Length - 1
                    g.FillEllipse(brush, pts(i).X - 3, pts(i).Y - 3, 6, 6)
                    If IsHiLo(points(i).Status) Then
                        Dim label As String = _hiLoNames(If(points(i).Status = 1, 0, 1))
                        Dim ty As Single = If(points(i).Status = 1, pts(i).Y - 16, pts(i).Y + 3)
                        g.DrawString(label, font, brush, pts(i).X + 3, ty)
                    End If
                Next
            End Using
        End Sub

        ''' <summary>1, 2, 2.5 or 5 times a power of ten, at least raw.</summary>
        Private Shared Function NiceStep(raw As Double) As Double
            If raw <= 0 Then Return 1
            Dim p As Double = Math.Pow(10, Math.Floor(Math.Log10(raw)))
            For Each m As Double In {1, 2, 2.5, 5, 10}
                If m * p >= raw Then Return m * p
            Next
            Return 10 * p
        End Function
    End Class

    ''' <summary>Readings over a range of dates, one line per series.</summary>
    Public Class LinearTrend
        Inherits TrendChartBase

        Private _from As Date = Date.Today.AddMonths(-1)
        Private _to As Date = Date.Today

        Public Sub New(dateFormat As String, timeFormat As String, colors As Color())
            MyBase.New(dateFormat, timeFormat, colors)
        End Sub

        ''' <summary>The most readings on one date; kept only (readings are already placed by their time of day).</summary>
        Public Property Para1MaxRecordCountByDate As Integer

        Public Sub setSeries(list As List(Of Series_infomation_Linear))
            SetSeriesList(list)
        End Sub

        ''' <summary>Plots the readings dated dateFrom to dateTo (whole days), in the unit asked for.</summary>
        Public Sub ExeQuery(para As LTParaEnum, dateFrom As Date, dateTo As Date, unit As MPUnitEnum, unitName As String, showHiLo As Boolean)
            _from = dateFrom.Date
            _to = dateTo.Date
            If _to < _from Then _to = _from
            Dim points = If(Para1DataList, New List(Of MPPoint)).Where(Function(p) p IsNot Nothing AndAlso p.MeasureTime.Date >= _from AndAlso p.MeasureTime.Date <= _to)
            Prepare(points, para, unit, unitName, showHiLo, Function(p) (p.MeasureTime - _from).TotalDays, Nothing, Nothing)
        End Sub

        Protected Overrides Sub BuildXAxis()
            Dim days As Integer = (_to - _from).Days + 1
            XMin = 0
            XMax = days
            XTicks = New List(Of KeyValuePair(Of Double, String))
            Dim stepDays As Integer = Math.Max(1, CInt(Math.Ceiling(days / 6.0)))
            For d As Integer = 0 To days - 1 Step stepDays
                XTicks.Add(New KeyValuePair(Of Double, String)(d + 0.5, _from.AddDays(d).ToString(DateFormat)))
            Next
        End Sub
    End Class

    ''' <summary>Readings by time of day (0 to 24 h), one line per series, and an hourly average.</summary>
    Public Class LinearTrendByTime
        Inherits TrendChartBase

        Public Sub New(dateFormat As String, timeFormat As String, colors As Color())
            MyBase.New(dateFormat, timeFormat, colors)
        End Sub

        ''' <summary>Kept only; both styles draw the hours 0 to 24.</summary>
        Public Property TimeStyle As MPTimeTrendEnum

        Public WriteOnly Property setShowAverage As String
            Set(value As String)
                AverageName = If(value, "")
            End Set
        End Property

        ''' <summary>First and last series legend row to show (1-based); 0 shows all.</summary>
        Public Sub setLegend(low As Single, high As Single)
            LegendFirst = CInt(low)
            LegendLast = CInt(high)
        End Sub

        Public Sub setSeries(list As List(Of Series_infomation_Time))
            SetSeriesList(list)
        End Sub

        Public Sub ExeQuery(para As LTParaEnum, unit As MPUnitEnum, unitName As String, showHiLo As Boolean, showAverage As Boolean)
            Dim points = If(Para1DataList, New List(Of MPPoint))
            If showAverage Then
                Prepare(points, para, unit, unitName, showHiLo, Function(p) p.MeasureTime.TimeOfDay.TotalHours,
                        Function(p) p.MeasureTime.Hour, Function(hour) hour + 0.5)
            Else
                Prepare(points, para, unit, unitName, showHiLo, Function(p) p.MeasureTime.TimeOfDay.TotalHours, Nothing, Nothing)
            End If
        End Sub

        Protected Overrides Sub BuildXAxis()
            XMin = 0
            XMax = 24
            XTicks = New List(Of KeyValuePair(Of Double, String))
            For hour As Integer = 0 To 24 Step 3
                Dim label As String = If(hour = 24, "24", Date.Today.AddHours(hour).ToString(TimeFormat))
                XTicks.Add(New KeyValuePair(Of Double, String)(hour, label))
            Next
        End Sub
    End Class

    ''' <summary>Readings by weekday (Monday to Sunday), one line per series, and a per-weekday average.</summary>
    Public Class LinearTrendByWeek
        Inherits TrendChartBase

        Private _weekNames As New List(Of String) From {"Mon", "Tue", "Wed", "Thu", "Fri", "Sat", "Sun"}

        Public Sub New(dateFormat As String, timeFormat As String, colors As Color())
            MyBase.New(dateFormat, timeFormat, colors)
        End Sub

        ''' <summary>The seven weekday names, Monday first and Sunday last.</summary>
        Public WriteOnly Property setWeekList As List(Of String)
            Set(value As List(Of String))
                If value IsNot Nothing AndAlso value.Count >= 7 Then _weekNames = value
            End Set
        End Property

        Public WriteOnly Property setShowAverage As String
            Set(value As String)
                AverageName = If(value, "")
            End Set
        End Property

        ''' <summary>First and last series legend row to show (1-based); 0 shows all.</summary>
        Public Sub setLegend(low As Single, high As Single)
            LegendFirst = CInt(low)
            LegendLast = CInt(high)
        End Sub

        Public Sub setSeries(list As List(Of Series_infomation_Week))
            SetSeriesList(list)
        End Sub

        ''' <summary>Monday = 0 ... Sunday = 6.</summary>
        Private Shared Function DayIndex(p As MPPoint) As Integer
            Return (CInt(p.MeasureTime.DayOfWeek) + 6) Mod 7
        End Function

        ''' <summary>Each reading sits inside its weekday's column, placed by its time of day.</summary>
        Public Sub ExeQuery(para As LTParaEnum, unit As MPUnitEnum, unitName As String, showHiLo As Boolean, showAverage As Boolean)
            Dim points = If(Para1DataList, New List(Of MPPoint))
            Dim xOf As Func(Of MPPoint, Double) = Function(p) DayIndex(p) + 0.1 + 0.8 * p.MeasureTime.TimeOfDay.TotalDays
            If showAverage Then
                Prepare(points, para, unit, unitName, showHiLo, xOf, AddressOf DayIndex, Function(day) day + 0.5)
            Else
                Prepare(points, para, unit, unitName, showHiLo, xOf, Nothing, Nothing)
            End If
        End Sub

        Protected Overrides Sub BuildXAxis()
            XMin = 0
            XMax = 7
            XTicks = New List(Of KeyValuePair(Of Double, String))
            For day As Integer = 0 To 6
                XTicks.Add(New KeyValuePair(Of Double, String)(day + 0.5, _weekNames(day)))
            Next
        End Sub
    End Class

End Namespace
