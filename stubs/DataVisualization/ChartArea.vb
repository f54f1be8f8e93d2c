' Stand-in for the chart assembly System.Windows.Forms.DataVisualization: the chart area and
' its axes, with the settings frm_main makes. They are kept; the stand-in draws no axes.
Namespace System.Windows.Forms.DataVisualization.Charting

    ''' <summary>
    ''' A chart area: axes, colours and border width as set by frm_main.
    ''' </summary>
    Public Class ChartArea
        Inherits ChartNamedElement

        Public ReadOnly Property AxisX As New Axis
        Public ReadOnly Property AxisY As New Axis
        Public Property BackColor As Color
        Public Property BackSecondaryColor As Color
        Public Property BorderWidth As Integer = 1
    End Class

    ''' <summary>
    ''' An axis with its line width, labels, grid and tick marks.
    ''' </summary>
    Public Class Axis
        Public Property LineWidth As Integer = 1
        Public ReadOnly Property LabelStyle As New LabelStyle
        Public ReadOnly Property MajorGrid As New Grid
        Public ReadOnly Property MajorTickMark As New TickMark
        Public ReadOnly Property MinorTickMark As New TickMark With {.Enabled = False}
    End Class

    Public Class LabelStyle
        Public Property Enabled As Boolean = True
    End Class

    Public Class Grid
        Public Property Enabled As Boolean = True
    End Class

    Public Class TickMark
        Inherits Grid
    End Class

End Namespace
