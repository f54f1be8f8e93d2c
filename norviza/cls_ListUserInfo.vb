''' <summary>
''' One user account of a recorder file: name, ID, password, login mode, sign-in authority, status and level.
''' </summary>
Public Class cls_ListUserInfo
    Public Property sUserName As String
    Public Property sUserID As String
    Public Property sUserPW As String
    Public Property lLoginMode As Long
    Public Property sLoginMode As String
    Public Property lSigninAuth As Long
    Public Property sSigninAuth As String
    Public Property lAccountStatus As Long
    Public Property sAccountStatus As String
    Public Property lAccountLevel As Long
    Public Property sAccountLevel As String
End Class
