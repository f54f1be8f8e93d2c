Public Class cls_ListEvents
End Class
