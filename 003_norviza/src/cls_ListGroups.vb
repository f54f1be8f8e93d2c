Public Class cls_ListGroups
End Class
