''' <summary>
''' One channel as the measurement reader needs it: index in the file, number, type, decimal point,
''' scaling, span and the name, tag and unit texts.
''' </summary>
Public Class cls_ListMeasurementChannelInfo
    Public Property iChannelIndex As Integer
    Public Property iChannelNo As Integer
    Public Property iChannelTyp As Integer
    Public Property iDecPointCount As Integer
    Public Property dDecPoint As Double
    Public Property ilinScale As Integer
    Public Property iScaleMin As Integer
    Public Property iScaleMax As Integer
    Public Property iLogMin As Integer
    Public Property iLogMax As Integer
    Public Property sChannelName As String
    Public Property sChannelTAG As String
    Public Property sChannelTAGComment As String
    Public Property sChannelUnit As String
End Class
