Public Class cls_ListBatchData
End Class
