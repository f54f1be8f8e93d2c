''' <summary>
''' One signature of a recorder file: number, status, user, comment and time.
''' </summary>
Public Class cls_ListSign
    Public Property SignNo As Integer
    Public Property lSignStatus As Long
    Public Property sSignStatus As String
    Public Property sSignUser As String
    Public Property sSignComment As String
    Public Property lTimeInSec As Long
    Public Property lTimeInMSec As Long
    Public Property sSignDate As String
    Public Property sSignTime As String
    Public Property sSignTimeWithMsec As String
End Class
