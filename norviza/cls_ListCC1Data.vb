''' <summary>
''' One calibration correction point of a channel: set point number, measured value and true value.
''' </summary>
Public Class cls_ListCC1Data
    Public Property ChannelNo As Integer
    Public Property SETCount As Integer
    Public Property MeasuredValue As Double
    Public Property TrueValue As Double
End Class
