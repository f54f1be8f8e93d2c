Public Class cls_ListChannelInfo
End Class
