Public Class cls_data
End Class
