Public Class cls_ListCC1Data
End Class
