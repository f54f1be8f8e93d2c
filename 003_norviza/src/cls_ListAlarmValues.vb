Public Class cls_ListAlarmValues
End Class
