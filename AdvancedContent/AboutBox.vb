Public Class AboutBox
    ''' <summary>
    ''' Text of the more-information box.
    ''' </summary>
    Public Property AppMoreInfo As String = ""
    ''' <summary>
    ''' Shows the Details button, which adds the loaded assemblies to the more-information box.
    ''' </summary>
    Public Property AppDetailsButton As Boolean = False

    Private Sub AboutBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lbl_title.Text = gl_sPrgName & " " & gl_sExeVersion
        txt_moreinfo.Text = AppMoreInfo
        cmd_details.Visible = AppDetailsButton
    End Sub

    Private Sub cmd_details_Click(sender As Object, e As EventArgs) Handles cmd_details.Click
        Dim s_Details As New System.Text.StringBuilder
        s_Details.Append(AppMoreInfo).AppendLine()
        For Each asm As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
            s_Details.Append(asm.GetName.Name & " " & asm.GetName.Version.ToString).AppendLine()
        Next
        txt_moreinfo.Text = s_Details.ToString
    End Sub
End Class
