''' <summary>
''' One event (message) of a recorder file: message number and text, user, group, data number and
''' the time of the event and of the action.
''' </summary>
Public Class cls_ListEvents
    Public Property EventNo As Integer
    Public Property lEventMsgSerial As Long
    Public Property lEventScanNo As Long
    Public Property lEventStartIndex As Long
    Public Property lEventMessageNo As Long
    Public Property sEventStr As String
    Public Property sEventUser As String
    Public Property lEventUserInfo As Long
    Public Property sEventActDataType As String
    Public Property lEventGroupID As Long
    Public Property sEventGroupName As String
    Public Property lTimeInSec As Long
    Public Property lTimeInMSec As Long
    Public Property sEventDate As String
    Public Property sEventTime As String
    Public Property sEventTimeWithMsec As String
    Public Property lActTimeInMSec As Long
    Public Property sEventActDate As String
    Public Property sEventActTime As String
    Public Property sEventActTimeWithMsec As String
End Class
