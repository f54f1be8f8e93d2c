''' <summary>
''' One data point of one channel: min and max value, alarm status, time (seconds, date and time
''' texts) and the channel's name, tag and unit, with the event that belongs to the point.
''' </summary>
Public Class cls_ListMeasurementValues
    Public Property MeasurementIndex As Integer
    Public Property lSerial As Long
    Public Property Channel As Integer
    Public Property ChannelIndex As Integer
    Public Property ValueMin As Double
    Public Property ValueMax As Double
    Public Property ValueMinObj As Object
    Public Property ValueMaxObj As Object
    Public Property DecPoint As Integer
    Public Property AlarmStatus As Integer
    Public Property lTimeInSec As Long
    Public Property lTimeInMSec As Long
    Public Property lTimeInSecMsec As Long
    Public Property dtDateTime As Date
    Public Property sDate As String
    Public Property sDateTime As String
    Public Property sTime As String
    Public Property sTimeEasy As String
    Public Property sTimeMsec As String
    Public Property lChannelTyp As Long
    Public Property sChannelTyp As String
    Public Property sChannelName As String
    Public Property sChannelTAG As String
    Public Property sChannelTAGComment As String
    Public Property sChannelUnit As String
    Public Property lEventMessageNo As Long
    Public Property lEventUserInfo As Long
    Public Property sEventStr As String
    Public Property sEventUser As String
    Public Property sEventActDataType As String
End Class
