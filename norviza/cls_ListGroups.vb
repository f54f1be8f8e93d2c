''' <summary>
''' One display group of a recorder file: number, ID, name and its channels (count, list of numbers and of names).
''' </summary>
Public Class cls_ListGroups
    Public Property lGroupNo As Long
    Public Property lGroupID As Long
    Public Property sGroupName As String
    Public Property lGroupChannelCount As Long
    Public Property sGroupChannelList As String
    Public Property sGroupChannelListName As String
End Class
