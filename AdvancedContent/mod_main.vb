''' <summary>
''' Starts the program by running frm_main as the message loop and turns command-line switches into
''' AppStatus flags and global settings. Main does not call ProcessCommandArgs, so start-up code
''' elsewhere must call it with the argument array.
''' </summary>
Public Module mod_main

    Private WithEvents _Notifyer As New NotifyIcon
    Private WithEvents mnuInfo As New MenuItem("About")
    Private WithEvents mnuBeenden As New MenuItem("Exit")
    Public Property Position As Point

    ''' <summary>
    ''' Element 0 is skipped. Each argument is trimmed and upper-cased, and only its first six
    ''' characters are compared, so "/infosX" still counts as /INFOS.
    ''' </summary>
    Friend Function ProcessCommandArgs(ByVal cmdArgs() As String) As Boolean
        Dim intLfCnt As Integer

10:
20:     If IsNothing(cmdArgs) Then
30:         ProcessCommandArgs = False
            Exit Function
        End If

50:     Try
60:         For intLfCnt = 1 To UBound(cmdArgs)
70:             Select Case Mid(Trim(cmdArgs(intLfCnt).ToUpper), 1, 6)
                    Case "/INFOS"
                        AppStatus.ShowInfoForm = True
                    Case "/ABOUT"
                        AppStatus.ShowAbout = True
                    Case "/RENEW"
                        gl_bRenew = True
80:
                    Case "/FILE:"
                        ' Mid from position 7 drops "/FILE:" and keeps the original case, so
                        ' "/FILE: data.txt" gives "data.txt".
                        gl_sCommandSourceFile = Trim(Mid(cmdArgs(intLfCnt), 7))
90:
                    Case Else
180:                    If clsFU.FileExists(cmdArgs(intLfCnt)) Then
                            If clsFU.IsValidWelbetorFile(cmdArgs(intLfCnt)) Then
                                gl_sCommandSourceFile = cmdArgs(intLfCnt)
                                AppStatus.StartFromCommand = True
                            Else
                                ' An existing file that fails IsValidWelbetorFile ends the
                                ' application.
                                Application.Exit()
                            End If
                        End If
190:
                End Select
200:
            Next intLfCnt

120:        ProcessCommandArgs = True
        Catch ex As Exception
140:        Console.WriteLine("Error processing command arguments: " & ex.ToString)
150:        ProcessCommandArgs = False
        End Try
    End Function

    Public Sub Main(ByVal cmdArgs() As String)
        Application.EnableVisualStyles()
        Application.Run(New frm_main)
    End Sub

    Public Sub ShowInfoForm()
        Dim frm As New frm_info

        frm.ShowDialog()
        frm.Dispose()

        frm = Nothing
    End Sub

End Module
