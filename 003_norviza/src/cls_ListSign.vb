Public Class cls_ListSign
End Class
