' Stand-in for the chart assembly System.Windows.Forms.DataVisualization: a data series and its
' points, filled by DataBindXY and drawn by Chart.OnPaint.
Namespace System.Windows.Forms.DataVisualization.Charting

    ''' <summary>
    ''' Chart types (numbered as in the chart assembly); the stand-in draws Line and FastLine.
    ''' </summary>
    Public Enum SeriesChartType
        Line = 3
        FastLine = 6
        Column = 10
    End Enum

    ''' <summary>
    ''' A data series: type, colour, legend settings and its points.
    ''' </summary>
    Public Class Series
        Inherits ChartNamedElement

        Public Property ChartType As SeriesChartType = SeriesChartType.Column
        Public Property Color As Color = Color.Empty
        Public Property IsVisibleInLegend As Boolean = True
        Public Property ChartArea As String = ""
        Public Property Legend As String = ""
        Public ReadOnly Property Points As DataPointCollection

        Public Sub New()
            Points = New DataPointCollection(Me)
        End Sub
    End Class

    ''' <summary>
    ''' The points of a series. Numeric X values place the points by value; string X values
    ''' place them by index, evenly spaced, as the chart assembly does.
    ''' </summary>
    Public Class DataPointCollection
        Private ReadOnly m_Series As Series
        Friend ReadOnly m_lX As New List(Of Double)
        Friend ReadOnly m_lY As New List(Of Double)

        Friend Sub New(ByVal oSeries As Series)
            m_Series = oSeries
        End Sub

        Public Sub DataBindXY(ByVal xValue As IEnumerable, ByVal yValue As IEnumerable)
            m_lX.Clear()
            m_lY.Clear()
            Dim bIndexed As Boolean = False
            Dim enX As IEnumerator = xValue.GetEnumerator()
            For Each oY As Object In yValue
                If Not enX.MoveNext() Then Throw New ArgumentOutOfRangeException("xValue", "The X and Y value lists differ in length.")
                If TypeOf enX.Current Is String Then bIndexed = True Else m_lX.Add(CDbl(enX.Current))
                m_lY.Add(CDbl(oY))
            Next
            If bIndexed Then
                m_lX.Clear()
                For i As Integer = 1 To m_lY.Count
                    m_lX.Add(i)
                Next
            End If
            m_Series.Invalidate()
        End Sub
    End Class

End Namespace
