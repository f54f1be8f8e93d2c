Imports System.IO
Imports System.Text

''' <summary>
''' Event logging into a text file: PathAllUserApplication &amp; ApplicationName &amp; ".log".
''' Only the priorities listed in EventlogRateBit ("0|2" = levels 0 and 2) are written.
''' </summary>
Public Class cls_LogEvents

    Public Enum EventPriority
        Events0Main = 0
        Events1Interessting = 1
        Events2ScanFolder = 2
        Events3Convertion = 3
        Events4Program = 4
    End Enum

    Public Property ApplicationName As String = Reflection.Assembly.GetExecutingAssembly.GetName.Name
    Public Property PathAllUserApplication As String = ""
    Public Property EventlogRateBit As String = "0"

    ''' <summary>
    ''' Text or StringBuilder as the whole entry.
    ''' </summary>
    Public Sub Eventlog(ByVal oMessage As Object, ByVal ePriority As EventPriority, ByVal eEntryType As EventLogEntryType, ByVal bWithTime As Boolean)
        Call Eventlog("", oMessage.ToString, ePriority, eEntryType, bWithTime)
    End Sub

    ''' <summary>
    ''' The procedure's name and its message; bWithTime puts date and time in front of the entry.
    ''' </summary>
    Public Sub Eventlog(ByVal sProcedure As String, ByVal sMessage As String, ByVal ePriority As EventPriority, ByVal eEntryType As EventLogEntryType, ByVal bWithTime As Boolean)
        Dim sbEntry As New StringBuilder
        Try
10:         If PathAllUserApplication.Length = 0 OrElse Not fkt_IsLevelLogged(ePriority) Then Exit Sub
20:         If bWithTime Then sbEntry.Append(Format(Now, "yyyy-MM-dd HH:mm:ss") & " ")
30:         sbEntry.Append(eEntryType.ToString & " [" & CInt(ePriority).ToString & "] ")
40:         If sProcedure.Length > 0 Then sbEntry.Append(sProcedure).AppendLine()
50:         sbEntry.Append(sMessage).AppendLine()
60:         SyncLock Me
70:             File.AppendAllText(PathAllUserApplication & ApplicationName & ".log", sbEntry.ToString)
            End SyncLock
        Catch ex As Exception
            ' Logging must never stop the caller; the entry goes to the console instead.
80:         Console.WriteLine("cls_LogEvents.Eventlog Error line: " & Err.Erl & vbCrLf & sbEntry.ToString & ex.ToString)
        End Try
    End Sub

    Private Function fkt_IsLevelLogged(ByVal ePriority As EventPriority) As Boolean
        For Each sLevel As String In EventlogRateBit.Split("|"c)
            If sLevel.Trim = CInt(ePriority).ToString Then Return True
        Next
        Return False
    End Function

End Class
