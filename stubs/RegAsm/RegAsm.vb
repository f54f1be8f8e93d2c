' Stand-in for the Windows tool RegAsm.exe (.NET 2.0), which is not to be had here: it registers
' nothing, and writes each call's arguments as one line to RegAsm.log beside itself.
Module RegAsm

    Sub Main(ByVal sArgs() As String)
        Dim sLine As String = String.Join(" ", sArgs)
        Dim sLog As String = IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location), "RegAsm.log")
        Console.WriteLine("RegAsm " & sLine)
        ' Two calls may run at once: a lock file, made only when it does not exist yet, lets one
        ' write at a time.
        For iTry As Integer = 1 To 50
            Try
                Using fsLock As New IO.FileStream(sLog & ".lock", IO.FileMode.CreateNew, IO.FileAccess.Write, IO.FileShare.None, 1, IO.FileOptions.DeleteOnClose)
                    IO.File.AppendAllText(sLog, sLine & Environment.NewLine)
                End Using
                Exit For
            Catch ex As IO.IOException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

End Module
