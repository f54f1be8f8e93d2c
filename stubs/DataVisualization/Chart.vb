' Stand-in for the chart assembly System.Windows.Forms.DataVisualization (Mono ships an empty
' shell whose Chart throws NotImplementedException): the Chart control with its named
' collections, drawing each line series scaled to the client area. Only what frm_main uses.
Namespace System.Windows.Forms.DataVisualization.Charting

    ''' <summary>
    ''' The chart control: draws the points of every Line/FastLine series, scaled to the client
    ''' area, in the series' colour on the control's back colour (Transparent allowed).
    ''' </summary>
    Public Class Chart
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Private m_bInit As Boolean
        Public ReadOnly Property ChartAreas As ChartNamedElementCollection(Of ChartArea)
        Public ReadOnly Property Series As ChartNamedElementCollection(Of Series)
        Public ReadOnly Property Legends As ChartNamedElementCollection(Of Legend)
        Public ReadOnly Property Titles As ChartNamedElementCollection(Of Title)

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            ChartAreas = New ChartNamedElementCollection(Of ChartArea)(Me, "ChartArea")
            Series = New ChartNamedElementCollection(Of Series)(Me, "Series")
            Legends = New ChartNamedElementCollection(Of Legend)(Me, "Legend")
            Titles = New ChartNamedElementCollection(Of Title)(Me, "Title")
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            m_bInit = True
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            m_bInit = False
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If m_bInit Then Return
            Dim rc As Rectangle = ClientRectangle
            If rc.Width < 2 OrElse rc.Height < 2 Then Return
            For Each ser As Series In Series
                If ser.ChartType <> SeriesChartType.Line AndAlso ser.ChartType <> SeriesChartType.FastLine Then Continue For
                Dim lX As List(Of Double) = ser.Points.m_lX
                Dim lY As List(Of Double) = ser.Points.m_lY
                Dim dXMin As Double = Double.MaxValue, dXMax As Double = Double.MinValue
                Dim dYMin As Double = Double.MaxValue, dYMax As Double = Double.MinValue
                For i As Integer = 0 To lY.Count - 1
                    If Double.IsNaN(lY(i)) OrElse Double.IsInfinity(lY(i)) Then Continue For
                    dXMin = Math.Min(dXMin, lX(i)) : dXMax = Math.Max(dXMax, lX(i))
                    dYMin = Math.Min(dYMin, lY(i)) : dYMax = Math.Max(dYMax, lY(i))
                Next
                If dXMin > dXMax Then Continue For
                Dim lPts As New List(Of PointF)
                For i As Integer = 0 To lY.Count - 1
                    If Double.IsNaN(lY(i)) OrElse Double.IsInfinity(lY(i)) Then Continue For
                    Dim fX As Single = CSng(If(dXMax > dXMin, (lX(i) - dXMin) / (dXMax - dXMin), 0.5) * (rc.Width - 1)) + rc.Left
                    Dim fY As Single = CSng(If(dYMax > dYMin, (dYMax - lY(i)) / (dYMax - dYMin), 0.5) * (rc.Height - 1)) + rc.Top
                    lPts.Add(New PointF(fX, fY))
                Next
                If lPts.Count < 2 Then Continue For
                Using pen As New Pen(If(ser.Color.IsEmpty, ForeColor, ser.Color))
                    e.Graphics.DrawLines(pen, lPts.ToArray())
                End Using
            Next
        End Sub
    End Class

    ''' <summary>
    ''' An element of a chart collection, named by the user or by the collection.
    ''' </summary>
    Public MustInherit Class ChartNamedElement
        Friend m_Chart As Chart
        Public Property Name As String = ""

        Friend Sub Invalidate()
            If m_Chart IsNot Nothing Then m_Chart.Invalidate()
        End Sub
    End Class

    ''' <summary>
    ''' Collection of named chart elements. An element added without a name gets the first free
    ''' default name (prefix and number, e.g. "ChartArea1"); Item(name) finds it by name.
    ''' </summary>
    Public Class ChartNamedElementCollection(Of T As ChartNamedElement)
        Inherits System.Collections.ObjectModel.Collection(Of T)

        Private ReadOnly m_Chart As Chart
        Private ReadOnly m_sPrefix As String

        Friend Sub New(ByVal oChart As Chart, ByVal sPrefix As String)
            m_Chart = oChart
            m_sPrefix = sPrefix
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal sName As String) As T
            Get
                For Each el As T In Me
                    If el.Name = sName Then Return el
                Next
                Throw New ArgumentException("A chart element with the name '" & sName & "' could not be found in the '" & m_sPrefix & "Collection'.")
            End Get
        End Property

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)
            If String.IsNullOrEmpty(item.Name) Then
                Dim i As Integer = 1
                Do While Me.Any(Function(el) el.Name = m_sPrefix & i.ToString())
                    i += 1
                Loop
                item.Name = m_sPrefix & i.ToString()
            End If
            item.m_Chart = m_Chart
            MyBase.InsertItem(index, item)
            m_Chart.Invalidate()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            m_Chart.Invalidate()
        End Sub
    End Class

    ''' <summary>
    ''' A legend (kept by name only; the stand-in draws no legend).
    ''' </summary>
    Public Class Legend
        Inherits ChartNamedElement
    End Class

    ''' <summary>
    ''' A title (kept by name only; the stand-in draws no title).
    ''' </summary>
    Public Class Title
        Inherits ChartNamedElement
    End Class

End Namespace
