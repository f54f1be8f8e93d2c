''' <summary>
''' One channel of a recorder file: number, name, tag, unit, type, decimal point, span, scale and colour.
''' </summary>
Public Class cls_ListChannelInfo
    Public Property iChannelNo As Integer
    Public Property sChannelName As String
    Public Property sChannelTag As String
    Public Property sChannelTagComment As String
    Public Property sChannelUnit As String
    Public Property iChannelType As Integer
    Public Property iChannelDataType As Integer
    Public Property iChannelDecPoint As Integer
    Public Property dChannelMin As Double
    Public Property dChannelMax As Double
    Public Property iChannellogMin As Integer
    Public Property iChannellogMax As Integer
    Public Property iChannellinScl As Integer
    Public Property iChannelyAxis As Integer
    Public Property iChannelColor As Integer
End Class
