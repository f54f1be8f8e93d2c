Imports Xunit
Imports Microsoft.Win32

''' <summary>
''' ContentRenew.exe as the licence dialog starts it: /RENEW registers the handler, without it
''' the program refuses and writes nothing.
''' </summary>
Public Class ContentRenewTests

    ''' <summary>
    ''' Path appended to each entry of sKeys under HKEY_CLASSES_ROOT; the tests read the default
    ''' value of the resulting key to see which handler class the program registered there.
    ''' </summary>
    Private ReadOnly sHandlerKey As String = "\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}"
    ''' <summary>
    ''' Extension keys and their _auto_file keys. StartRenew deletes each tree first, so every check
    ''' sees only what the started program wrote.
    ''' </summary>
    Private ReadOnly sKeys() As String = {".gse", ".gsd", ".gev", ".gds", ".dev", ".dds", ".dad", ".dae", ".dbd", ".dbe", ".mxd", ".mxs", ".cds", ".cev", ".wdf",
        "GSE_auto_file", "GSD_auto_file", "GEV_auto_file", "GDS_auto_file", "DEV_auto_file", "DDS_auto_file", "DAD_auto_file", "DAE_auto_file",
        "DBD_auto_file", "DBE_auto_file", "MXD_auto_file", "MXS_auto_file", "CDS_auto_file", "CEV_auto_file", "WDF_auto_file"}
    ''' <summary>
    ''' Resolved from the test output folder up to bin/SystemRoot and down to a Framework folder.
    ''' StartRenew deletes RegAsm.log here before each start, and the tests look for it in this
    ''' folder afterwards.
    ''' </summary>
    Private ReadOnly sRegAsmDir As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "bin", "SystemRoot", "Microsoft.NET", "Framework", "v2.0.50727"))

    ''' <summary>
    ''' Clears the registry keys and the log so one test's writes cannot satisfy the next. It then
    ''' starts the program under mono with sArgs and returns the running process without waiting;
    ''' the caller disposes it.
    ''' </summary>
    Private Function StartRenew(ByVal sArgs As String) As Process
        For Each sKey As String In sKeys
            ' Passing False makes a missing key no error, so the first run on an empty registry
            ' works.
            Registry.ClassesRoot.DeleteSubKeyTree(sKey, False)
        Next
        IO.File.Delete(IO.Path.Combine(sRegAsmDir, "RegAsm.log"))
        ' The program path is quoted so a base directory with spaces stays one argument.
        Dim psi As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ContentRenew.exe") & """ " & sArgs)
        psi.UseShellExecute = False
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        ' Three levels above sRegAsmDir: Framework, then Microsoft.NET, then bin/SystemRoot.
        psi.EnvironmentVariables("SystemRoot") = IO.Path.GetFullPath(IO.Path.Combine(sRegAsmDir, "..", "..", ".."))
        Return Process.Start(psi)
    End Function

    <Fact>
    Public Sub RenewRegistersTheHandlerForEveryExtension()
        Using p As Process = StartRenew("/RENEW")
            ' WaitForExit returns False after 60 s, failing the test instead of hanging.
            Assert.True(p.WaitForExit(60000))
        End Using
        For Each sKey As String In sKeys
            Using rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(sKey & sHandlerKey)
                Assert.Equal("AdvancedContentExp.FileContextMenuExt", rk.GetValue(""))
            End Using
        Next
        Dim sLog As String = ""
        ' Polls up to 50 times at 200 ms, about 10 seconds, until both switches appear. A missing
        ' log reads as empty text.
        For i As Integer = 1 To 50
            sLog = If(IO.File.Exists(IO.Path.Combine(sRegAsmDir, "RegAsm.log")), IO.File.ReadAllText(IO.Path.Combine(sRegAsmDir, "RegAsm.log")), "")
            If sLog.Contains("/unregister") AndAlso sLog.Contains("/codebase") Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Assert.Contains("/unregister ", sLog)
        Assert.Contains("/codebase ", sLog)
        Assert.Contains("AdvancedContentExp.dll", sLog)
    End Sub

    <Fact>
    Public Sub WithoutRenewNothingIsWritten()
        Using p As Process = StartRenew("")
            ' The message box "Please run AdvancedContent.exe" keeps the program waiting.
            Assert.False(p.WaitForExit(5000))
            ' The process is killed while still blocked, so the checks below see only what it
            ' wrote before the dialog.
            p.Kill()
        End Using
        Assert.Null(Registry.ClassesRoot.OpenSubKey(".dev" & sHandlerKey))
        Assert.False(IO.File.Exists(IO.Path.Combine(sRegAsmDir, "RegAsm.log")))
    End Sub

End Class
