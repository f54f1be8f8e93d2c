''' <summary>
''' One entry of a recorder file's operation log: number, factor, action, user, text and time.
''' </summary>
Public Class cls_ListLog
    Public Property LogNo As Integer
    Public Property logSerial As Long
    Public Property lLogFactor As Long
    Public Property sLogFactor As String
    Public Property lLogAction As Long
    Public Property sLogAction As String
    Public Property sLogUser As String
    Public Property sLogStr As String
    Public Property sLogStrSub As String
    Public Property lTimeInSec As Long
    Public Property lTimeInMSec As Long
    Public Property sLogDate As String
    Public Property sLogTime As String
    Public Property sLogTimeWithMsec As String
End Class
