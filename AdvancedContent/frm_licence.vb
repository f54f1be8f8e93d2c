''' <summary>
''' A licence and settings dialog that shows the licence state, checks a newly entered serial,
''' stores which event-log categories are enabled, and packs log files for support. On Load it masks
''' the stored serial, fills the event-log checklist and ticks entries from the INI value; OK writes
''' the ticked entries back as a pipe-separated string. Load also fixes a timestamped folder name in
''' two fields that the error-log button later reads, so Load must run before that button. The
''' remaining buttons start a renew program, validate the serial, or place a SendTo shortcut.
''' </summary>
Public Class frm_licence
#Region "API"
    Private Declare Function CloseEventLog Lib "advapi32.dll" _
                            (ByVal hEventLog As IntPtr) As IntPtr

    Private Declare Function OpenEventLog Lib "advapi32.dll" Alias "OpenEventLogA" _
                            (ByVal lpUNCServerName As String, ByVal lpSourceName As String) As IntPtr

    Private Declare Function BackupEventLog Lib "advapi32.dll" Alias "BackupEventLogA" _
                            (ByVal hEventLog As IntPtr, ByVal lpBackupFileName As String) As Integer
#End Region 'API

    ''' <summary>
    ''' Desktop folder set in Load; the zip routine joins it with dy_sErrorPathSubDir to get the
    ''' target folder.
    ''' </summary>
    Private dy_sErrorPath As String
    ''' <summary>
    ''' Starts with a backslash, then a yyyyMMdd_HHmm timestamp, an underscore and the exe name, so
    ''' it can be appended straight to dy_sErrorPath.
    ''' </summary>
    Private dy_sErrorPathSubDir As String

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        ' Settings are saved before the dialog closes, so the INI file and the in-memory value
        ' match the checklist the user left.
        fkt_writeinisettings()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Encodes the checklist as "0" followed by "|index" for each ticked item from index 1 on, so
    ''' item 0 is always included whatever its tick state. Example: items 2 and 4 ticked gives
    ''' "0|2|4", which is written to key EventlogRateBit in section Settings and also assigned to
    ''' norviZa.EventlogRateBit.
    ''' </summary>
    Private Function fkt_writeinisettings() As Integer
        Dim intRc As Integer
        Dim sLog As System.Text.StringBuilder
        Dim sEventlogRateBit As String
10:     sLog = New System.Text.StringBuilder
20:     sLog.Append("frm_licence.fkt_writeinisettings").AppendLine()
40:
        ' The numeric labels inside the Try let Err.Erl report the last label reached, so the
        ' logged "Error line" points at the failing step.
        Try
50:         sEventlogRateBit = "0"
60:         For Iptr As Integer = 1 To clb_eventlograte.Items.Count - 1
70:             If clb_eventlograte.GetItemChecked(Iptr) Then
80:                 sEventlogRateBit = sEventlogRateBit & "|" & Iptr.ToString
90:
                End If
100:
            Next

110:        clsFU.INIWrite(gl_sIniFile, "Settings", "EventlogRateBit", sEventlogRateBit)
120:        norviZa.EventlogRateBit = sEventlogRateBit
130:

        Catch ex As Exception
140:        sLog.Append("Error line: " & Err.Erl).AppendLine()
150:        sLog.Append(ex.ToString).AppendLine()
160:        clsLog.Eventlog(sLog, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
170:
        End Try
        Return intRc
    End Function
    ''' <summary>
    ''' Reverse of fkt_writeinisettings: reads the string (default "0"), splits on '|', always ticks
    ''' item 0 and ticks each later element's index. Example "0|2|4" splits to {"0","2","4"}; the
    ''' loop starts at 1 and ticks items 2 and 4. A non-numeric element or an index beyond the item
    ''' count throws, and with no Try here it reaches the caller's Catch.
    ''' </summary>
    Private Function fkt_readinisettings() As Integer
        Dim sLog As New System.Text.StringBuilder
        sLog.Append("frm_licence.fkt_readinisettings").AppendLine()

        'Write Inifile values to Form 
        gl_sEventlogRate = clsFU.INIRead(gl_sIniFile, "Settings", "EventlogRateBit", "0")
        ' clsLog gets the same string that the checklist is built from.
        clsLog.EventlogRateBit = gl_sEventlogRate
        Dim spReadEventlogRateBit() As String
        spReadEventlogRateBit = gl_sEventlogRate.Split("|"c)
        ' The checklist items must already exist, which is why Load adds them before calling this
        ' function.
        clb_eventlograte.SetItemChecked(0, True)
        For I_rate As Integer = 1 To spReadEventlogRateBit.Count - 1
            clb_eventlograte.SetItemChecked(CInt(spReadEventlogRateBit(I_rate)), True)
        Next

        Return 0

    End Function

    Private Sub txt_LicenceSerial_KeyDown(sender As Object, e As KeyEventArgs) Handles txt_LicenceSerial1.KeyDown, txt_LicenceSerial2.KeyDown, txt_LicenceSerial3.KeyDown
        ' SuppressKeyPress keeps Enter from reaching the text box; focus moves forward through tab
        ' stops, into nested controls, wrapping at the end.
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SelectNextControl(Me.ActiveControl, True, True, True, True)
        End If
    End Sub
    Private Sub txt_LicenceSerial_KeyUp(sender As Object, e As KeyEventArgs) Handles txt_LicenceSerial1.KeyUp, txt_LicenceSerial2.KeyUp, txt_LicenceSerial3.KeyUp
        ' Late-bound access to Text and MaxLength on sender; once a serial part is full, focus
        ' jumps to the next part so the three parts can be typed in one go.
        If sender.text.length >= sender.MaxLength Then
            e.SuppressKeyPress = True
            SelectNextControl(Me.ActiveControl, True, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' In the full version the serial boxes are filled with asterisks rather than the stored
    ''' serial; cmd_serialno_Click treats any asterisk as "not re-entered" and skips the check. A
    ''' 90-day licence replaces the label text with gl_sLicenceDate.
    ''' </summary>
    Private Sub frm_licence_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sLog As System.Text.StringBuilder
10:     sLog = New System.Text.StringBuilder
20:     sLog.Append("frm_licence.frm_licence_Load").AppendLine()
30:
        Try
40:         txt_LicenceName.Text = gl_sLicenceName
50:         If gl_bDemoVersion Then
60:             lbl_version.Text = "DEMO VERSION"
65:             lbl_version.Visible = True
70:
            Else
80:             lbl_version.Text = "FULL VERSION"
90:             Dim spserial() As String
                spserial = gl_sLicenceSerialno.Split("-"c)
100:            txt_LicenceSerial1.Text = "*********"
110:            txt_LicenceSerial2.Text = "*********"
120:            txt_LicenceSerial3.Text = "**********"
130:            If gl_bLicence90Days Then
140:                lbl_version.Text = gl_sLicenceDate
150:                lbl_version.Visible = True
160:
                End If
170:
            End If

180:        Dim timestamp As String = Format(Now, "yyyyMMdd_HHmm")
190:        dy_sErrorPathSubDir = "\" & timestamp & "_" & gl_sAppExeName
200:        dy_sErrorPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
210:        txt_defaultdir.Text = dy_sErrorPath
220:        clb_eventlograte.Items.Clear()
230:        clb_eventlograte.Items.Add("minimum entrys and error [Default]")
240:        clb_eventlograte.Items.Add("Interessting events")
250:        clb_eventlograte.Items.Add("scan folder events")
260:        clb_eventlograte.Items.Add("convertion events")
270:        clb_eventlograte.Items.Add("program events")
280:        clb_eventlograte.SetItemChecked(0, True)
290:        fkt_readinisettings()
300:
        Catch ex As Exception
310:        sLog.Append("Error line: " & Err.Erl).AppendLine()
320:        sLog.Append(ex.ToString).AppendLine()
330:        clsLog.Eventlog(sLog, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
340:
        End Try
    End Sub

    ''' <summary>
    ''' Path is built by plain concatenation, so gl_sPathApplication must end with a directory
    ''' separator.
    ''' </summary>
    Private Sub cmd_renew_Click(sender As Object, e As EventArgs) Handles cmd_renew.Click
        Dim sPath As String
        sPath = gl_sPathApplication & "ContentRenew.exe"

        If OpenDocument("/RENEW", sPath) Then
        End If
    End Sub

    Private Sub cmd_serialno_Click(sender As Object, e As EventArgs) Handles cmd_serialno.Click
        Dim sLog As New System.Text.StringBuilder
        sLog.Append("frm_licence.cmd_serialno_Click").AppendLine()

        Try
            Dim objLic As New yadvlic.cls_mainLic
            Dim sLicname As String
            Dim sLicNo As String
            sLicname = txt_LicenceName.Text
            ' The three parts are joined with hyphens, e.g. "A-B-C", so the key is checked as one
            ' string.
            sLicNo = txt_LicenceSerial1.Text & "-" & txt_LicenceSerial2.Text & "-" & txt_LicenceSerial3.Text
            ' An asterisk means at least one box still holds the mask from Load, so nothing is
            ' checked or saved.
            If sLicNo.IndexOf("*") >= 0 Then
                Exit Sub
            End If
            ' If fkt_SerialCheckOK throws, this True stays in place, leaving the program in demo
            ' mode.
            gl_bDemoVersion = True
80:         gl_bDemoVersion = Not (fkt_SerialCheckOK(Now.Date, sLicNo, sLicname))
            If gl_bDemoVersion Then
                txt_LicenceName.BackColor = Color.LightCoral
                txt_LicenceSerial1.BackColor = Color.LightCoral
                txt_LicenceSerial2.BackColor = Color.LightCoral
                txt_LicenceSerial3.BackColor = Color.LightCoral
                pic_wrongkey.Visible = True
                lbl_version.Text = "DEMO"

                sLog.Append("Wrong Key : " & sLicNo).AppendLine()
                sLog.Append("Wrong Name: " & sLicname).AppendLine()
                ' Logs the path of the .crc file in the all-users application folder beside the
                ' entered key and name.
                sLog.Append("Settings  : " & gl_sPathAllUserApplication & gl_sPrgName & ".crc").AppendLine()
                clsLog.Eventlog(sLog, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, False)
            Else

                txt_LicenceName.BackColor = Color.White
                txt_LicenceSerial1.BackColor = Color.White
                txt_LicenceSerial2.BackColor = Color.White
                txt_LicenceSerial3.BackColor = Color.White
                pic_wrongkey.Visible = False
                ' The serial is saved only after a successful check against today's date.
                fkt_SerialSave(sLicNo, sLicname)
                lbl_version.Visible = False
            End If
        Catch ex As Exception
            sLog.Append("Error line: " & Err.Erl).AppendLine()
            sLog.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sLog, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    Private Sub cmd_createErrorlog_Click(sender As Object, e As EventArgs) Handles cmd_createErrorlog.Click
        fkt_createErrorLogZipFile()

    End Sub

    ''' <summary>
    ''' Copies the program's log and ini files (*.log, *.ini of gl_sPathAllUserApplication) into
    ''' the folder dy_sErrorPathSubDir under dy_sErrorPath and packs that folder into a zip of the
    ''' same name beside it. A zip of the same name is replaced.
    ''' </summary>
    Private Function fkt_createErrorLogZipFile() As Integer
        Dim intRc As Integer
        Dim sLog As System.Text.StringBuilder
        Dim sErrorDir As String
10:     sLog = New System.Text.StringBuilder
20:     sLog.Append("frm_licence.fkt_createErrorLogZipFile").AppendLine()
30:     sErrorDir = dy_sErrorPath & dy_sErrorPathSubDir
40:     sLog.Append(sErrorDir).AppendLine()
        ' CreateDirectory does nothing when the folder exists, and Copy overwrites, so a second
        ' click in the same session refreshes the same timestamped folder. The old zip is deleted
        ' first because CreateFromDirectory throws when the destination file already exists.
        Try
50:         IO.Directory.CreateDirectory(sErrorDir)
60:         For Each sPattern As String In New String() {"*.log", "*.ini"}
70:             For Each sFile As String In IO.Directory.GetFiles(gl_sPathAllUserApplication, sPattern)
80:                 IO.File.Copy(sFile, sErrorDir & "\" & IO.Path.GetFileName(sFile), True)
                Next
            Next
90:         If IO.File.Exists(sErrorDir & ".zip") Then IO.File.Delete(sErrorDir & ".zip")
100:        IO.Compression.ZipFile.CreateFromDirectory(sErrorDir, sErrorDir & ".zip")
110:

        Catch ex As Exception
120:        sLog.Append("Error line: " & Err.Erl).AppendLine()
130:        sLog.Append(ex.ToString).AppendLine()
140:        clsLog.Eventlog(sLog, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
150:
        End Try
        Return intRc
    End Function


    Private Sub cmd_sendto_Click(sender As Object, e As EventArgs) Handles cmd_sendto.Click
        MakeIcon(gl_sPathApplication)
    End Sub

    ''' <summary>
    ''' Uses the WScript.Shell COM object through late binding to write a shortcut in the current
    ''' user's SendTo folder; CreateShortcut opens an existing shortcut of that name, so Save
    ''' rewrites it. PathnameOfFile must end with a separator because the exe name is appended
    ''' directly.
    ''' </summary>
    Public Sub MakeIcon(ByVal PathnameOfFile As String)
        Dim shortcut
        Dim shortcutParent = CreateObject("WScript.Shell")

        shortcut = shortcutParent.CreateShortcut(shortcutParent.SpecialFolders("sendto") & "\AdvancedContent Welbetor.lnk")

        shortcut.TargetPath = PathnameOfFile & "AdvancedContent.exe"


        shortcut.Save()

        ' Dropping both references lets the COM objects be released.
        shortcut = Nothing
        shortcutParent = Nothing

    End Sub

    Private Sub clb_eventlograte_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles clb_eventlograte.ItemCheck

    End Sub

    Private Sub clb_eventlograte_SelectedIndexChanged(sender As Object, e As EventArgs) Handles clb_eventlograte.SelectedIndexChanged

    End Sub

    Private Sub clb_eventlograte_LostFocus(sender As Object, e As EventArgs) Handles clb_eventlograte.LostFocus
        Dim sEventlogRateBit As String

        sEventlogRateBit = "0"
        For Iptr As Integer = 1 To clb_eventlograte.Items.Count - 1
            If clb_eventlograte.GetItemChecked(Iptr) Then
                sEventlogRateBit = sEventlogRateBit & "|" & Iptr.ToString
            End If
        Next


    End Sub

    Private Sub clb_eventlograte_ItemCheck(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clb_eventlograte.ItemCheck

    End Sub


    Private Sub clb_eventlograte_SelectedValueChanged(sender As Object, e As EventArgs) Handles clb_eventlograte.SelectedValueChanged

    End Sub
End Class
