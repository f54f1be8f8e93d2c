''' <summary>
''' Flags of the running program: set by ProcessCommandArgs (ShowInfoForm, ShowAbout,
''' StartFromCommand) and around dialogs (Config).
''' </summary>
Public Class cls_ApplicationStatus
    Public Property ShowInfoForm As Boolean = False
    Public Property ShowAbout As Boolean = False
    Public Property StartFromCommand As Boolean = False
    Public Property Config As Boolean = False
End Class
