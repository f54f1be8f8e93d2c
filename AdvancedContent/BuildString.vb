''' <summary>
''' Collects a string that arrives one character per WM_USER message: each LParam holds one
''' character code, and 0 ends the string and raises StringOK with the whole text.
''' </summary>
Public Class BuildString
    Private sb_Text As New System.Text.StringBuilder

    Public Event StringOK(ByVal Result As String)

    ''' <summary>
    ''' Takes the LParam of one message: a character is appended, 0 hands the collected string
    ''' on and starts a new one. A 0 with nothing collected raises nothing.
    ''' </summary>
    Public Sub AddChar(ByVal LParam As IntPtr)
        Dim iChar As Integer = LParam.ToInt32
        If iChar = 0 Then
            Dim sResult As String = sb_Text.ToString
            sb_Text.Clear()
            If sResult.Length > 0 Then RaiseEvent StringOK(sResult)
        Else
            sb_Text.Append(ChrW(iChar))
        End If
    End Sub
End Class
