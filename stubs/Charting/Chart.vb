' Stand-in for System.Windows.Forms.DataVisualization.Charting (Mono's throws NotImplementedException):
' keeps series and points and draws them plainly.
' This file: the Chart control and its painting (first chart area only).

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Class Chart
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Public ReadOnly Property ChartAreas As New ChartAreaCollection()
        Public ReadOnly Property Series As New SeriesCollection()
        Public ReadOnly Property Legends As New LegendCollection()
        Public Property Palette As ChartColorPalette ' kept, not used: one fixed palette

        ''' <summary>
        ''' Series colours come from this list by series index, cycling after seven, whatever
        ''' Palette holds; the library takes them from Palette or from the series' own colour.
        ''' </summary>
        Private Shared ReadOnly Colors As Color() = {Color.RoyalBlue, Color.DarkOrange,
            Color.ForestGreen, Color.Crimson, Color.MediumPurple, Color.Teal, Color.Sienna}

        Public Sub New()
            DoubleBuffered = True
            ResizeRedraw = True
            BackColor = Color.White
            ChartAreas.Owner = Me
            Series.Owner = Me
            Legends.Owner = Me
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Try
                Draw(e.Graphics)
            Catch
                ' A stand-in chart must never take the form down; it just draws less.
            End Try
        End Sub

        Private Shared Function FirstY(p As DataPoint) As Double
            Return If(p.YValues?.Length > 0, p.YValues(0), Double.NaN)
        End Function

        Private Shared Function Finite(v As Double) As Boolean
            Return Not Double.IsNaN(v) AndAlso Not Double.IsInfinity(v)
        End Function

        ' Turns the data range into the axis range; returns where the labels go.
        Private Shared Function FitRange(axis As Axis, ByRef lo As Double, ByRef hi As Double,
                                         fromZero As Boolean, isDate As Boolean) As List(Of Double)
            If Not Finite(lo) Then lo = 0 : hi = 1
            If fromZero Then lo = Math.Min(lo, 0) : hi = Math.Max(hi, 0)
            Dim pad = (hi - lo) * 0.05
            If pad <= 0 Then pad = If(isDate, 1 / 48.0, 0.5)
            If Not (fromZero AndAlso lo = 0) Then lo -= pad
            If Not (fromZero AndAlso hi = 0) Then hi += pad
            If Not (hi > lo) Then hi = lo + 1
            Dim stp = (hi - lo) / 5
            ' Date axes skip this step: their step is always a fifth of the range and
            ' Axis.Interval is ignored, where the library applies Interval together with
            ' IntervalType.
            If Not isDate Then ' the set interval, else 1, 2, 2.5 or 5 times a power of ten
                Dim m = Math.Pow(10, Math.Floor(Math.Log10(stp)))
                stp = If(axis.Interval > 0, axis.Interval, m * If(stp <= m, 1, If(stp <= 2 * m, 2, If(stp <= 2.5 * m, 2.5, If(stp <= 5 * m, 5, 10)))))
                If Double.IsNaN(axis.Minimum) Then lo = Math.Floor(lo / stp) * stp
                If Double.IsNaN(axis.Maximum) Then hi = Math.Ceiling(hi / stp) * stp
            End If
            If Finite(axis.Minimum) Then lo = axis.Minimum
            If Finite(axis.Maximum) Then hi = axis.Maximum
            If Not (hi > lo) Then hi = lo + 1
            If Not (stp > 0) OrElse (hi - lo) / stp > 50 Then stp = (hi - lo) / 5
            Dim ticks As New List(Of Double), first = Math.Ceiling(lo / stp - 0.000001)
            While (first + ticks.Count) * stp <= hi + stp * 0.000001 AndAlso ticks.Count < 60
                ticks.Add((first + ticks.Count) * stp)
            End While
            Return ticks
        End Function

        Private Shared Function Clamp(v As Double) As Single
            Return CSng(Math.Max(-100000.0, Math.Min(100000.0, v)))
        End Function

        Private Sub Draw(g As Graphics)
            If ChartAreas.Count = 0 Then Return
            Dim area = ChartAreas(0), ax = area.AxisX, ay = area.AxisY, fmt = ax.LabelStyle.Format
            ' Any non-empty X label format turns on date labels here, and HH:mm is used when only
            ' a DateTime series turns them on; the library applies the format to numeric values
            ' too.
            Dim isDate = Not String.IsNullOrEmpty(fmt)
            If Not isDate Then fmt = "HH:mm"

            ' Data range over every finite point of every series.
            Dim xLo = Double.NaN, xHi = xLo, yLo = xLo, yHi = xLo
            ' Every series is drawn in the first area whatever its ChartArea says, while the
            ' library places each series in the area it names.
            For Each s In Series
                If s.XValueType = ChartValueType.DateTime Then isDate = True
                For Each p In s.Points
                    Dim x = p.XValue, y = FirstY(p)
                    If Finite(x) AndAlso Finite(y) Then
                        If Not (x >= xLo) Then xLo = x
                        If Not (x <= xHi) Then xHi = x
                        If Not (y >= yLo) Then yLo = y
                        If Not (y <= yHi) Then yHi = y
                    End If
                Next
            Next
            Dim yTicks = FitRange(ay, yLo, yHi, ay.IsStartedFromZero, False)
            Dim xTicks = FitRange(ax, xLo, xHi, False, isDate)

            ' Layout: the area's box, the legend at the right, room for the labels.
            Dim fh = Font.GetHeight(g), ink As New SolidBrush(ForeColor)
            Dim legendW = 0.0F, labelW = 0.0F
            For Each s In Series
                If Legends.Count > 0 Then legendW = Math.Max(legendW, g.MeasureString(LegendName(s), Font).Width + 26)
            Next
            For Each v In yTicks
                labelW = Math.Max(labelW, g.MeasureString(v.ToString("0.###"), Font).Width)
            Next
            Dim ps = area.Position
            Dim box = If(ps.Auto, New RectangleF(0, 0, Width - legendW, Height),
                New RectangleF(Width * ps.X / 100, Height * ps.Y / 100, Width * ps.Width / 100, Height * ps.Height / 100))
            Dim plot As New RectangleF(box.X + labelW + 6, box.Y + fh / 2 + 4, box.Width - labelW - 18, box.Height - fh * 1.5F - 10)
            If plot.Width < 4 OrElse plot.Height < 4 Then Return
            Dim mapX = Function(v As Double) Clamp(plot.Left + (v - xLo) / (xHi - xLo) * plot.Width)
            Dim mapY = Function(v As Double) Clamp(plot.Top + If(ay.IsReversed, v - yLo, yHi - v) / (yHi - yLo) * plot.Height)

            ' Grid lines and labels.
            Using penY As New Pen(ay.MajorGrid.LineColor), penX As New Pen(ax.MajorGrid.LineColor)
                For Each v In yTicks
                    ' Y labels always use 0.###, so AxisY.LabelStyle.Format is ignored, unlike in
                    ' the library.
                    Dim y = mapY(v), t = v.ToString("0.###")
                    If ay.MajorGrid.Enabled Then g.DrawLine(penY, plot.Left, y, plot.Right, y)
                    g.DrawString(t, Font, ink, plot.Left - 3 - g.MeasureString(t, Font).Width, y - fh / 2)
                Next
                For Each v In xTicks
                    Dim x = mapX(v), t = v.ToString("0.###")
                    If isDate Then t = If(v > -657435 AndAlso v < 2958465, DateTime.FromOADate(v).ToString(fmt), "")
                    If ax.MajorGrid.Enabled Then g.DrawLine(penX, x, plot.Top, x, plot.Bottom)
                    g.DrawString(t, Font, ink, x - g.MeasureString(t, Font).Width / 2, plot.Bottom + 3)
                Next
            End Using
            g.DrawRectangle(Pens.Gray, plot.X, plot.Y, plot.Width, plot.Height)

            ' Series: lines between neighbouring finite points, or dots.
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.SetClip(plot)
            For i = 0 To Series.Count - 1
                Dim s = Series(i), isLine = s.ChartType = SeriesChartType.Line AndAlso s.Points.Count > 1
                Dim prev As PointF? = Nothing
                Using pen As New Pen(Colors(i Mod Colors.Length), 2), brush As New SolidBrush(pen.Color)
                    For Each p In s.Points
                        Dim y = FirstY(p), pt As New PointF(mapX(p.XValue), mapY(y))
                        If Not (Finite(p.XValue) AndAlso Finite(y)) Then prev = Nothing : Continue For
                        If Not isLine Then g.FillEllipse(brush, pt.X - 3, pt.Y - 3, 6, 6)
                        If isLine AndAlso prev.HasValue Then g.DrawLine(pen, prev.Value, pt)
                        prev = pt
                    Next
                End Using
            Next
            g.ResetClip()

            ' Legend: a swatch and the name of each series.
            For i = 0 To If(Legends.Count > 0, Series.Count - 1, -1)
                Dim y = plot.Top + i * (fh + 4)
                Using brush As New SolidBrush(Colors(i Mod Colors.Length))
                    g.FillRectangle(brush, Width - legendW + 4, y + fh / 2 - 5, 10, 10)
                End Using
                g.DrawString(LegendName(Series(i)), Font, ink, Width - legendW + 18, y)
            Next
            ink.Dispose()
        End Sub

        Private Shared Function LegendName(s As Series) As String
            Return If(String.IsNullOrEmpty(s.LegendText), s.Name, s.LegendText)
        End Function
    End Class

End Namespace
