''' <summary>
''' One alarm of a recorder file: channel, level and type, and the start and end of the alarm
''' as data number, time in seconds and date and time text.
''' </summary>
Public Class cls_ListAlarmValues
    Public Property lAlarmSerial As Long
    Public Property lAlarmChannelNo As Long
    Public Property sAlarmChannelName As String
    Public Property lAlarmLevel As Long
    Public Property sAlarmType As String
    Public Property sAlarmTypeShort As String
    Public Property sAlarmAction As String
    Public Property lAlarmStartNo As Long
    Public Property lAlarmStartTimeInSec As Long
    Public Property sAlarmStartDate As String
    Public Property sAlarmStartTime As String
    Public Property sAlarmStartTimeWithMsec As String
    Public Property lAlarmEndNo As Long
    Public Property lAlarmEndTimeInSec As Long
    Public Property sAlarmEndDate As String
    Public Property sAlarmEndTime As String
    Public Property sAlarmEndTimeWithMsec As String
End Class
