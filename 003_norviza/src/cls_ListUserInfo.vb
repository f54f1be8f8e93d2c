Public Class cls_ListUserInfo
End Class
