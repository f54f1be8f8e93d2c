''' <summary>
''' One batch row of a recorder file: batch name and lot number with either one comment
''' (number, user, time) or one batch text (number, title, text).
''' </summary>
Public Class cls_ListBatchData
    Public Property sBatchName As String
    Public Property lBatchLotNo As Long
    Public Property lBatchLotNoDigit As Long
    Public Property lBatchCommentNo As Long
    Public Property sBatchComment As String
    Public Property sBatchCommentUser As String
    Public Property lBatchCommentTimeInSec As Long
    Public Property lBatchCommentTimeInMSec As Long
    Public Property sBatchCommentDate As String
    Public Property sBatchCommentTime As String
    Public Property lBatchTextNo As Long
    Public Property sBatchTextTitel As String
    Public Property sbatchText As String
End Class
