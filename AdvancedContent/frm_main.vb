' Reads measurement data files, lists their header details and draws a trend line for one channel
' of their values. A file can come from the open dialog, drag-and-drop, the command line or a
' window message, and each of these goes through fkt_ReadAllFileInformations. That method restarts
' two background threads. The data worker collects the detail lines in a ListBox that is never
' shown and hands them to the UI thread. The chart worker loads the values and marshals the chart
' build onto the UI thread. Both share dy_sChartData, gl_iChannelno, gl_bShowChartAbbruch and
' gl_iStatus, and the channel combo box redraws from values already loaded.
Option Explicit On
Imports System.ComponentModel
Imports System.Threading
Imports System.Text
Imports System.IO
Imports norviza
Imports yadvlic

Public Class frm_main
#Region "Constructors"
    Public m_ThreadList As New ArrayList
    ''' <summary>
    ''' Chart worker, set by StartStoppChart and cleared only by its stop branch. It stays set after
    ''' the worker ends on its own, so the next StartStoppChart call stops rather than starts.
    ''' </summary>
    Private m_GraphThread As System.Threading.Thread
    ''' <summary>
    ''' Data worker, handled the same way by StartStoppData: the field is cleared only by the stop
    ''' branch, never when sub_ReadAllFileInformations returns.
    ''' </summary>
    Private m_DataThread As System.Threading.Thread
    ''' <summary>
    ''' File name the chart worker takes from its start argument in ShowChart; it is written on the
    ''' worker thread.
    ''' </summary>
    Private new_sFilename As String
    ''' <summary>
    ''' File and channel for the chart. fkt_ReadAllFileInformations sets the file and resets
    ''' iChannelNo to 0, and Sub_ShowChart or Sub_ChangeChart store a nonzero channel pick back into
    ''' iChannelNo. ShowChart gets a boxed copy of this structure, but Sub_ShowChart and
    ''' Sub_ChangeChart read this field itself.
    ''' </summary>
    Dim dy_sChartData As structChartData
    ''' <summary>
    ''' Distinct channel numbers, as text, in the order they first occur in
    ''' gl_ListMeasurementValueFile. They fill the combo box, and a combo selection must match one
    ''' of them before the chart is redrawn.
    ''' </summary>
    Dim gl_sbChannelNoList As New List(Of String)

    Dim i As Integer
    ''' <summary>
    ''' Channel number picked in the combo box. 0 means no pick, and the chart then uses the channel
    ''' index in dy_sChartData.iChannelNo. It is reset to 0 for every new file and when the open
    ''' dialog starts.
    ''' </summary>
    Dim gl_iChannelno As Integer = 0
    ''' <summary>
    ''' Pin state from the Pin menu item. While True, the form is not moved when a file loads or the
    ''' list resizes, the auto-hide timer is off, and losing focus neither hides the form nor exits.
    ''' </summary>
    Private gl_bLeaveAlwaysOnTop As Boolean = False
#End Region

#Region "Friend and private declarations"
    ''' <summary>
    ''' WndProc feeds this the LParam of each &amp;H400 message, and SB_StringOK passes the Result
    ''' of its StringOK event to fkt_ReadAllFileInformations.
    ''' </summary>
    Private WithEvents BS As New BuildString

    ''' <summary>
    ''' Primary screen size in pixels, read again before each placement so the form can be kept
    ''' above the bottom edge.
    ''' </summary>
    Private intX As Integer
    Private intY As Integer

    ''' <summary>
    ''' Screen width and height divided by 1152 and 864. For a 1920 x 1080 screen, Xratio is about
    ''' 1.667 and Yratio is 1.25.
    ''' </summary>
    Private Xratio As Single
    Private Yratio As Single

    ''' <summary>
    ''' Tooltip on lst_fileinfo that shows the full text of the hovered line. LastIndex holds the
    ''' line it was last set for, with -1 meaning none yet.
    ''' </summary>
    Dim ttp As New ToolTip
    Private LastIndex As Integer = -1

    ''' <summary>
    ''' Mouse position inside the pressed control at mouse down. OnMouseMove subtracts it from the
    ''' screen cursor position to move the form.
    ''' </summary>
    Private CurrentPosition As New Point
    ''' <summary>
    ''' Button held since the last mouse down, reset to None on mouse up; only Left moves the form.
    ''' </summary>
    Private MouseButton As New MouseButtons

    ''' <summary>
    ''' Start argument of the chart worker. A file name of four characters or fewer means there is
    ''' nothing to load.
    ''' </summary>
    Private Structure structChartData
        Dim sFilename As String
        Dim iChannelNo As Integer
    End Structure

#End Region

#Region "frm_main Private events"

    Private Sub frm_main_Activated(sender As Object, e As EventArgs) Handles Me.Activated

    End Sub

    ''' <summary>
    ''' Losing focus stops the worker threads that are still set and hides the form unless it
    ''' is pinned. For a command-line start with no dialog open, the application exits instead.
    ''' AppStatus.Config is True around dialogs so their focus change only hides the form.
    ''' </summary>
    Private Sub frm_main_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
10:         Dim s_Msg As New System.Text.StringBuilder
20:         s_Msg.Append("frm_main.frm_main_Deactivate").AppendLine()
30:         s_Msg.Append(gl_sFilename).AppendLine()
40:
        ' Each thread is stopped only when its field is set. The "" argument would appear only in
        ' the status text of the start branch, which is not taken here. gl_iStatus goes back to 0
        ' so combo selections can redraw again, even if an aborted chart worker never reset it.
        Try
50:             If m_GraphThread IsNot Nothing Then Call StartStoppChart("")
60:             If m_DataThread IsNot Nothing Then Call StartStoppData("")
70:             gl_iStatus = 0
80:             If gl_bLeaveAlwaysOnTop = False Then
90:                 If AppStatus.StartFromCommand And AppStatus.Config = False Then
100:                    NotifyIcon1.Visible = False
110:                    Application.Exit()
120:
                Else
130:                    Me.Hide()
140:
                End If
150:
            End If
160:
        Catch ex As Exception
170:            s_Msg.Append("Error line: " & Err.Erl).AppendLine()
180:            s_Msg.Append(ex.ToString).AppendLine()
190:            clsLog.Eventlog(s_Msg, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
200:
        End Try
    End Sub

    ''' <summary>
    ''' Hides the tray icon on close for a command-line start; other starts leave the icon as it is.
    ''' </summary>
    Private Sub frm_main_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
10:         Dim s_Msg As New System.Text.StringBuilder
20:         s_Msg.Append("frm_main.frm_main_FormClosed").AppendLine()
30:         s_Msg.Append(gl_sFilename).AppendLine()
40:
        Try
50:             If AppStatus.StartFromCommand Then
60:                 NotifyIcon1.Visible = False
70:
            End If
80:
        Catch ex As Exception
90:             s_Msg.Append("Error line: " & Err.Erl).AppendLine()
100:            s_Msg.Append(ex.ToString).AppendLine()
110:            clsLog.Eventlog(s_Msg, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
120:
        End Try
    End Sub

    ''' <summary>
    ''' Runs fkt_MainRead first, then the command line. When ProcessCommandArgs returns False and
    ''' CheckInstanceOfApp returns True for a start not from the command line, the program exits. A
    ''' source file name longer than four characters that passes the check in clsFU is loaded at
    ''' once; otherwise tm_autohide starts, so the window hides at its first tick. A requested info
    ''' form or about box also starts the timer.
    ''' </summary>
    Private Sub frm_main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
10:         Dim s_Msg As New System.Text.StringBuilder
20:         s_Msg.Append("frm_main.frm_main_Load").AppendLine()
30:
        ' txtStatus is visible only in debug mode, the same condition AddStatus uses to write to
        ' it. The export menu entry stays hidden until sub_ReadAllFileInformations reads a DSE or
        ' DSD file.
        Try
40:             fkt_MainRead()
50:             If ProcessCommandArgs(System.Environment.GetCommandLineArgs()) Then
            Else
60:                 If CheckInstanceOfApp() And AppStatus.StartFromCommand = False Then
70:                     NotifyIcon1.Visible = False
80:                     Application.Exit()
90:
                End If
100:
            End If
110:            dy_sChartData.sFilename = ""
120:            dy_sChartData.iChannelNo = 0
130:            txtStatus.Visible = mod_globalvariable.gl_bDebug
140:            WelbetorStripMenuItem.Visible = gl_bLicenceWelbetorOnly
150:            ExportProjectConfigurationToolStripMenuItem.Visible = False
160:            pic_logo.Visible = True
170:            NotifyIcon1.Visible = True
180:            If gl_sCommandSourceFile.Length > 4 Then
190:                s_Msg.Append(gl_sCommandSourceFile).AppendLine()
200:                If clsFU.IsValidWelbetorFile(gl_sCommandSourceFile) Then
210:                    fkt_ReadAllFileInformations(gl_sCommandSourceFile)
220:
                Else
230:                    tm_autohide.Enabled = True
240:
                End If
250:
            Else
260:                tm_autohide.Enabled = True
270:
            End If
280:            If AppStatus.ShowInfoForm Then
290:                Call ShowInfoForm()
300:                tm_autohide.Enabled = True
310:
            End If
312:            If AppStatus.ShowAbout Then
314:                Call cmnu_about_Click(Me, EventArgs.Empty)
316:                tm_autohide.Enabled = True
318:
            End If
320:
        Catch ex As Exception
330:            s_Msg.Append("Error line: " & Err.Erl).AppendLine()
340:            s_Msg.Append(ex.ToString).AppendLine()
350:            clsLog.Eventlog(s_Msg, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
360:
        End Try
    End Sub

    ''' <summary>
    ''' Works on the default instance, so it can be called without a reference to the form. Showing
    ''' it once at zero size creates its window and runs Load. The list is cleared, and the form is
    ''' hidden and given its working size of 220 by 300 pixels.
    ''' </summary>
    Public Shared Sub LoadDialog()
10:
        Try
20:             My.Forms.frm_main.Width = 0
24:             My.Forms.frm_main.Height = 0
30:             My.Forms.frm_main.Show()
40:             My.Forms.frm_main.lst_fileinfo.Items.Clear()
50:             My.Forms.frm_main.Hide()
60:             My.Forms.frm_main.Width = 220
64:             My.Forms.frm_main.Height = 300
70:
        Catch ex As Exception
80:             dy_sErrorMessage = "Error line: " & Err.Erl
90:             clsLog.Eventlog("AdvancedContent.frm_main.LoadDialog", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
100:
        End Try
    End Sub

    ''' <summary>
    ''' Treats Result as a file path and loads it like any other file. fkt_ReadAllFileInformations
    ''' takes it ByRef but does not assign to it.
    ''' </summary>
    Private Sub SB_StringOK(ByVal Result As String) Handles BS.StringOK
        fkt_ReadAllFileInformations(Result)
    End Sub

    ''' <summary>
    ''' Message &amp;H400, the first value of the range Windows sets aside for application-defined
    ''' messages (WM_USER), is not passed to the base class. Its LParam goes to BS.AddChar instead,
    ''' and all other messages take the normal path. An exception here is logged and not thrown back
    ''' into the message loop.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
10:
        Try
20:             Select Case m.Msg
                Case &H400
30:                     BS.AddChar(m.LParam)
40:
                Case Else
50:                     MyBase.WndProc(m)
60:
            End Select
70:
        Catch ex As Exception
80:             dy_sErrorMessage = "Error line: " & Err.Erl
90:             clsLog.Eventlog("AdvancedContent.frm_main.WndProc", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
100:
        End Try
    End Sub

    ''' <summary>
    ''' Common entry for files from the dialog, drag-and-drop, the user message and the command
    ''' line. It resets the channel index and the picked channel to 0, stops the threads still
    ''' set from the previous file and starts both again, data, then chart. Always returns True,
    ''' even after a logged error.
    ''' </summary>
    Private Function fkt_ReadAllFileInformations(ByRef sFileName As String) As Boolean
10:         Dim s_Output As New System.Text.StringBuilder
20:         s_Output.Append("frm_main.fkt_ReadAllFileInformations").AppendLine()
30:         s_Output.Append(sFileName).AppendLine()
40:
        ' gl_sFilename changes before the threads restart. Update repaints the logo at once, and
        ' it stays visible until Sub_ShowChart finishes a chart. The form is then placed 50 pixels
        ' right of the cursor and moved up if its current height would cross the bottom of the
        ' primary screen. With a 1080-pixel screen, a height of 300 and a cursor Y of 900, 900 +
        ' 300 > 1080, so Y becomes 1080 - 300 - 10 = 770. A pinned form is not moved.
        Try
50:             gl_sFilename = sFileName
60:             pic_logo.Visible = True
70:             pic_logo.Update()

80:             dy_sChartData.sFilename = sFileName
90:             dy_sChartData.iChannelNo = 0
95:             gl_iChannelno = 0
100:            If m_DataThread IsNot Nothing Then Call StartStoppData()
105:            Call StartStoppData()
110:            If m_GraphThread IsNot Nothing Then Call StartStoppChart()
115:            Call StartStoppChart()

120:            intX = Screen.PrimaryScreen.Bounds.Width
130:            intY = Screen.PrimaryScreen.Bounds.Height

140:            Xratio = CSng(intX / 1152)
150:            Yratio = CSng(intY / 864)

160:            Dim s_Pos As System.Drawing.Point = Cursor.Position
170:            If s_Pos.Y + Me.Height > intY Then
180:                s_Pos.Y = intY - Me.Height - 10
190:
            End If
200:            If gl_bLeaveAlwaysOnTop = False Then
210:                Me.Location = New Point(s_Pos.X + 50, s_Pos.Y)
220:
            End If
230:            Me.Show()
240:

        Catch ex As Exception
250:            s_Output.Append("Error line: " & Err.Erl).AppendLine()
260:            s_Output.Append(ex.ToString).AppendLine()
270:            clsLog.Eventlog(s_Output, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
280:

        End Try
290:        Return True
    End Function

    ''' <summary>
    ''' Toggles the data worker. With no thread set, it clears txtStatus and lst_fileinfo, clears
    ''' gl_bShowChartAbbruch and starts sub_ReadAllFileInformations as a below-normal background
    ''' thread. It starts only if dy_sChartData.sFilename has more than four characters: "a.dev"
    ''' starts, "a.gd" does not. With a thread set, it stops it, so one call never does both. The
    ''' argument only feeds the status text. Returns False only after a logged exception.
    ''' </summary>
    Private Function StartStoppData(Optional ByVal dy_sFilename As String = "") As Boolean
10:         Dim s_Output As New System.Text.StringBuilder
20:         s_Output.Append("frm_main.StartStoppData").AppendLine()
30:
        Try
40:             If m_DataThread Is Nothing Then
50:                 If dy_sChartData.sFilename.Length > 4 Then
60:                     txtStatus.Clear()
70:                     With lst_fileinfo
90:                         .Items.Clear()
120:
                    End With
180:                    gl_bShowChartAbbruch = False
190:                    AddStatus("Starting thread1:" & dy_sFilename)
200:                    AddStatus("Starting thread2:" & dy_sChartData.sFilename)
210:                    m_DataThread = New System.Threading.Thread(AddressOf sub_ReadAllFileInformations)
220:                    m_DataThread.Priority = ThreadPriority.BelowNormal
230:                    m_DataThread.IsBackground = True
240:                    m_DataThread.Start()
250:                    AddStatus("Thread StartStoppData started")
260:
                End If
270:
            Else
                ' The data worker does not check gl_bShowChartAbbruch, so Abort is its only stop.
                ' The field is cleared after a fixed 500 ms wait, whether or not the thread has
                ' ended by then.
                AddStatus("Stopping thread StartStoppData")
300:                m_DataThread.Abort()
310:                Wait(500)
320:                m_DataThread = Nothing
330:                AddStatus("Thread StartStoppData stopped")
340:
            End If
350:            Return True
        Catch ex As Exception
370:            s_Output.Append("Error line: " & Err.Erl).AppendLine()
380:            s_Output.Append(ex.ToString).AppendLine()
390:            clsLog.Eventlog(s_Output, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
400:            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the data worker and collects its lines in a ListBox that is never shown, then hands
    ''' them to AddListBoxData for the UI thread. The upper-cased extension picks the norviZa
    ''' reader, which is given that ListBox. Its result is cast to a two-dimensional string table in
    ''' gl_sFileInfo, from which the channel count, valid data count and serial number are taken.
    ''' Demo mode and a missing file give fixed notice lines instead. With the licence flag set, the
    ''' PC time zone details are added, and an exception adds its own text to the list.
    ''' </summary>
    Private Sub sub_ReadAllFileInformations()
10:         Dim s_Output As New System.Text.StringBuilder
20:         s_Output.Append("frm_main.sub_ReadAllFileInformations").AppendLine()
30:         Dim sFilename As String = ""
40:         Dim sFile As String = ""
50:         Dim s_Listbox As New ListBox
60:
        ' The export entry starts hidden for each file and is shown below only for DSE and DSD,
        ' the only kinds ExportProjectConfigurationToolStripMenuItem_Click accepts.
        Try
70:             ExportProjectConfigurationToolStripMenuItem.Visible = False
80:             gl_iChannelno = 0
90:             sFilename = dy_sChartData.sFilename
100:            sFile = clsFU.GetFileNameOnly(sFilename, True)
110:            If gl_bDemoVersion Then
120:                With s_Listbox
                    ' In demo mode no file is read; the list holds only the name and a licence
                    ' notice.
                    .Items.Clear()
130:                    .Items.Add("File name:" & vbTab & sFile)
140:                    .Items.Add("DEMOVERSION")
150:                    .Items.Add("DEMOVERSION")
160:                    .Items.Add("DEMOVERSION")
170:                    .Items.Add("")
180:                    .Items.Add("PLEASE CHECK YOUR LICENSE NO!")
190:
                End With
            Else
200:                s_Output.Append(sFilename).AppendLine()
210:                If clsFU.FileExists(sFilename) Then
220:                    gl_sFileExt = clsFU.GetFileExtension(sFilename)
230:                    s_Output.Append("gl_sFileExt:" & gl_sFileExt.ToUpper).AppendLine()
240:                    Select Case gl_sFileExt.ToUpper
                        Case "DEV", "DDS"
                            gl_sFileInfo = CType(norviZa.cfkt_ReadDXFileInfo(sFilename, s_Listbox), String(,))
250:
                        Case "DAE", "DAD"
                            gl_sFileInfo = CType(norviZa.cfkt_ReadDXADVFileInfo(sFilename, s_Listbox), String(,))
260:
                        ' DSE and DSD use the same reader as DAE and DAD, but only they show the
                        ' export entry.
                        Case "DSE", "DSD"
                            gl_sFileInfo = CType(norviZa.cfkt_ReadDXADVFileInfo(sFilename, s_Listbox), String(,))
270:                            ExportProjectConfigurationToolStripMenuItem.Visible = True
280:
                        Case "DBD", "DBE"
                            gl_sFileInfo = CType(norviZa.cfkt_ReadDXPFileInfo(sFilename, s_Listbox), String(,))
290:
                        Case "MXD", "MXS", "MXC"
                            gl_sFileInfo = CType(norviZa.cfkt_ReadMXFileInfo(sFilename, s_Listbox), String(,))
300:
                        Case "CEV", "CDS"
                            gl_sFileInfo = CType(norviZa.cfkt_ReadCXFileInfo(sFilename, s_Listbox), String(,))
310:
                        Case "WDF"
                            gl_sFileInfo = CType(norviZa.cfkt_ReadDL850FileInfo(sFilename, s_Listbox), String(,))
320:
                        Case "GEV", "GDS", "GSE", "GSD"
                            gl_sFileInfo = CType(norviZa.cfkt_ReadGXFileInfo(sFilename, s_Listbox), String(,))
330:
                        ' An extension not listed leaves gl_sFileInfo as an earlier file set it,
                        ' so the loop below reads those rows again, and the list gets only the
                        ' file name line.
                        Case Else
340:
                    End Select
350:                    s_Listbox.Items.Insert(0, "File name:" & vbTab & sFile)
360:
370:                    For i As Integer = 0 To CInt(gl_sFileInfo.Length / 2 - 1)
380:                        Select Case gl_sFileInfo(i, 0)
                            ' Length counts every cell, so half of it is the row count of a
                            ' two-column table: 8 rows give a Length of 16, and i runs from 0 to
                            ' 7. Only these three keys are read and the rest are skipped. CInt or
                            ' CLng on a value that is not a number throws and ends in the catch
                            ' block.
                            Case "lMeasChannelCount"
                                gl_iChannelCount = CInt(gl_sFileInfo(i, 1))
390:
                            Case "lValidDataCount"
                                gl_lDataCount = CLng(gl_sFileInfo(i, 1))
400:
                            Case "sSerialNo"
                                ' gl_sSerialNo becomes the default export file name in
                                ' ExportProjectConfigurationToolStripMenuItem_Click.
                                gl_sSerialNo = gl_sFileInfo(i, 1)
410:
                            Case Else
420:
                        End Select
                    Next
450:
                Else
460:                    With s_Listbox
                        ' A missing file gives two lines, the notice and the path. StartStoppChart
                        ' checks only the name length, so the chart worker still starts for it.
                        .Items.Clear()
470:                        .Items.Add("File does not exist")
480:                        .Items.Add(sFilename)
490:
                    End With
                End If
500:                If gl_bLicenceWelbetorOnly Then
510:                    norviZa.GetPCTimeZoneDetails(gl_dtPCCurrentUTC, gl_iPCCurrentOffset, gl_dtPCCurrentTimeZone, gl_bPCIsDaylightSavingTimeActive, gl_sPCCurTimeZoneName, gl_dtDaylightStart, gl_dtDaylightEnd, gl_iDaylightDelta, gl_bPCDaylightSavingTimeIsSet)
520:                    s_Listbox.Items.Add("-------------------------")
530:                    s_Listbox.Items.Add("PC Current Timezone:" & gl_sPCCurTimeZoneName)
540:                    s_Listbox.Items.Add("PC Current TimeZone:" & gl_dtPCCurrentTimeZone.DaylightName.ToString)
550:                    s_Listbox.Items.Add("PC Current UTC:" & gl_dtPCCurrentUTC.ToString)
560:                    s_Listbox.Items.Add("PC CurrentOffset:" & gl_iPCCurrentOffset.ToString)
570:                    s_Listbox.Items.Add("PC Daylight is set:" & gl_bPCDaylightSavingTimeIsSet)
580:                    s_Listbox.Items.Add("PC Is DaylightSaving Time:" & gl_bPCIsDaylightSavingTimeActive)
590:                    s_Listbox.Items.Add("PC Is Daylight Start:" & gl_dtDaylightStart)
600:                    s_Listbox.Items.Add("PC Is Daylight End:" & gl_dtDaylightEnd)
610:                    s_Listbox.Items.Add("PC Is Daylight Delta:" & gl_iDaylightDelta)
620:
                End If
630:
            End If
640:            Call AddListBoxData(s_Listbox)
650:
        Catch ex As Exception
660:            s_Output.Append("Error line: " & Err.Erl).AppendLine()
670:            s_Output.Append(ex.ToString).AppendLine()
680:            clsLog.Eventlog(s_Output, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
690:            s_Listbox.Items.Add("Error line: " & Err.Erl)
700:            s_Listbox.Items.Add(ex.ToString)
710:            Call AddListBoxData(s_Listbox)
720:
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after the lines are added. The height is 13 pixels per line plus 10
    ''' plus the list's top offset: 12 lines with lst_fileinfo.Top at 40 give 12 * 13 + 10 + 40 =
    ''' 206. An unpinned form keeps its X position but moves up when it would cross the bottom of
    ''' the primary screen, using the same rule as fkt_ReadAllFileInformations. The list then takes
    ''' focus. No value is assigned to the result, so it returns the default 0.
    ''' </summary>
    Private Function fkt_updateFrmMainPanel() As Integer
10:         Dim s_Output As New System.Text.StringBuilder
20:         s_Output.Append("frm_main.fkt_updateFrmMainPanel").AppendLine()
30:         Dim sFileName As String = ""
40:         Dim sFile As String = ""
50:
        Try
60:             Panel1.AutoScroll = True
70:             Panel1.Refresh()
80:             Me.Height = lst_fileinfo.Items.Count * 13 + 10 + lst_fileinfo.Top
90:             If gl_bLeaveAlwaysOnTop = False Then
100:                intX = Screen.PrimaryScreen.Bounds.Width
110:                intY = Screen.PrimaryScreen.Bounds.Height
120:                Xratio = CSng(intX / 1152)
130:                Yratio = CSng(intY / 864)
140:                Dim s_Pos As System.Drawing.Point = Me.Location
150:                If s_Pos.Y + Me.Height > intY Then
160:                    s_Pos.Y = intY - Me.Height - 10
170:
                End If
180:                Me.Location = New Point(s_Pos.X, s_Pos.Y)
190:

            End If

200:            Me.Show()
210:            lst_fileinfo.Focus()
220:
        Catch ex As Exception
230:            s_Output.Append("Error line: " & Err.Erl).AppendLine()
240:            s_Output.Append(ex.ToString).AppendLine()
250:            clsLog.Eventlog(s_Output, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
260:
        End Try
    End Function
#End Region

#Region "Start Stop events"
    ''' <summary>
    ''' Toggles the chart worker the way StartStoppData toggles the data worker, with the same rule
    ''' of more than four characters in dy_sChartData.sFilename. Starting empties cmb_channellist,
    ''' clears gl_bShowChartAbbruch and passes dy_sChartData to ShowChart. Stopping first sets
    ''' gl_bShowChartAbbruch to True, which ShowChart and Sub_ShowChart check between steps. It then
    ''' aborts the thread, waits 500 ms and clears the field.
    ''' </summary>
    Private Function StartStoppChart(Optional ByVal dy_sFilename As String = "") As Boolean
10:         Dim s_Output As New System.Text.StringBuilder
20:         s_Output.Append("frm_main.StartStoppChart").AppendLine()
30:
        Try
40:             If m_GraphThread Is Nothing Then
50:                 If dy_sChartData.sFilename.Length > 4 Then
60:                     txtStatus.Clear()
70:                     With cmb_channellist
80:                         .ResetText()
90:                         .Items.Clear()
100:                        .IntegralHeight = False
110:                        .IntegralHeight = True
120:
                    End With
180:                    gl_bShowChartAbbruch = False
190:                    AddStatus("Starting thread1:" & dy_sFilename)
200:                    AddStatus("Starting thread2:" & dy_sChartData.sFilename)
210:                    m_GraphThread = New System.Threading.Thread(AddressOf ShowChart)
220:                    m_GraphThread.Priority = ThreadPriority.BelowNormal
230:                    m_GraphThread.IsBackground = True
240:                    m_GraphThread.Start(dy_sChartData)
250:                    AddStatus("Thread started")
260:
                End If
270:
            Else
280:                AddStatus("Stopping thread")
290:                gl_bShowChartAbbruch = True
300:                m_GraphThread.Abort()
310:                Wait(500)
320:                m_GraphThread = Nothing
330:                AddStatus("Thread stopped")
340:
            End If
350:            Return True
        Catch ex As Exception
370:            s_Output.Append("Error line: " & Err.Erl).AppendLine()
380:            s_Output.Append(ex.ToString).AppendLine()
390:            clsLog.Eventlog(s_Output, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
400:            Return False
        End Try
    End Function
#End Region

#Region "Create Chart events"
    ''' <summary>
    ''' Entry point of the chart worker. gl_iStatus is 1 while it runs, which makes
    ''' cmb_channellist_SelectedIndexChanged ignore any selection change while the combo box is
    ''' refilled. It returns to 0 when Sub_ShowChart returns, and an abort skips that reset.
    ''' sChartData is read late-bound as the boxed structChartData. The old and new file names
    ''' passed on are the same value.
    ''' </summary>
    Private Sub ShowChart(ByVal sChartData As Object)
        gl_iStatus = 1
        new_sFilename = sChartData.sFilename
        Dim old_sFilename As String = new_sFilename
        ' A stop requested before any work ends the worker at once.
        If gl_bShowChartAbbruch = True Then
            m_GraphThread.Abort()
        Else
            Call Sub_ShowChart(old_sFilename, new_sFilename) : gl_iStatus = 0
        End If
    End Sub

    ''' <summary>
    ''' Same signature as Sub_ShowChart, used to call it again on the UI thread.
    ''' </summary>
    Private Delegate Sub Sub_ShowChartDelegate(ByVal old_sFilename As String, ByVal new_sFilename As String)

    ''' <summary>
    ''' Does all of its work on the UI thread. Called from the worker, it Invokes itself with the
    ''' same arguments and returns, so the worker waits while the file is read and the chart is
    ''' drawn. All values of the file go into gl_ListMeasurementValueFile, one channel is picked,
    ''' and its ValueMin values are bound to the sDateTime texts as a line. On a first view it also
    ''' fills the channel combo box. new_sFilename is used if longer than four characters, otherwise
    ''' dy_sChartData.sFilename.
    ''' </summary>
    Private Sub Sub_ShowChart(ByVal old_sFilename As String, ByVal new_sFilename As String)
10:         Dim s_Output As New System.Text.StringBuilder
20:         s_Output.Append("frm_main.Sub_ShowChart").AppendLine()
30:         s_Output.Append("old_sFilename:" & old_sFilename).AppendLine()
40:         s_Output.Append("new_sFilename:" & new_sFilename).AppendLine()
50:
        Try
70:             If Me.InvokeRequired Then
80:                 Dim s_Myargs(1) As Object
                s_Myargs(0) = old_sFilename
                s_Myargs(1) = new_sFilename
90:
100:                Dim s_MyDelegate As New Sub_ShowChartDelegate(AddressOf Sub_ShowChart)
110:                Me.Invoke(s_MyDelegate, s_Myargs)
120:                Return
            End If
140:            AddStatus("read data: " & gl_sFilename)
150:
160:            Dim FileName As String = new_sFilename
170:            If FileName.Length > 4 Then
            Else
180:                FileName = dy_sChartData.sFilename
190:
            End If
200:            AddStatus("read data " & FileName)
210:            s_Output.Append("read data " & FileName).AppendLine()
220:            gl_sFileExt = clsFU.GetFileExtension(FileName)
230:            gl_ListMeasurementValueFile.Clear()
240:            Select Case UCase(gl_sFileExt)
                Case "DEV", "DDS"
                    gl_ListMeasurementValueFile = norviZa.cDXGetMeasDataEx(0, FileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec)
250:
                Case "DSE", "DSD", "DAE", "DAD"
                    gl_ListMeasurementValueFile = norviZa.cDXADVGetMeasDataEx(0, FileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec)
260:
                ' DBD and DBE load no values here, and neither do the extensions under Case Else,
                ' WDF among them. The list stays empty after the Clear above, so no chart is drawn
                ' and the logo stays visible, while the data worker still lists their details.
                Case "DBD", "DBE"
270:
                Case "MXD", "MXS", "MXC"
                    gl_ListMeasurementValueFile = norviZa.cMXGetMeasDataEx(0, FileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec)
280:
                Case "CEV", "CDS"
                    gl_ListMeasurementValueFile = norviZa.cCXGetMeasDataEx(0, FileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec)
290:
                Case "GDS", "GEV", "GSE", "GSD"
                    gl_ListMeasurementValueFile = norviZa.cGXGetMeasDataEx(0, FileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec)
300:
                Case Else
310:
            End Select
320:            If gl_bShowChartAbbruch = True Then
330:                m_GraphThread.Abort()
340:                Return
            End If
360:            If gl_ListMeasurementValueFile.Count > 0 Then
370:                Dim lList As New List(Of cls_ListMeasurementValues)
380:                Dim iChannelIndex As Integer = 0
390:
400:
410:                Dim arydy_MeasData() As Double
                ' With no combo pick, the channel is the index stored in dy_sChartData.iChannelNo,
                ' which is 0 after a new file. With a pick, every value whose Channel equals that
                ' number is plotted: a pick of 3 takes every entry with Channel = 3, and
                ' ChannelIndex comes from the first match. A pick with no values is logged, and
                ' the method returns with the logo still shown.
                Dim arydy_sMeasTime() As String
420:                If gl_iChannelno = 0 Then
430:                    iChannelIndex = dy_sChartData.iChannelNo
440:                    lList = gl_ListMeasurementValueFile.FindAll(Function(y) y.ChannelIndex = iChannelIndex)
450:
                Else
460:                    dy_sChartData.iChannelNo = gl_iChannelno
470:                    lList = gl_ListMeasurementValueFile.FindAll(Function(y) y.Channel = gl_iChannelno)
480:                    If lList.Count = 0 Then
490:                        s_Output.Append("gl_iChannelno:" & gl_iChannelno.ToString).AppendLine()
500:                        clsLog.Eventlog(s_Output, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
510:                        AddStatus("gl_iChannelno:" & gl_iChannelno.ToString)
520:                        Return
                    End If
540:                    iChannelIndex = lList.Item(0).ChannelIndex
550:
                End If
560:                AddStatus("ChannelIndex:" & iChannelIndex.ToString)
570:                s_Output.Append("ChannelIndex:" & iChannelIndex.ToString).AppendLine()
580:                arydy_MeasData = (From Item As cls_ListMeasurementValues In lList Select Item.ValueMin).ToArray()
590:                arydy_sMeasTime = (From Item As cls_ListMeasurementValues In lList Select Item.sDateTime).ToArray()
600:                If gl_bShowChartAbbruch = True Then
610:                    m_GraphThread.Abort()
620:                    Return
                End If

640:                AddStatus("create chart")
650:                s_Output.Append("create chart").AppendLine()
660:                With cht_trend
670:                    .ChartAreas.Clear()
680:                    .Series.Clear()
690:                    Dim cta As New System.Windows.Forms.DataVisualization.Charting.ChartArea()
700:                    .ChartAreas.Add(cta)  '(case sensitive)
                    'With the Chart object you can now add a chart
710:                    Dim cseries As New System.Windows.Forms.DataVisualization.Charting.Series()
720:                    .Series.Add(cseries)
730:                    .BackColor = Color.Transparent
740:                    .Titles.Clear()
750:                    Dim y As Double() = arydy_MeasData
760:                    Dim x As String() = arydy_sMeasTime
770:                    .ChartAreas("ChartArea1").BackColor = Color.Transparent
780:                    .ChartAreas("ChartArea1").AxisX.LineWidth = 0
790:                    .ChartAreas("ChartArea1").AxisY.LineWidth = 0
800:                    .ChartAreas("ChartArea1").AxisX.LabelStyle.Enabled = False
810:                    .ChartAreas("ChartArea1").AxisY.LabelStyle.Enabled = False
820:                    .ChartAreas("ChartArea1").AxisX.MajorGrid.Enabled = False
830:                    .ChartAreas("ChartArea1").AxisY.MajorGrid.Enabled = False
840:                    .ChartAreas("ChartArea1").AxisY.MajorTickMark.Enabled = False
850:                    .ChartAreas("ChartArea1").AxisY.MinorTickMark.Enabled = False
860:                    .ChartAreas("ChartArea1").AxisX.MajorTickMark.Enabled = False
870:                    .ChartAreas("ChartArea1").AxisX.MinorTickMark.Enabled = False
880:                    .ChartAreas("ChartArea1").BorderWidth = 0
890:                    .Series("Series1").ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine
900:                    .Series("Series1").Color = Color.WhiteSmoke
910:                    .Series("Series1").IsVisibleInLegend = False
920:                    .Series("Series1").Points.DataBindXY(arydy_sMeasTime, arydy_MeasData)
930:                    .Legends.Clear()
940:                    .Visible = True
950:
                End With
                ' The lookups by ChartArea1 and Series1 above rely on the area and series added
                ' right after the Clear calls getting those names, the defaults the collections
                ' give to unnamed items. Axes, grids, labels, tick marks and the legend are all
                ' off, leaving a WhiteSmoke line on a transparent back.
                AddStatus("create chart finished")
960:                s_Output.Append("create chart finished").AppendLine()
970:                Panel1.AutoScroll = True
980:                Panel1.Refresh()
990:                s_Output.Append("Abbruch, wenn Thread zu langsam ist. gl_bShowChartAbbruch:" & gl_bShowChartAbbruch.ToString).AppendLine()
1000:               If gl_bShowChartAbbruch = True Then
1010:                   m_GraphThread.Abort()
1020:                   Return
                End If
1040:               AddStatus("Add Channel to Combobox")
1050:               If gl_iChannelno = 0 Then
1060:                   gl_sbChannelNoList.Clear()
1070:                   Dim s_sChan As String = lList.Item(0).Channel.ToString
                    ' gl_sbChannelNoList is rebuilt only when no channel is picked. Each channel
                    ' number is added the first time it occurs, so channels 1, 1, 2, 1, 3 give
                    ' "1", "2", "3". List.Find returns Nothing for a string it lacks, which is the
                    ' test used here.
                    Dim i As Integer

1080:                   For i = 0 To gl_ListMeasurementValueFile.Count - 1
1090:                       If IsNothing(gl_sbChannelNoList.Find(Function(y) y = gl_ListMeasurementValueFile.Item(i).Channel.ToString)) Then
1100:                           gl_sbChannelNoList.Add(gl_ListMeasurementValueFile.Item(i).Channel.ToString)
1110:
                        End If
1120:
                    Next
1130:                   With cmb_channellist
1140:                       .ResetText()
1150:                       .Items.Clear()
1160:                       .IntegralHeight = False
1170:                       .IntegralHeight = True
                        ' The combo box lists those numbers in that order and shows the channel
                        ' being drawn. gl_iStatus is still 1 here, so a selection change raised by
                        ' this does not start a redraw. The logo is hidden only after this point.
                        Dim j As Integer
1180:                       For j = 0 To gl_sbChannelNoList.Count - 1
1190:                           AddStatus("Add Channel:" & gl_sbChannelNoList.Item(j))
1200:                           .Items.Add(gl_sbChannelNoList.Item(j))
1210:
                        Next
1220:                       .Text = s_sChan
1230:
                    End With
                End If
1240:               s_Output.Append("finished all").AppendLine()
1250:               pic_logo.Visible = False
1260:
            End If
1270:
        Catch ex As Exception
1280:           s_Output.Append("Error line: " & Err.Erl).AppendLine()
1290:           s_Output.Append(ex.ToString).AppendLine()
1300:           clsLog.Eventlog(s_Output, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1310:
        End Try
    End Sub

    ''' <summary>
    ''' Redraws the chart for another channel from the values already in
    ''' gl_ListMeasurementValueFile, without reading the file again. It runs on the UI thread from
    ''' the combo box handler. Channel selection follows Sub_ShowChart, but the X values are the
    ''' lTimeInSec numbers instead of the sDateTime texts. The combo box and the logo are left
    ''' alone, and with an empty value list nothing happens.
    ''' </summary>
    Private Sub Sub_ChangeChart(Optional ByVal dy_iChannelno As Integer = 0)
10:         Dim s_Output As New System.Text.StringBuilder
20:         s_Output.Append("frm_main.Sub_ChangeChart").AppendLine()
30:
        Try
40:             AddStatus("Sub_ChangeChart read data: " & gl_sFilename)
50:             If gl_ListMeasurementValueFile.Count > 0 Then
60:                 Dim lList As New List(Of cls_ListMeasurementValues)
70:                 Dim iChannelIndex As Integer = 0
80:
90:
100:                Dim arydy_MeasData() As Double
                ' A channel number with no values is logged, and the current chart stays in place.
                Dim arydy_MeasTicks() As Long
110:                If dy_iChannelno = 0 Then
120:                    iChannelIndex = dy_sChartData.iChannelNo
130:                    lList = gl_ListMeasurementValueFile.FindAll(Function(y) y.ChannelIndex = iChannelIndex)
140:
                Else
150:                    dy_sChartData.iChannelNo = dy_iChannelno
160:                    lList = gl_ListMeasurementValueFile.FindAll(Function(y) y.Channel = dy_iChannelno)
170:                    If lList.Count = 0 Then
180:                        s_Output.Append("Sub_ChangeChart gl_iChannelno:" & dy_iChannelno.ToString).AppendLine()
190:                        clsLog.Eventlog(s_Output, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
200:                        AddStatus("Sub_ChangeChart gl_iChannelno:" & dy_iChannelno.ToString)
210:                        Return
                    End If
230:                    iChannelIndex = lList.Item(0).ChannelIndex
240:
                End If
250:                AddStatus("Sub_ChangeChart ChannelIndex:" & iChannelIndex.ToString)
260:                arydy_MeasData = (From Item As cls_ListMeasurementValues In lList Select Item.ValueMin).ToArray()
270:                arydy_MeasTicks = (From Item As cls_ListMeasurementValues In lList Select Item.lTimeInSec).ToArray()

280:                AddStatus("Sub_ChangeChart create chart")
290:                With cht_trend
300:                    .ChartAreas.Clear()
310:                    .Series.Clear()
320:                    Dim cta As New System.Windows.Forms.DataVisualization.Charting.ChartArea()
330:                    .ChartAreas.Add(cta)  '(case sensitive)
                    'With the Chart object you can now add a chart
340:                    Dim cseries As New System.Windows.Forms.DataVisualization.Charting.Series()
350:                    .Series.Add(cseries)
360:                    .BackColor = Color.Transparent
370:                    .Titles.Clear()
380:                    Dim y As Double() = arydy_MeasData
390:                    Dim x As Long() = arydy_MeasTicks
400:                    .ChartAreas("ChartArea1").BackColor = Color.Transparent
410:                    .ChartAreas("ChartArea1").AxisX.LineWidth = 0
420:                    .ChartAreas("ChartArea1").AxisY.LineWidth = 0
430:                    .ChartAreas("ChartArea1").AxisX.LabelStyle.Enabled = False
440:                    .ChartAreas("ChartArea1").AxisY.LabelStyle.Enabled = False
450:                    .ChartAreas("ChartArea1").AxisX.MajorGrid.Enabled = False
460:                    .ChartAreas("ChartArea1").AxisY.MajorGrid.Enabled = False
470:                    .ChartAreas("ChartArea1").AxisY.MajorTickMark.Enabled = False
480:                    .ChartAreas("ChartArea1").AxisY.MinorTickMark.Enabled = False
490:                    .ChartAreas("ChartArea1").AxisX.MajorTickMark.Enabled = False
500:                    .ChartAreas("ChartArea1").AxisX.MinorTickMark.Enabled = False
510:                    .ChartAreas("ChartArea1").BorderWidth = 0
520:                    .Series("Series1").ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine
530:                    .Series("Series1").Color = Color.WhiteSmoke
540:                    .Series("Series1").IsVisibleInLegend = False
550:                    .Series("Series1").Points.DataBindXY(arydy_MeasTicks, arydy_MeasData)
560:                    .Legends.Clear()
570:                    .Visible = True
580:
                End With
590:                AddStatus("Sub_ChangeChart create chart finished")
600:
            End If
610:
        Catch ex As Exception
620:            s_Output.Append("Error line: " & Err.Erl).AppendLine()
630:            s_Output.Append(ex.ToString).AppendLine()
640:            clsLog.Eventlog(s_Output, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
650:
        End Try
    End Sub

    Private Delegate Sub AddStatusDelegate(ByVal txt As String)
    ''' <summary>
    ''' Writes only in debug mode, where txtStatus is visible. Called from a worker, it Invokes
    ''' itself, so the worker waits for the UI thread. Each text goes on a new line, and the caret
    ''' moves to the end so the newest line scrolls into view.
    ''' </summary>
    Private Sub AddStatus(ByVal txt As String)
        If Me.InvokeRequired Then
            Dim s_Myargs(0) As Object
            s_Myargs(0) = txt
            Dim s_MyDelegate As New AddStatusDelegate(AddressOf AddStatus)
            Me.Invoke(s_MyDelegate, s_Myargs)
            Return
        End If
        If gl_bDebug Then
            txtStatus.Text += vbNewLine & txt
            txtStatus.Select(txtStatus.Text.Length, 0)
            txtStatus.ScrollToCaret()
        End If
    End Sub

    Public Delegate Sub AddListBoxDataDeleg(ByVal value As System.Windows.Forms.ListBox)
    ''' <summary>
    ''' Called from the data worker, it Invokes itself on the list's thread, then adds the collected
    ''' lines and resizes and shows the form. The lines are appended, but StartStoppData emptied the
    ''' list before the worker started, so only the current file's lines remain.
    ''' </summary>
    Private Sub AddListBoxData(ByVal value As ListBox)
        If lst_fileinfo.InvokeRequired Then
            lst_fileinfo.Invoke(New AddListBoxDataDeleg(AddressOf AddListBoxData), New Object() {value})
        Else
            lst_fileinfo.Items.AddRange(value.Items)
            Call fkt_updateFrmMainPanel()
        End If
    End Sub

    Private Sub ShowToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowToolStripMenuItem.Click
        Call OpenDocument(gl_sFilename, "")
    End Sub

    ''' <summary>
    ''' RestoreWindow brings the form back before Config is reset. The info, about, file-check and
    ''' export handlers use the same order.
    ''' </summary>
    Private Sub LicenceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LicenceToolStripMenuItem.Click
        AppStatus.Config = True
        Dim licence As New frm_licence
        licence.ShowDialog()
        RestoreWindow()
        AppStatus.Config = False
    End Sub

    ''' <summary>
    ''' Redraws only when no chart build is running (gl_iStatus 0) and the selected text is one of
    ''' the listed channel numbers. The pick stays in gl_iChannelno until a new file or the open
    ''' dialog resets it to 0.
    ''' </summary>
    Private Sub cmb_channellist_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_channellist.SelectedIndexChanged
        If gl_iStatus = 0 Then
            If IsNothing(gl_sbChannelNoList.Find(Function(y) y = cmb_channellist.SelectedItem)) = False Then
                gl_iChannelno = CInt(cmb_channellist.SelectedItem)
                Call Sub_ChangeChart(gl_iChannelno)
            End If
        End If
    End Sub

    Private Sub NotifyIcon1_DoubleClick(sender As Object, e As EventArgs) Handles NotifyIcon1.DoubleClick
        RestoreWindow()
    End Sub

    ''' <summary>
    ''' Shows the form in normal size and gives it focus; used after dialogs and from the tray icon
    ''' and its menu.
    ''' </summary>
    Private Sub RestoreWindow()
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Focus()
    End Sub

    Private Sub lst_fileinfo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lst_fileinfo.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Copies the text of the selected line; with no selection nothing is copied.
    ''' </summary>
    Private Sub lst_fileinfo_DoubleClick(sender As Object, e As EventArgs) Handles lst_fileinfo.DoubleClick
        If lst_fileinfo.SelectedItem Is Nothing Then Exit Sub
        Clipboard.Clear()
        Clipboard.SetText(lst_fileinfo.SelectedItem.ToString)
    End Sub

    ''' <summary>
    ''' Each dropped path is loaded in turn, and every load stops and restarts the workers. With
    ''' several files dropped, only the last file's workers are left running.
    ''' </summary>
    Private Sub lst_fileinfo_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lst_fileinfo.DragDrop
        For Each sFilename As String In e.Data.GetData(DataFormats.FileDrop)
            fkt_ReadAllFileInformations(sFilename)
        Next
    End Sub

    ''' <summary>
    ''' Only file drops are accepted, as a copy. Other data leaves the effect at None, so DragDrop
    ''' is not raised for it.
    ''' </summary>
    Private Sub lst_fileinfo_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lst_fileinfo.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    Private Sub lst_fileinfo_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lst_fileinfo.DragOver
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>
    ''' Ends the program without the question ExitToolStripMenuItem_Click asks and leaves
    ''' NotifyIcon1.Visible as it is.
    ''' </summary>
    Private Sub cmnu_exit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnu_exit.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' AppStatus.Config stays False here, unlike in the other dialog handlers, so the Deactivate
    ''' handler treats this dialog's focus change like any other.
    ''' </summary>
    Private Sub cmnu_licence_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnu_licence.Click
        Dim licence As New frm_licence
        licence.ShowDialog()
        licence = Nothing
    End Sub

    Private Sub cmnu_ShowWindow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnu_ShowWindow.Click
        RestoreWindow()
    End Sub

    Private Sub InfoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InfoToolStripMenuItem.Click
        AppStatus.Config = True
        Dim info As New frm_info
        info.ShowDialog()
        info = Nothing
        RestoreWindow()
        AppStatus.Config = False
    End Sub

    ''' <summary>
    ''' A multiline TextBox that is never shown builds the extra text for the about box, starting
    ''' with a blank line. The details button is switched on.
    ''' </summary>
    Private Sub cmnu_about_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click, cmnu_about.Click
        AppStatus.Config = True
        Dim fabout As New AboutBox
        Dim txt_moreinfo As New TextBox
        With txt_moreinfo
            .Multiline = True
            .Text &= Environment.NewLine
            .Text &= "For more information ask your Welbetor Services Team:" & Environment.NewLine
            .Text &= "http://www.service.example/" & Environment.NewLine
            .Text &= "For Update check site:" & Environment.NewLine
            .Text &= "http://www.updates.example/" & Environment.NewLine
        End With
        fabout.AppMoreInfo = txt_moreinfo.Text
        fabout.AppDetailsButton = True
        fabout.ShowDialog()

        fabout = Nothing
        RestoreWindow()
        AppStatus.Config = False
    End Sub

    ''' <summary>
    ''' A stored viewer path shorter than ten characters counts as unset. The user then picks an
    ''' executable, which is written to the INI file under Settings, DAQStandard. Cancelling shows a
    ''' message and prints nothing. The dialog opens on its second filter, all files.
    ''' </summary>
    Private Sub PrintToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PrintToolStripMenuItem.Click
        If gl_sDAQStandard.Length < 10 Then
            Dim OpenFileDialog1 As New OpenFileDialog()
            With OpenFileDialog1
                .Filter = "UniversalViewer* (*.exe,)|*.exe|All files (*.*)|*.*"
                .FilterIndex = 2
                .RestoreDirectory = True
                .CheckFileExists = True
                .Multiselect = False
                If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    gl_sDAQStandard = .FileName
                    clsFU.INIWrite(gl_sIniFile, "Settings", "DAQStandard", gl_sDAQStandard)
                Else
                    MsgBox("Printing not possible without DAQStandard.")
                    Exit Sub
                End If
            End With
        End If
        Call PrintDocument(gl_sFilename, gl_sDAQStandard)
    End Sub

    Private Sub PrintPreviewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PrintPreviewToolStripMenuItem.Click
        MessageBox.Show("comming soon... possible")
    End Sub

    ''' <summary>
    ''' Resets the channel pick before the dialog, and demo mode shows only a notice. Cancel leaves
    ''' the current file loaded. A chosen file becomes gl_sFilename before the existence check and
    ''' is then loaded through the common entry.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        AppStatus.Config = True
        gl_iChannelno = 0
        If gl_bDemoVersion Then
            lst_fileinfo.Items.Clear()
            lst_fileinfo.Items.Add("DEMOVERSION")
            lst_fileinfo.Items.Add("")
            lst_fileinfo.Items.Add("PLEASE CHECK YOUR LICENCE NO!")
            AppStatus.Config = False
            Exit Sub
        End If
        With OpenFileDialog1
            .AddExtension = True
            .CheckFileExists = True
            .CheckPathExists = True
            ' The first filter lists every extension sub_ReadAllFileInformations reads; the others
            ' group them by kind.
            .Filter = "Files (*.gse;*.gsd;*.gev;*.gds;*.dse;*.dsd;*.dev;*.dds;*.dad;*.dae;*.dbd;*.dbe;*.mxd;*.mxc;*.mxs;*.cev;*.cds;*.wdf)|*.gse;*.gsd;*.gev;*.gds;*.dse;*.dsd;*.dev;*.dds;*.dad;*.dae;*.dbd;*.dbe;*.mxd;*.mxs;*.mxc;*.cev;*.cds;*.wdf|Display Data File (*.gsd;*.gds;*.dsd;*.dds;*.dad;*.dbd;*.mxd;*.cds)|*.gds;*.dsd;*.dds;*.dad;*.dbd;*.mxd;*.cds|Display Event (*.gse;*.gev;*.dse;*.dev;*.dae;*.dbe;*.cev)|*.gev;*.dse;*.dev;*.dae;*.dbe;*.cev|Sync. Files (*.mxs)|*.mxs|DL850 ScopeCorder (*.wdf)|*.wdf"
            .Multiselect = False
            .FileName = ""
            If .ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
                AppStatus.Config = False
                Exit Sub
            End If
            gl_sFilename = .FileName
        End With
        ExportProjectConfigurationToolStripMenuItem.Visible = False
        Dim sFilename As String = gl_sFilename
        If clsFU.FileExists(sFilename) Then fkt_ReadAllFileInformations(sFilename)
        AppStatus.Config = False
    End Sub

    ''' <summary>
    ''' Fires once: the timer switches itself off, then the form is hidden and unpinned.
    ''' </summary>
    Private Sub tm_autohide_Tick(sender As Object, e As EventArgs) Handles tm_autohide.Tick
        tm_autohide.Enabled = False
        Call sub_FrmHide()
    End Sub

    Private Sub mnu_exit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_exit.Click
        Call sub_FrmHide()
    End Sub

    ''' <summary>
    ''' Hiding this way always unpins, so the next file load places the form next to the cursor
    ''' again.
    ''' </summary>
    Private Sub sub_FrmHide()
        gl_bLeaveAlwaysOnTop = False
        PinToolStripMenuItem.Checked = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Checked and Indeterminate both pin, and the image shows the cancel icon while pinned. The
    ''' auto-hide timer runs only while unpinned, so pinning cancels a pending auto-hide and
    ''' unpinning starts one.
    ''' </summary>
    Private Sub PinToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PinToolStripMenuItem.Click
        If PinToolStripMenuItem.CheckState = CheckState.Checked Or PinToolStripMenuItem.CheckState = CheckState.Indeterminate Then
            gl_bLeaveAlwaysOnTop = True
            PinToolStripMenuItem.Image = My.Resources.Resources.cancel
        Else
            gl_bLeaveAlwaysOnTop = False
            PinToolStripMenuItem.Image = My.Resources.Resources.imagefiles_pin_yellow
        End If
        tm_autohide.Enabled = Not gl_bLeaveAlwaysOnTop
    End Sub

    Private Sub PathFilenameToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PathFilenameToolStripMenuItem.Click
        Clipboard.Clear()
        Clipboard.SetText(gl_sFilename)
    End Sub

    Private Sub FileNameToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileNameToolStripMenuItem.Click
        Clipboard.Clear()
        Clipboard.SetText(clsFU.GetFileNameOnly(gl_sFilename, True))
    End Sub

    Private Sub PathToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PathToolStripMenuItem.Click
        Clipboard.Clear()
        Clipboard.SetText(clsFU.GetPathOnly(gl_sFilename, True))
    End Sub

    ''' <summary>
    ''' Each list line is followed by CR LF, so the copied text ends with a line break.
    ''' </summary>
    Private Sub CompleteDataToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CompleteDataToolStripMenuItem.Click
        Clipboard.Clear()
        Dim s_text As New StringBuilder
        Dim i As Integer
        For i = 0 To lst_fileinfo.Items.Count - 1
            s_text.Append(lst_fileinfo.Items(i).ToString)
            s_text.Append(vbCrLf)
        Next
        Clipboard.SetText(s_text.ToString)
    End Sub

    ''' <summary>
    ''' Opens frm_pw with the current file name in its text box. Load shows this entry only when the
    ''' licence flag gl_bLicenceWelbetorOnly is set.
    ''' </summary>
    Private Sub WelbetorStripMenuItem_Click(sender As Object, e As EventArgs) Handles WelbetorStripMenuItem.Click
        AppStatus.Config = True
        Dim pw As New frm_pw
        pw.txt_filename.Text = gl_sFilename
        pw.ShowDialog()
        RestoreWindow()
        AppStatus.Config = False
    End Sub

    ''' <summary>
    ''' Works only for DSD and DSE files; other files get a message. The save dialog opens in the
    ''' data file's folder, named after the serial number read from the file.
    ''' norviZa.cDXADVExportSettingCommand returns a path, which is then opened with OpenDocument.
    ''' </summary>
    Private Sub ExportProjectConfigurationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportProjectConfigurationToolStripMenuItem.Click
        AppStatus.Config = True
        Dim strFileExtension As String = clsFU.GetFileExtension(gl_sFilename).ToUpper
        If strFileExtension = "DSD" OrElse strFileExtension = "DSE" Then
            Dim sFilePath As String = clsFU.GetPathOnly(gl_sFilename, True)
            Dim sFileExport As String = CStr(0)
            ' Configure save file dialog box
            Dim dlg As New System.Windows.Forms.SaveFileDialog()
            dlg.Filter = "DXAdvanced /AS1 (*.pnl)|*.pnl|All files (*.*)|*.*"
            dlg.FilterIndex = 1
            dlg.InitialDirectory = sFilePath
            dlg.FileName = gl_sSerialNo & ".pnl"
            dlg.RestoreDirectory = True

            ' Show save file dialog box
            If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' Save document
                sFileExport = dlg.FileName
                ' Only the last three characters are compared, in any case: "setup.pnl" and
                ' "SETUP.PNL" pass unchanged, while "setup.txt" becomes "setup.txt.PNL".
                If sFileExport.Substring(sFileExport.Length - 3, 3).ToUpper <> "PNL" Then
                    sFileExport = sFileExport & ".PNL"
                End If
                sFileExport = norviZa.cDXADVExportSettingCommand(0, gl_sFilename, sFileExport)
                Call OpenDocument(sFileExport, "")
            End If
        Else
            MsgBox("DXAdvanced /AS1 data file only.")
        End If
        RestoreWindow()
        AppStatus.Config = False
    End Sub

    ''' <summary>
    ''' Debug mode exits without asking. Otherwise answering No hides and unpins the form instead.
    ''' The tray icon is hidden before every exit.
    ''' </summary>
    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        If gl_bDebug Then
            NotifyIcon1.Visible = False
            Application.Exit()
        Else
            If MsgBox("Do you want to close the program?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                NotifyIcon1.Visible = False
                Application.Exit()
            Else
                sub_FrmHide()
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' The delays are set on every move. The tip text changes only when the pointer reaches a
    ''' different line, with LastIndex holding the last one. Over empty space IndexFromPoint gives
    ''' -1 (ListBox.NoMatches), and the previous tip stays.
    ''' </summary>
    Private Sub lst_fileinfo_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lst_fileinfo.MouseMove
        Dim Index = lst_fileinfo.IndexFromPoint(New Point(e.X, e.Y))
        With ttp
            .InitialDelay = 500
            .ReshowDelay = 500
            .AutoPopDelay = 5000
            .Active = True
        End With
        If Index <> -1 Then
            If LastIndex <> Index Then
                Dim Text As String = lst_fileinfo.Items(Index).ToString
                ttp.SetToolTip(Me.lst_fileinfo, Text)
                LastIndex = Index
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared by the form, Panel1, pic_logo and cht_trend. e.X and e.Y are relative to the control
    ''' that raised the event, not to the form.
    ''' </summary>
    Private Sub OnMouseDown(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, Panel1.MouseDown, pic_logo.MouseDown, cht_trend.MouseDown
        MouseButton = e.Button
        Me.Update()
        With CurrentPosition
            .X = e.X
            .Y = e.Y
        End With
    End Sub

    ''' <summary>
    ''' With the left button held, the form is placed at the screen cursor position minus the stored
    ''' offset. Grabbed at (30, 12) with the cursor at screen (500, 400), Left becomes 470 and Top
    ''' 388.
    ''' </summary>
    Private Sub OnMouseMove(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, Panel1.MouseMove, pic_logo.MouseMove, cht_trend.MouseMove
        Select Case MouseButton
            Case System.Windows.Forms.MouseButtons.Left
                Me.Top = Cursor.Position.Y - CurrentPosition.Y
                Me.Left = Cursor.Position.X - CurrentPosition.X
                Me.Update()
            Case System.Windows.Forms.MouseButtons.None
                Me.Update()
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Ends a move; from here on OnMouseMove only repaints.
    ''' </summary>
    Private Sub OnMouseUp(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp, Panel1.MouseUp, pic_logo.MouseUp, cht_trend.MouseUp
        MouseButton = System.Windows.Forms.MouseButtons.None
    End Sub

End Class
