' Stand-in for System.Windows.Forms.DataVisualization.Charting (Mono's throws NotImplementedException):
' keeps series and points and draws them plainly.
' This file: the enums, chart areas and axes, series and points, legends and the collections.

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Enum SeriesChartType
        Point
        Line
    End Enum

    Public Enum ChartValueType
        Auto
        [Double]
        DateTime
    End Enum

    Public Enum DateTimeIntervalType
        Auto
        Hours
        Minutes
        Seconds
        Days
        NotSet
    End Enum

    Public Enum TickMarkStyle
        None
        OutsideArea
        InsideArea
        AcrossAxis
    End Enum

    Public Enum ChartColorPalette
        None
        EarthTones
        BrightPastel
    End Enum

    Public Class ElementPosition
        Public Property Auto As Boolean = True
        Public Property X As Single
        Public Property Y As Single
        Public Property Width As Single
        Public Property Height As Single
    End Class

    Public Class Grid
        Public Property Enabled As Boolean = True
        Public Property Interval As Double
        Public Property IntervalType As DateTimeIntervalType
        Public Property LineColor As Color = Color.LightGray
    End Class

    Public Class TickMark
        Public Property TickMarkStyle As TickMarkStyle = TickMarkStyle.OutsideArea
        Public Property Interval As Double
        Public Property IntervalType As DateTimeIntervalType
    End Class

    Public Class LabelStyle
        Public Property Format As String = ""
    End Class

    Public Class Axis
        Public Property Minimum As Double = Double.NaN
        Public Property Maximum As Double = Double.NaN
        Public Property Interval As Double
        ''' <summary>
        ''' IntervalType, the grid and tick-mark intervals and TickMarkStyle are kept but never read
        ''' when drawing, and no tick marks or minor grid are drawn, unlike in the library.
        ''' </summary>
        Public Property IntervalType As DateTimeIntervalType
        Public Property IsReversed As Boolean
        Public Property IsStartedFromZero As Boolean = True
        Public Property MajorGrid As New Grid()
        Public Property MinorGrid As New Grid() With {.Enabled = False}
        Public Property MajorTickMark As New TickMark()
        Public Property MinorTickMark As New TickMark() With {.TickMarkStyle = TickMarkStyle.None}
        Public Property LabelStyle As New LabelStyle()
    End Class

    Public Class ChartArea
        Public Property Name As String = ""
        Public Property AxisX As New Axis()
        Public Property AxisY As New Axis()
        Public Property Position As New ElementPosition()
    End Class

    Public Class Legend
        Public Property Name As String = ""
    End Class

    ' A list that repaints its chart whenever it changes.
    Public Class ChartElementCollection(Of T)
        Inherits Collection(Of T)

        Friend Owner As Chart

        ''' <summary>
        ''' No name check is made, so duplicate names are accepted, while the library's named
        ''' collections throw ArgumentException on a duplicate name.
        ''' </summary>
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            Owner?.Invalidate()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Owner?.Invalidate()
        End Sub
    End Class

    Public Class ChartAreaCollection
        Inherits ChartElementCollection(Of ChartArea)
    End Class

    Public Class LegendCollection
        Inherits ChartElementCollection(Of Legend)
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        Public Property YValues As Double() = {}
    End Class

    Public Class DataPointCollection
        Inherits ChartElementCollection(Of DataPoint)

        ' Adds a point whose X is its 1-based position.
        Public Overloads Function Add(ParamArray yValues As Double()) As DataPoint
            Dim p As New DataPoint With {.XValue = Count + 1, .YValues = If(yValues, New Double() {})}
            Add(p)
            Return p
        End Function

        ' X may be a DateTime (kept as an OLE Automation date) or a number.
        Public Function AddXY(xValue As Object, yValue As Object) As Integer
            Add(New DataPoint With {.XValue = ToDouble(xValue), .YValues = {ToDouble(yValue)}})
            Return Count - 1
        End Function

        Private Shared Function ToDouble(value As Object) As Double
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Double.NaN
            If TypeOf value Is DateTime Then Return CDate(value).ToOADate()
            Return CDbl(value)
        End Function
    End Class

    Public Class Series
        Public Property Name As String = ""
        ''' <summary>
        ''' ChartArea and Legend are kept but never read when drawing, while the library uses them
        ''' to place the series.
        ''' </summary>
        Public Property ChartArea As String = ""
        Public Property Legend As String = ""
        Public Property LegendText As String = ""
        ''' <summary>
        ''' Defaults to Point here; the library's default chart type is Column.
        ''' </summary>
        Public Property ChartType As SeriesChartType = SeriesChartType.Point
        Public Property XValueType As ChartValueType
        Public ReadOnly Property Points As New DataPointCollection()

        Public Sub New()
        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class SeriesCollection
        Inherits ChartElementCollection(Of Series)

        Public Overloads Function Add(name As String) As Series
            Dim s As New Series(name)
            Add(s)
            Return s
        End Function

        Default Public Overloads ReadOnly Property Item(name As String) As Series
            Get
                For Each s In Me
                    If s.Name = name Then Return s
                Next
                Throw New ArgumentException("No series named '" & name & "'.")
            End Get
        End Property

        Protected Overrides Sub InsertItem(index As Integer, item As Series)
            item.Points.Owner = Owner
            MyBase.InsertItem(index, item)
        End Sub
    End Class

End Namespace
