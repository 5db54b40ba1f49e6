' Stand-in for the Dundas chart control (Dundas.Charting.WinControl): the chart's areas, axes,
' series, points, legends and titles, with only the members the program uses. Chart.vb draws them.
Namespace Dundas.Charting.WinControl

    Public Enum SeriesChartType
        Point
        Bubble
        Line
        Spline
        StepLine
        Bar
        Column
        Area
    End Enum

    Public Enum ChartValueTypes
        [Double]
        Time
    End Enum

    Public Enum AxisType
        Primary
        Secondary
    End Enum

    Public Enum MarkerStyle
        None
        Circle
    End Enum

    Public Enum LegendDocking
        Top
        Right
        Bottom
        Left
    End Enum

    Public Enum ChartElementType
        [Nothing]
        DataPoint
    End Enum

    ''' <summary>What lies under a mouse position: a data point (its series and index) or nothing.</summary>
    Public Class HitTestResult
        Public Property ChartElementType As ChartElementType
        Public Property Series As Series
        Public Property PointIndex As Integer = -1
    End Class

    Public Enum GradientType
        None
        DiagonalRight
    End Enum

    ''' <summary>Position in percent of the chart (or of the area, for an inner plot). Auto until set.</summary>
    Public Class ElementPosition
        Private m_sngX, m_sngY, m_sngWidth, m_sngHeight As Single
        Friend Auto As Boolean = True

        Public Sub New()
        End Sub

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single)
            FromRectangleF(New RectangleF(x, y, width, height))
        End Sub

        Public Property X() As Single
            Get
                Return m_sngX
            End Get
            Set(ByVal value As Single)
                m_sngX = value : Auto = False
            End Set
        End Property

        Public Property Y() As Single
            Get
                Return m_sngY
            End Get
            Set(ByVal value As Single)
                m_sngY = value : Auto = False
            End Set
        End Property

        Public Property Width() As Single
            Get
                Return m_sngWidth
            End Get
            Set(ByVal value As Single)
                m_sngWidth = value : Auto = False
            End Set
        End Property

        Public Property Height() As Single
            Get
                Return m_sngHeight
            End Get
            Set(ByVal value As Single)
                m_sngHeight = value : Auto = False
            End Set
        End Property

        Public Sub FromRectangleF(ByVal rect As RectangleF)
            m_sngX = rect.X : m_sngY = rect.Y : m_sngWidth = rect.Width : m_sngHeight = rect.Height
            Auto = False
        End Sub

        Public Function ToRectangleF() As RectangleF
            Return New RectangleF(m_sngX, m_sngY, m_sngWidth, m_sngHeight)
        End Function

        ''' <summary>The part of rectOuter this position covers; with Auto, the whole of it.</summary>
        Friend Function Place(ByVal rectOuter As RectangleF) As RectangleF
            If Auto Then Return rectOuter
            Return New RectangleF(rectOuter.X + rectOuter.Width * m_sngX / 100, rectOuter.Y + rectOuter.Height * m_sngY / 100, rectOuter.Width * m_sngWidth / 100, rectOuter.Height * m_sngHeight / 100)
        End Function
    End Class

    ''' <summary>Kept for the program's settings; the stand-in draws flat.</summary>
    Public Class Area3DStyle
        Public Property Enable3D As Boolean
        Public Property XAngle As Integer = 30
        Public Property YAngle As Integer = 30
        Public Property WallWidth As Integer = 7
        Public Property RightAngleAxes As Boolean = True
    End Class

    Public Class ChartArea3D
        Public ReadOnly Property Area3DStyle As New Area3DStyle
    End Class

    Public Class ChartArea
        Inherits ChartArea3D

        Public Property Name As String = ""
        Public Property Visible As Boolean = True
        Public Property BackColor As Color = Color.White
        Public Property BorderColor As Color = Color.Black
        Public Property BackGradientType As GradientType
        Public Property Position As New ElementPosition
        Public Property InnerPlotPosition As New ElementPosition
        Public ReadOnly Property AxisX As New Axis
        Public ReadOnly Property AxisY As New Axis
        ''' <summary>The Y axis of series put on AxisType.Secondary: ranged from their own data.</summary>
        Public ReadOnly Property AxisY2 As New Axis

        Public Sub New(ByVal strName As String)
            Name = strName
        End Sub
    End Class

    Public Class Grid
        Public Property Enabled As Boolean = True
    End Class

    Public Class TickMark
        Public Property Enabled As Boolean = True
    End Class

    Public Class LabelStyle
        Public Property Enabled As Boolean = True
    End Class

    ''' <summary>The shown part of an axis: from Position (or the axis start) over Size units. NaN = all.</summary>
    Public Class AxisScaleView
        Public Property Size As Double = Double.NaN
        Public Property Position As Double = Double.NaN

        Public Sub Zoom(ByVal dblStart As Double, ByVal dblEnd As Double)
            Position = dblStart
            Size = dblEnd - dblStart
        End Sub
    End Class

    Public Class Axis
        Public Property Title As String = ""
        Public Property TitleFont As New Font("Microsoft Sans Serif", 8)
        Public Property TitleColor As Color = Color.Black
        ''' <summary>0 or NaN: chosen from the range.</summary>
        Public Property Interval As Double
        Public Property Margin As Boolean = True
        Public ReadOnly Property View As New AxisScaleView
        Public Property Maximum As Double = Double.NaN
        Public Property Minimum As Double = Double.NaN
        Public Property StartFromZero As Boolean = True
        Public ReadOnly Property MajorGrid As New Grid
        ''' <summary>
        ''' Only stored: Chart never draws tick marks, whatever Enabled is, where Dundas draws major
        ''' tick marks on its axes.
        ''' </summary>
        Public ReadOnly Property MajorTickMark As New TickMark
        Public ReadOnly Property LabelStyle As New LabelStyle
        Public Property LineColor As Color = Color.Black
        Public Property LineWidth As Integer = 1
        ' where the axis was last drawn: pixel and value at its low and high ends
        Friend PixelLow, PixelHigh As Single
        Friend ValueLow, ValueHigh As Double

        ''' <summary>The axis value at a pixel position, as last drawn; NaN before the first drawing.</summary>
        Public Function PixelPositionToValue(ByVal position As Double) As Double
            If PixelHigh = PixelLow Then Return Double.NaN
            Return ValueLow + (position - PixelLow) / (PixelHigh - PixelLow) * (ValueHigh - ValueLow)
        End Function
    End Class

    Public Class Legend
        Public Property Enabled As Boolean = True
        Public Property Docking As LegendDocking = LegendDocking.Right
        Public Property DockInsideChartArea As Boolean = True
        Public Property DockToChartArea As String = ""
    End Class

    Public Class Title
        Friend Text As String = ""
        Public Property Font As New Font("Microsoft Sans Serif", 8)
        Public Property Alignment As ContentAlignment = ContentAlignment.MiddleCenter
        Public Property ShadowColor As Color = Color.Empty
        Public Property ShadowOffset As Integer

        Public Sub New(ByVal strText As String)
            Text = strText
        End Sub
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        Private m_arrY() As Double = {0}
        Public Property ShowLabelAsValue As Boolean
        Public Property MarkerStyle As MarkerStyle
        ''' <summary>Text given as X value; such points are placed by their index.</summary>
        Friend AxisLabel As String = ""

        Public Sub New(ByVal dblX As Double, ByVal dblY As Double)
            XValue = dblX
            m_arrY(0) = dblY
        End Sub

        ''' <summary>The array itself, so YValues(0) = v changes the point.</summary>
        Public Property YValues() As Double()
            Get
                Return m_arrY
            End Get
            Set(ByVal value As Double())
                m_arrY = value
            End Set
        End Property
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)

        ''' <summary>X may be a number, a date or a text (shown as the axis label); Y a number or a date.</summary>
        Public Function AddXY(ByVal xValue As Object, ByVal yValue As Object) As Integer
            Dim objPoint As New DataPoint(0, ToDouble(yValue))
            If TypeOf xValue Is String AndAlso Not IsNumeric(xValue) Then
                objPoint.AxisLabel = CStr(xValue)
            Else
                objPoint.XValue = ToDouble(xValue)
            End If
            Add(objPoint)
            Return Count - 1
        End Function

        Private Shared Function ToDouble(ByVal objValue As Object) As Double
            If TypeOf objValue Is Date Then Return CDate(objValue).ToOADate()
            Return CDbl(objValue)
        End Function

        Public Function FindMaxValue() As DataPoint
            Dim objFound As DataPoint = Nothing
            For Each objPoint As DataPoint In Me
                If objFound Is Nothing OrElse objPoint.YValues(0) > objFound.YValues(0) Then objFound = objPoint
            Next
            Return objFound
        End Function

        Public Function FindMinValue() As DataPoint
            Dim objFound As DataPoint = Nothing
            For Each objPoint As DataPoint In Me
                If objFound Is Nothing OrElse objPoint.YValues(0) < objFound.YValues(0) Then objFound = objPoint
            Next
            Return objFound
        End Function
    End Class

    Public Class Series
        Friend Owner As Chart
        Private m_strName As String
        Private m_blnEnabled As Boolean = True
        Private m_clrColor As Color = Color.Empty
        Private m_colAttributes As New Dictionary(Of String, String)

        Public Property Type As SeriesChartType = SeriesChartType.Column
        Public Property BorderWidth As Integer = 1
        Public Property BorderColor As Color = Color.Empty
        Public Property ShowLabelAsValue As Boolean
        Public Property YValueType As ChartValueTypes
        Public Property XValueType As ChartValueTypes
        Public Property LabelFormat As String = ""
        Public Property MarkerStyle As MarkerStyle
        Public Property MarkerSize As Integer = 5
        Public Property ChartArea As String = "Default"
        Public Property ShowInLegend As Boolean = True
        Public Property YAxisType As AxisType
        Public ReadOnly Property Points As New DataPointCollection

        Public Sub New(ByVal strName As String)
            m_strName = strName
        End Sub

        Public Property Name() As String
            Get
                Return m_strName
            End Get
            Set(ByVal value As String)
                m_strName = value : Changed()
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return m_blnEnabled
            End Get
            Set(ByVal value As Boolean)
                m_blnEnabled = value : Changed()
            End Set
        End Property

        Public Property Color() As Color
            Get
                Return m_clrColor
            End Get
            Set(ByVal value As Color)
                m_clrColor = value : Changed()
            End Set
        End Property

        ''' <summary>Custom attributes by name ("PixelPointWidth", ...); "" when unset.</summary>
        Default Public Property Item(ByVal strAttribute As String) As String
            Get
                Dim strValue As String = Nothing
                If m_colAttributes.TryGetValue(strAttribute, strValue) Then Return strValue
                Return ""
            End Get
            Set(ByVal value As String)
                m_colAttributes(strAttribute) = value
            End Set
        End Property

        Private Sub Changed()
            If Owner IsNot Nothing Then Owner.Invalidate()
        End Sub
    End Class

    Public Class SeriesCollection
        Inherits Collection(Of Series)
        Private ReadOnly m_objChart As Chart

        Friend Sub New(ByVal objChart As Chart)
            m_objChart = objChart
        End Sub

        Public Overloads Function Add(ByVal strName As String) As Series
            Dim objSeries As New Series(strName)
            Add(objSeries)
            Return objSeries
        End Function

        Default Public Overloads ReadOnly Property Item(ByVal strName As String) As Series
            Get
                Dim i As Integer = GetIndex(strName)
                If i < 0 Then Throw New ArgumentException("No series named " & strName)
                Return Me(i)
            End Get
        End Property

        Public Function GetIndex(ByVal strName As String) As Integer
            For i As Integer = 0 To Count - 1
                If Me(i).Name = strName Then Return i
            Next
            Return -1
        End Function

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Series)
            item.Owner = m_objChart
            MyBase.InsertItem(index, item)
            m_objChart.Invalidate()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            m_objChart.Invalidate()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            m_objChart.Invalidate()
        End Sub
    End Class

    Public Class ChartAreaCollection
        Inherits Collection(Of ChartArea)

        Public Overloads Function Add(ByVal strName As String) As ChartArea
            Dim objArea As New ChartArea(strName)
            Add(objArea)
            Return objArea
        End Function

        Default Public Overloads ReadOnly Property Item(ByVal strName As String) As ChartArea
            Get
                For Each objArea As ChartArea In Me
                    If objArea.Name = strName Then Return objArea
                Next
                Throw New ArgumentException("No chart area named " & strName)
            End Get
        End Property
    End Class

    Public Class LegendCollection
        Inherits Collection(Of Legend)
    End Class

    Public Class TitleCollection
        Inherits Collection(Of Title)

        Public Overloads Function Add(ByVal strText As String) As Title
            Dim objTitle As New Title(strText)
            Add(objTitle)
            Return objTitle
        End Function
    End Class

End Namespace
