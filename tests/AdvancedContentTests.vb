Imports Xunit
Imports AdvancedContent

''' <summary>
''' AdvancedContent's dialogs, menus and window jobs through frm_main's and the dialogs' own
''' handlers. Modal dialogs are answered from a timer inside their own message loop.
''' </summary>
Public Class AdvancedContentTests

    Private m_exDialog As Exception

    Public Sub New()
        ' A quit message left by an Application.Exit of another test would end the next modal
        ' loop at once.
        Application.DoEvents()
        fkt_MainRead()
        AppStatus.StartFromCommand = False
        AppStatus.Config = False
    End Sub

    ''' <summary>
    ''' A frm_main without its Load handler: Load reads the test runner's command line, whose
    ''' Tests.dll (an existing file of another kind) would end the application.
    ''' </summary>
    Private Shared Function NewMainForm() As frm_main
        Dim frm As New frm_main
        Dim mi = GetType(frm_main).GetMethod("frm_main_Load", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        RemoveHandler frm.Load, CType([Delegate].CreateDelegate(GetType(EventHandler), frm, mi), EventHandler)
        Return frm
    End Function

    Private Shared Sub Run(ByVal frm As Object, ByVal sHandler As String, Optional ByVal e As EventArgs = Nothing)
        frm.GetType.GetMethod(sHandler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm, {frm, If(e, EventArgs.Empty)})
    End Sub

    Private Shared Function Field(ByVal obj As Object, ByVal sName As String) As Object
        Dim t As Type = obj.GetType
        Do While t.GetField(sName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic) Is Nothing
            t = t.BaseType
        Loop
        Return t.GetField(sName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(obj)
    End Function

    ''' <summary>
    ''' Mono shows a file dialog as a form that holds its dialog in the field "owner".
    ''' </summary>
    Private Shared Function FileDialogOf(ByVal frm As Form) As Object
        Dim fi = frm.GetType.GetField("owner", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Return If(fi Is Nothing, Nothing, fi.GetValue(frm))
    End Function

    ''' <summary>
    ''' Once a form of type T shows, runs act on it and closes it; a failure in act is kept for
    ''' DialogFault, so that the modal loop always ends.
    ''' </summary>
    Private Sub OnDialog(Of T As Form)(ByVal act As Action(Of T))
        OnForm(Function(f) TypeOf f Is T, Sub(f) act(CType(f, T)))
    End Sub

    Private Sub OnForm(ByVal bMatch As Func(Of Form, Boolean), ByVal act As Action(Of Form))
        m_exDialog = New Exception("the dialog was not shown")
        Dim tm As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                Dim frm As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso bMatch(f))
                                If frm Is Nothing Then Exit Sub
                                tm.Stop()
                                m_exDialog = Nothing
                                Try
                                    act(frm)
                                Catch ex As Exception
                                    m_exDialog = ex
                                Finally
                                    frm.Close()
                                End Try
                            End Sub
        tm.Start()
    End Sub

    Private Sub DialogFault()
        If m_exDialog IsNot Nothing Then Throw New Exception("dialog check failed", m_exDialog)
    End Sub

    Private Shared Function LogText() As String
        Dim sLog As String = gl_sPathAllUserApplication & gl_sAppExeName & ".log"
        Return If(IO.File.Exists(sLog), IO.File.ReadAllText(sLog), "")
    End Function

    ''' <summary>
    ''' Pumps the messages (the worker threads hand their rows and chart over by Invoke) until
    ''' bDone holds, for at most 20 s.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal bDone As Func(Of Boolean))
        Dim sw As Stopwatch = Stopwatch.StartNew
        Do Until bDone() OrElse sw.ElapsedMilliseconds > 20000
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' Runs act with the README's opener stand-in (bin/opener/xdg-open) on PATH and returns the
    ''' lines that it logged, once there are iCount of them.
    ''' </summary>
    Private Shared Function Opened(ByVal iCount As Integer, ByVal act As Action) As String()
        Dim sOpener As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "bin", "opener"))
        Dim sLog As String = IO.Path.Combine(sOpener, "opener.log")
        Dim sOldPath As String = Environment.GetEnvironmentVariable("PATH")
        Dim iLogLength As Integer = If(IO.File.Exists(sLog), IO.File.ReadAllText(sLog).Length, 0)
        Dim asNew() As String = {}
        Environment.SetEnvironmentVariable("PATH", sOpener & IO.Path.PathSeparator & sOldPath)
        act()
        WaitFor(Function()
                    asNew = If(IO.File.Exists(sLog), IO.File.ReadAllText(sLog).Substring(iLogLength).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries), {})
                    Return asNew.Length >= iCount
                End Function)
        Environment.SetEnvironmentVariable("PATH", sOldPath)
        Return asNew
    End Function

    <Fact>
    Public Sub LicenceTabRefusesTheKey()
        Dim frm As frm_main = NewMainForm()
        Dim sSerial As String = "K" & Guid.NewGuid.ToString("N").Substring(0, 8)
        OnDialog(Of frm_licence)(Sub(dlg)
                                     Assert.True(dlg.lbl_version.Visible)
                                     Assert.Equal("DEMO VERSION", dlg.lbl_version.Text)
                                     dlg.TabControl2.SelectedTab = dlg.tab_licence
                                     dlg.txt_LicenceSerial1.Text = sSerial
                                     dlg.txt_LicenceSerial2.Text = "B"
                                     dlg.txt_LicenceSerial3.Text = "C"
                                     dlg.txt_LicenceName.Text = "Tester"
                                     dlg.cmd_serialno.PerformClick()
                                     Assert.Equal(Color.LightCoral, dlg.txt_LicenceSerial2.BackColor)
                                     Assert.Equal(Color.LightCoral, dlg.txt_LicenceName.BackColor)
                                     Assert.True(dlg.pic_wrongkey.Visible)
                                     Assert.Equal("DEMO", dlg.lbl_version.Text)
                                 End Sub)
        Run(frm, "LicenceToolStripMenuItem_Click")
        DialogFault()
        Assert.True(gl_bDemoVersion)
        Dim sLog As String = LogText()
        Assert.Contains("Wrong Key : " & sSerial & "-B-C", sLog)
        Assert.Contains("Wrong Name: Tester", sLog)
        Assert.Contains("AdvancedContent.crc", sLog)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub SerialStillHoldingAStarIsNotChecked()
        Dim dlg As New frm_licence
        Dim sSerial As String = "S" & Guid.NewGuid.ToString("N").Substring(0, 8)
        dlg.txt_LicenceSerial1.Text = sSerial
        dlg.txt_LicenceSerial2.Text = "*********"
        dlg.txt_LicenceSerial3.Text = "C"
        dlg.txt_LicenceName.Text = "Tester"
        Run(dlg, "cmd_serialno_Click")
        Assert.Equal(SystemColors.Window, dlg.txt_LicenceSerial1.BackColor)
        Assert.DoesNotContain(sSerial, LogText())
        dlg.txt_LicenceSerial2.Text = "B"
        Run(dlg, "cmd_serialno_Click")
        Assert.Equal(Color.LightCoral, dlg.txt_LicenceSerial1.BackColor)
        dlg.Dispose()
    End Sub

    ''' <summary>
    ''' OK writes the checked levels, the tray menu's dialog checks them again; "create error
    ''' log" leaves the folder and its zip on the Desktop.
    ''' </summary>
    <Fact>
    Public Sub ErrorHandlingLevelsAreSavedAndReadBack()
        Dim frm As frm_main = NewMainForm()
        Dim sIni As String = If(IO.File.Exists(gl_sIniFile), IO.File.ReadAllText(gl_sIniFile), "")
        Dim sZip As String = ""
        Dim asSettings() As String = Nothing
        OnDialog(Of frm_licence)(Sub(dlg)
                                     dlg.TabControl2.SelectedTab = dlg.Tab_Errorhandling
                                     For i As Integer = 1 To dlg.clb_eventlograte.Items.Count - 1
                                         dlg.clb_eventlograte.SetItemChecked(i, i = 1 OrElse i = 3)
                                     Next
                                     dlg.cmd_createErrorlog.PerformClick()
                                     asSettings = IO.Directory.GetFiles(gl_sPathAllUserApplication).Where(Function(f) f.EndsWith(".log") OrElse f.EndsWith(".ini")).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray
                                     sZip = Field(dlg, "dy_sErrorPath") & Field(dlg, "dy_sErrorPathSubDir") & ".zip"
                                     dlg.OK_Button.PerformClick()
                                 End Sub)
        Run(frm, "LicenceToolStripMenuItem_Click")
        DialogFault()
        Assert.Equal("0|1|3", clsFU.INIRead(gl_sIniFile, "Settings", "EventlogRateBit", ""))
        Assert.Equal("0|1|3", mod_globalvariable.norviZa.EventlogRateBit)
        Assert.True(IO.File.Exists(sZip))
        Assert.Equal(asSettings, IO.Directory.GetFiles(sZip.Substring(0, sZip.Length - 4)).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray)
        OnDialog(Of frm_licence)(Sub(dlg) Assert.Equal({0, 1, 3}, dlg.clb_eventlograte.CheckedIndices.Cast(Of Integer).ToArray))
        Run(frm, "cmnu_licence_Click")
        DialogFault()
        If sIni.Length > 0 Then IO.File.WriteAllText(gl_sIniFile, sIni) Else IO.File.Delete(gl_sIniFile)
        IO.Directory.Delete(sZip.Substring(0, sZip.Length - 4), True)
        IO.File.Delete(sZip)
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Send To saves the shortcut through the WScript.Shell stand-in; Renew starts
    ''' ContentRenew.exe /RENEW from the program folder, which calls RegAsm for the handler
    ''' (both calls are awaited, so that no RegAsm writes its log during later tests; the two
    ''' stand-ins append to one log at the same time, and one line may be lost).
    ''' </summary>
    <Fact>
    Public Sub OptionsTabSendsToAndRenews()
        Dim frm As frm_main = NewMainForm()
        Dim sLnk As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Windows", "SendTo", "AdvancedContent Welbetor.lnk")
        Dim sRoot As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "bin", "SystemRoot"))
        Dim sRegAsmLog As String = IO.Path.Combine(sRoot, "Microsoft.NET", "Framework", "v2.0.50727", "RegAsm.log")
        Dim sDll As String = gl_sPathApplication & "AdvancedContentExp.dll"
        Dim sOldRoot As String = Environment.GetEnvironmentVariable("SystemRoot")
        Environment.SetEnvironmentVariable("SystemRoot", sRoot)
        Dim iLogLength As Integer = If(IO.File.Exists(sRegAsmLog), IO.File.ReadAllText(sRegAsmLog).Length, 0)
        If IO.File.Exists(sLnk) Then IO.File.Delete(sLnk)
        OnDialog(Of frm_licence)(Sub(dlg)
                                     dlg.cmd_sendto.PerformClick()
                                     dlg.cmd_renew.PerformClick()
                                 End Sub)
        Run(frm, "cmnu_licence_Click")
        DialogFault()
        Assert.Equal("TargetPath=" & gl_sPathApplication & "AdvancedContent.exe", IO.File.ReadAllText(sLnk).Trim)
        For i As Integer = 1 To 50
            Dim sNew As String = If(IO.File.Exists(sRegAsmLog), IO.File.ReadAllText(sRegAsmLog).Substring(iLogLength), "")
            If sNew.Contains("/codebase " & sDll) AndAlso sNew.Contains("/unregister " & sDll) Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Environment.SetEnvironmentVariable("SystemRoot", sOldRoot)
        Assert.Contains(sDll, IO.File.ReadAllText(sRegAsmLog).Substring(iLogLength))
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub InfoDialogShowsTheInfoText()
        Dim frm As frm_main = NewMainForm()
        Dim asInfo() As String = IO.File.ReadAllLines(gl_sPathApplication & "AdvancedContent_info.txt")
        OnDialog(Of frm_info)(Sub(dlg)
                                  Assert.Contains(asInfo(0), dlg.rtx_info.Text)
                                  Assert.Contains(asInfo.Last(Function(s) s.Length > 0), dlg.rtx_info.Text)
                              End Sub)
        Run(frm, "InfoToolStripMenuItem_Click")
        DialogFault()
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub AboutBoxShowsMoreInfoAndDetails()
        Dim frm As frm_main = NewMainForm()
        OnDialog(Of AboutBox)(Sub(dlg)
                                  Assert.Contains("http://www.service.example/", dlg.txt_moreinfo.Text)
                                  Assert.True(dlg.cmd_details.Visible)
                                  dlg.cmd_details.PerformClick()
                                  Assert.Contains("mscorlib", dlg.txt_moreinfo.Text)
                              End Sub)
        Run(frm, "cmnu_about_Click")
        DialogFault()
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub ServiceDialogOpensWithTheFileName()
        Dim frm As frm_main = NewMainForm()
        gl_sFilename = "/data/run1.dev"
        Dim sShown As String = ""
        OnDialog(Of frm_pw)(Sub(dlg) sShown = dlg.txt_filename.Text)
        Run(frm, "WelbetorStripMenuItem_Click")
        DialogFault()
        Assert.Equal("/data/run1.dev", sShown)
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' The menu items copy path + name, name and path; the data list is one row per CRLF line;
    ''' a double-click copies the selected row.
    ''' </summary>
    <Fact>
    Public Sub ClipboardItemsAndRows()
        Dim frm As frm_main = NewMainForm()
        gl_sFilename = "/data/run1.dev"
        frm.lst_fileinfo.Items.AddRange({"File name:" & vbTab & "run1.dev", "DEMOVERSION", ""})
        Run(frm, "PathFilenameToolStripMenuItem_Click")
        Assert.Equal("/data/run1.dev", Clipboard.GetText)
        Run(frm, "FileNameToolStripMenuItem_Click")
        Assert.Equal("run1.dev", Clipboard.GetText)
        Run(frm, "PathToolStripMenuItem_Click")
        Assert.Equal("/data\", Clipboard.GetText)
        Run(frm, "CompleteDataToolStripMenuItem_Click")
        Assert.Equal("File name:" & vbTab & "run1.dev" & vbCrLf & "DEMOVERSION" & vbCrLf & vbCrLf, Clipboard.GetText)
        frm.lst_fileinfo.SelectedIndex = 1
        Run(frm, "lst_fileinfo_DoubleClick")
        Assert.Equal("DEMOVERSION", Clipboard.GetText)
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Pin (checked by CheckOnClick before Click) stops the auto-hide; unpinning starts it; the x
    ''' button hides and unpins.
    ''' </summary>
    <Fact>
    Public Sub PinStopsAutoHideAndTheXButtonUnpins()
        Dim frm As frm_main = NewMainForm()
        frm.PinToolStripMenuItem.Checked = True
        Run(frm, "PinToolStripMenuItem_Click")
        Assert.True(CBool(Field(frm, "gl_bLeaveAlwaysOnTop")))
        Assert.False(frm.tm_autohide.Enabled)
        frm.PinToolStripMenuItem.Checked = False
        Run(frm, "PinToolStripMenuItem_Click")
        Assert.False(CBool(Field(frm, "gl_bLeaveAlwaysOnTop")))
        Assert.True(frm.tm_autohide.Enabled)
        frm.tm_autohide.Enabled = False
        frm.PinToolStripMenuItem.Checked = True
        Run(frm, "PinToolStripMenuItem_Click")
        Run(frm, "mnu_exit_Click")
        Assert.False(frm.PinToolStripMenuItem.Checked)
        Assert.False(CBool(Field(frm, "gl_bLeaveAlwaysOnTop")))
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Only file drops are taken. A dropped file shows its rows (demo version) and the trend
    ''' chart of its first channel as the reader returns it (demo zeros included); the channel
    ''' list holds the file's channels, and picking one redraws the chart with its values. A
    ''' second file dropped after that is read and charted in turn; losing focus (twice) then
    ''' keeps its rows and loads nothing again.
    ''' </summary>
    <Fact>
    Public Sub DroppedFileShowsRowsChartAndChannelList()
        Dim frm As frm_main = NewMainForm()
        Dim sDev As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "sample.dev")
        Dim sDate() As String = Nothing, sTime() As String = Nothing, sTimeEasy() As String = Nothing, sTimeMsec() As String = Nothing
        Dim lstValues = New norviza.cls_data().cDXGetMeasDataEx(0, sDev, sDate, sTime, sTimeEasy, sTimeMsec)
        ' As LoadDialog does at the start: the form and its controls get their windows before any file.
        frm.Show() : frm.Hide()
        Dim eText As New DragEventArgs(New DataObject(DataFormats.Text, "x"), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
        Run(frm, "lst_fileinfo_DragEnter", eText)
        Assert.Equal(DragDropEffects.None, eText.Effect)
        Dim eFiles As New DragEventArgs(New DataObject(DataFormats.FileDrop, {sDev}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
        Run(frm, "lst_fileinfo_DragEnter", eFiles)
        Assert.Equal(DragDropEffects.Copy, eFiles.Effect)
        Run(frm, "lst_fileinfo_DragDrop", eFiles)
        WaitFor(Function() frm.lst_fileinfo.Items.Count > 0 AndAlso frm.cmb_channellist.Items.Count > 0 AndAlso gl_iStatus = 0)
        Assert.Equal({"File name:" & vbTab & "sample.dev", "DEMOVERSION", "DEMOVERSION", "DEMOVERSION", "", "PLEASE CHECK YOUR LICENSE NO!"}, frm.lst_fileinfo.Items.Cast(Of String).ToArray)
        Assert.Equal({"1", "2", "31"}, frm.cmb_channellist.Items.Cast(Of String).ToArray)
        Dim lY = Function() CType(Field(frm.cht_trend.Series("Series1").Points, "m_lY"), List(Of Double)).ToArray
        Assert.Equal(lstValues.Where(Function(r) r.ChannelIndex = 0).Select(Function(r) r.ValueMin).ToArray, lY())
        Assert.Contains(0.0, lY())
        frm.cmb_channellist.SelectedIndex = 1
        Assert.Equal(lstValues.Where(Function(r) r.Channel = 2).Select(Function(r) r.ValueMin).ToArray, lY())
        Dim sCds As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "sample.cds")
        lstValues = New norviza.cls_data().cCXGetMeasDataEx(0, sCds, sDate, sTime, sTimeEasy, sTimeMsec)
        Run(frm, "lst_fileinfo_DragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, {sCds}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None))
        WaitFor(Function() frm.lst_fileinfo.Items.Count > 0 AndAlso frm.cmb_channellist.Items.Count > 0 AndAlso gl_iStatus = 0)
        Dim asRows() As String = frm.lst_fileinfo.Items.Cast(Of String).ToArray
        Assert.Equal("File name:" & vbTab & "sample.cds", asRows(0))
        Assert.Equal(lstValues.Select(Function(r) r.Channel.ToString).Distinct.ToArray, frm.cmb_channellist.Items.Cast(Of String).ToArray)
        Assert.Equal(lstValues.Where(Function(r) r.ChannelIndex = 0).Select(Function(r) r.ValueMin).ToArray, lY())
        Run(frm, "frm_main_Deactivate")
        Run(frm, "frm_main_Deactivate")
        Assert.Equal(asRows, frm.lst_fileinfo.Items.Cast(Of String).ToArray)
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' The export adds ".PNL" to a name that does not end in PNL in any case. The file dialog
    ''' (All files) is answered with a full path; the exported file is then opened.
    ''' </summary>
    <Fact>
    Public Sub ExportNameGetsPnlUnlessItEndsInPnl()
        Dim frm As frm_main = NewMainForm()
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "pnl" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        gl_sFilename = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "sample.dsd")
        Dim asOpened() As String = Opened(2, Sub()
                                                 For Each sName As String In {"abc", "set.pNl"}
                                                     OnForm(Function(f) TypeOf FileDialogOf(f) Is SaveFileDialog, Sub(f)
                                                                                                                      Dim dlg As SaveFileDialog = FileDialogOf(f)
                                                                                                                      CType(Field(dlg, "fileTypeComboBox"), ComboBox).SelectedIndex = 1
                                                                                                                      CType(Field(dlg, "fileNameComboBox"), ComboBox).Text = IO.Path.Combine(sDir, sName)
                                                                                                                      CType(Field(dlg, "openSaveButton"), Button).PerformClick()
                                                                                                                  End Sub)
                                                     Run(frm, "ExportProjectConfigurationToolStripMenuItem_Click")
                                                     DialogFault()
                                                 Next
                                             End Sub)
        Assert.Equal({"abc.PNL", "set.pNl"}, IO.Directory.GetFiles(sDir).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray)
        Assert.Equal({IO.Path.Combine(sDir, "abc.PNL"), IO.Path.Combine(sDir, "set.pNl")}, asOpened)
        IO.Directory.Delete(sDir, True)
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Show opens the current file by its extension; so does printing it without a program
    ''' (its keystrokes take about 15 s).
    ''' </summary>
    <Fact>
    Public Sub ShowOpensTheCurrentFile()
        Dim frm As frm_main = NewMainForm()
        gl_sFilename = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "sample.dev")
        Assert.Equal({gl_sFilename}, Opened(1, Sub() Run(frm, "ShowToolStripMenuItem_Click")))
        Assert.Equal({gl_sFilename}, Opened(1, Sub() PrintDocument(gl_sFilename)))
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub FileOpenInTheDemoVersionShowsTheDemoRows()
        Dim frm As frm_main = NewMainForm()
        Run(frm, "OpenToolStripMenuItem_Click")
        Assert.Equal({"DEMOVERSION", "", "PLEASE CHECK YOUR LICENCE NO!"}, frm.lst_fileinfo.Items.Cast(Of String).ToArray)
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' A file name sent as WM_USER messages (&amp;H400), one character code a message and 0 at
    ''' the end, is opened like a dropped file.
    ''' </summary>
    <Fact>
    Public Sub FileNameSentAsWmUserMessagesIsOpened()
        Dim frm As frm_main = NewMainForm()
        Dim sCds As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "sample.cds")
        Dim miWndProc = GetType(frm_main).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        frm.Show() : frm.Hide()
        For Each c As Char In sCds & ChrW(0)
            miWndProc.Invoke(frm, {Message.Create(frm.Handle, &H400, IntPtr.Zero, New IntPtr(AscW(c)))})
        Next
        WaitFor(Function() frm.lst_fileinfo.Items.Count > 0 AndAlso frm.cmb_channellist.Items.Count > 0 AndAlso gl_iStatus = 0)
        Assert.Equal(sCds, gl_sFilename)
        Assert.Equal("File name:" & vbTab & "sample.cds", frm.lst_fileinfo.Items(0))
        frm.Dispose()
    End Sub

End Class
