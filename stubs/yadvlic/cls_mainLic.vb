' Stand-in for the maker's licence library yadvlic (not to be had here).
' It holds no keys and refuses every licence, so the program runs as the demo version.
Public Class cls_mainLic

    ''' <summary>
    ''' Always refuses: returns 1 (not 0) and hands back no crypted serial, no options and no date.
    ''' </summary>
    Public Function checklic(ByVal sName As String, ByVal sProgID As String, ByVal sSerial As String, ByRef sSerialCry As String, ByRef iOptions As Integer, ByRef sDate As String) As Integer
        sSerialCry = ""
        iOptions = 0
        sDate = ""
        Return 1
    End Function

End Class
