' Stand-in for the Windows tool RegAsm.exe (.NET 2.0), which is not to be had here: it registers
' nothing, and writes each call's arguments as one line to RegAsm.log beside itself.
Module RegAsm

    Sub Main(ByVal sArgs() As String)
        Dim sLine As String = String.Join(" ", sArgs)
        Console.WriteLine("RegAsm " & sLine)
        IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location), "RegAsm.log"), sLine & Environment.NewLine)
    End Sub

End Module
