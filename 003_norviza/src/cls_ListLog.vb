Public Class cls_ListLog
End Class
