Imports System.Threading
Imports System.Text
Imports System.Diagnostics
Imports System.IO
Imports System.Globalization.CultureInfo
Imports System.Runtime.InteropServices

Module mod_function

    Public gl_sServiceName As String = "AdvRptSvc"
    Public gl_bPasswordLock As String = False
    Public gl_iEventlogRate As Integer = 0            'Eventlogging Prioritäten
    Public gl_sPrgName As String                      'für verschiedene Dateinamen
    Public gl_sPasswordTmp As String                  'für verschiedene Dateinamen
    Public gl_sPassword As String                     'für verschiedene Dateinamen

    ''' <summary>
    ''' lParam is ByRef so the structure reaches the control by pointer, as LVM_SETBKIMAGE expects.
    ''' </summary>
    Private Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByRef lParam As LVBKIMAGE) As IntPtr
    Private Const LVM_FIRST As Integer = &H1000
    ''' <summary>
    ''' 0x1000 + 68 = 0x1044.
    ''' </summary>
    Private Const LVM_SETBKIMAGE As Integer = LVM_FIRST + 68

    Private Const LVBKIF_SOURCE_URL As Integer = &H2
    Private Const LVBKIF_STYLE_TILE As Integer = &H10

    Private Structure LVBKIMAGE
        Dim ulFlags As Integer
        Dim hbm As IntPtr
        Dim pszImage As String
        Dim cchImageMax As Integer
        Dim xOffsetPercent As Integer
        Dim yOffsetPercent As Integer
    End Structure

    'Funktion zum Öffnen einer Datei mit der zugehörigen Applikation
    'ProgramFile ist nur angegeben, falls die zugehörige Applikation nicht über die 
    'Dateiendung gefunden werden kann
    Public Function OpenDocument(ByVal DocumentFile As String, Optional ByVal ProgramFile As String = "") As Boolean
        Try
            ' Mono's shell execute runs no opener for a document: there the desktop's opener
            ' (xdg-open) is the program that opens the file by its extension.
            If ProgramFile = Nothing AndAlso Environment.OSVersion.Platform = PlatformID.Unix Then ProgramFile = "xdg-open"
            ' A string equals Nothing in VB when it is empty, so the default "" also takes this
            ' branch and the shell opens the file by its extension.
            If ProgramFile = Nothing Then
                System.Diagnostics.Process.Start(DocumentFile)
            Else
                Dim psi As New System.Diagnostics.ProcessStartInfo
                With psi
                    If ProgramFile <> Nothing Then .FileName = ProgramFile
                    ' Quoted so a path with spaces stays one argument.
                    .Arguments = """" & DocumentFile & """"
                    .Verb = "open"
                End With
                System.Diagnostics.Process.Start(psi)
            End If
            Return True
        Catch ex As Exception
            ' Errors are shown to the user and reported as False, never thrown.
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    'Funktion zum Drucken einer Datei mit der zugehörigen Applikation
    'ProgramFile muss explizit angegeben werden, wenn die zugehörige Applikation
    'nicht über die Dateiendung gefunden werden kann
    Public Function PrintDocument(ByVal DocumentFile As String, Optional ByVal ProgramFile As String = "") As Boolean
        'Keine Funktion kann helfen, wenn eine Datei über eine Applikation
        'gedruckt werden soll, welche keine Kommandozeilenparameter zum direkten Druck unterstützt.
        'Der Druck wird deshalb über Tastatureingaben ausgelöst.
        Dim PrintProcess As New System.Diagnostics.Process
        With PrintProcess.StartInfo
            'Die eigentliche Startadresse ist das angegebene Programm,
            'welchem das Dokument zum Druck übergeben wird
            .Arguments = """" & DocumentFile & """"
            .UseShellExecute = True
            ' Sichtbar, damit das Programm den Fokus für die Tastatureingaben bekommt.
            .WindowStyle = ProcessWindowStyle.Normal
            If ProgramFile <> Nothing Then
                .WorkingDirectory = clsFU.GetPathOnly(ProgramFile, True)
                .FileName = ProgramFile
            ElseIf Environment.OSVersion.Platform = PlatformID.Unix Then
                ' As in OpenDocument: under Mono the desktop's opener opens the file by its
                ' extension.
                .FileName = "xdg-open"
            Else
                'ohne ProgramFile öffnet die zugehörige Applikation das Dokument über die Dateiendung
                .FileName = DocumentFile
                .Arguments = ""
            End If
        End With
        'Programm starten und auf Reaktion warten
        'Es muss '^p' versendet werden, um das Dokument zu drucken.
        'Nach Erscheinen der Printbox muss noch einmal 'ENTER' versendet werden...
        With PrintProcess
            ' No Try here: a missing program, or one without a message loop, makes Start or
            ' WaitForInputIdle throw to the caller.
            .Start()
            .WaitForInputIdle()
            ' The three pauses block the calling thread for about 15 seconds. SendKeys goes to
            ' whichever window has focus, so Ctrl+P and Enter reach the started program only if it
            ' is in front by then.
            System.Threading.Thread.Sleep(5000)
            'und als erstes die Tastaturkombination
            'für das Aufrufen der Druckdialogbox
            System.Windows.Forms.SendKeys.Send("^p")
            System.Threading.Thread.Sleep(5000)
            System.Windows.Forms.SendKeys.Send("{ENTER}")
            System.Threading.Thread.Sleep(5000)
            ' Close only releases this Process object; the started program keeps running.
            .Close()
            .Dispose()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Polls the clock with DoEvents instead of sleeping, so other events, clicks included, run
    ''' during the wait. Zero or negative values return after one pass.
    ''' </summary>
    Public Sub Wait(ByVal PMillseconds As Integer)
        Dim timWaitFromTime As Date
        Dim timWaitUntilTime As Date
        Dim boolEndWaitState As Boolean

        timWaitUntilTime = Now()
        timWaitUntilTime = timWaitUntilTime.AddMilliseconds(PMillseconds)
        boolEndWaitState = False

        Do Until boolEndWaitState = True
            timWaitFromTime = Now()
            If timWaitFromTime > timWaitUntilTime Then
                boolEndWaitState = True
            End If
            Application.DoEvents()
        Loop
        timWaitFromTime = Nothing
        timWaitUntilTime = Nothing
    End Sub

    ''' <summary>
    ''' The current process is in the list, so more than one means another instance. Any process
    ''' with the same executable name counts, wherever it was started from.
    ''' </summary>
    Public Function CheckInstanceOfApp() As Boolean
        Dim modName As String = Process.GetCurrentProcess().MainModule.ModuleName
        Dim processName As String = System.IO.Path.GetFileNameWithoutExtension(modName)
        Dim arrProcess() As Process

        arrProcess = Process.GetProcessesByName(processName)

        If arrProcess.Length > 1 Then
            Return True
        End If
        Return False
    End Function

    Public Function fkt_MainRead() As Boolean
        Dim boolReturn As Boolean = True

        ' Must run first: it sets gl_sPathAllUserApplication and gl_sPrgName, from which the ini
        ' and .crc paths are built.
        boolReturn = fkt_ReadVersion()            ' Versionsinfo aus AssemblyInfo lesen
        clsLog.ApplicationName = gl_sAppExeName
        clsLog.PathAllUserApplication = gl_sPathAllUserApplication
        ' Replaces the version result; the Integer return converts 1 to True and 0 to False.
        boolReturn = fkt_ReadRegistrySettings(True)    ' Einlesen der Pfade usw. sowie initale SeriellenNr Prüfung)
        ' Assigned after the registry read because that call loads gl_sEventlogRate from the ini
        ' file.
        clsLog.EventlogRateBit = gl_sEventlogRate

        norviZa.PathAllUserApplication = gl_sPathAllUserApplication     'Pfad muss übergeben werden
        norviZa.EventlogRateBit = gl_sEventlogRate

        Return boolReturn
    End Function

    Public Function fkt_ReadVersion() As Boolean
        Dim boolReturn As Boolean = True
        Dim objTAp As New cls_ThisApp

        gl_sPathApplication = clsFU.AddBackSlash(objTAp.AppPath)                      ' Pfad des aktuell ausgeführten Programms
        gl_sAppExeName = clsFU.GetFileNameOnly(objTAp.ExeName, True)                  ' aktuell ausgeführte Programmname
        gl_sExeName = objTAp.ExeName
        gl_sPrgName = objTAp.PrgName
        gl_sExeVersion = objTAp.ExeVersion
        gl_sLocalPCName = objTAp.LocalPCName
        gl_bAdmin = clsFU.isAdministrator()         ' Prüfung, ob Administrator-Rechte vorhanden sind

        gl_sPathAllUserApplication = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        ' Ends in a backslash so file names can be appended directly, as the .ini and .crc paths
        ' do.
        gl_sPathAllUserApplication = gl_sPathAllUserApplication.ToString & "\" & gl_sPrgName & "\"
        If Directory.Exists(gl_sPathAllUserApplication) = False Then
            Directory.CreateDirectory(gl_sPathAllUserApplication)
        End If

        Return boolReturn
    End Function

    Public Function fkt_ReadRegistrySettings(Optional ByVal bInit As Boolean = False) As Integer
10:     Try
20:         Dim clsReg As New cls_NGSRegistry
30:         Dim objFU As New cls_FileUtilities
            ' Without the ini file, gl_sDAQStandard and gl_sEventlogRate keep their current
            ' values; the licence check and debug flag run either way.
            gl_sIniFile = gl_sPathAllUserApplication & gl_sPrgName & ".ini"

            Dim datFile As String = gl_sIniFile

260:        If objFU.FileExists(datFile) = True Then
370:            gl_sDAQStandard = objFU.INIRead(datFile, "Settings", "DAQStandard", "")
241:            gl_sEventlogRate = objFU.INIRead(gl_sIniFile, "Settings", "EventlogRateBit", "0")
242:            clsLog.EventlogRateBit = gl_sEventlogRate
330:
            End If

            ' ************************************************************************************************
80:         gl_bDemoVersion = Not fkt_SerialCheckOK(Now.Date)      ' Gibt es Seriennummer
250:        gl_bDebug = objFU.FileExists(gl_sPathAllUserApplication & "debug.txt")

            Return 1

        Catch ex As Exception
170:        dy_sErrorMessage = "Error line: " & Err.Erl
180:        clsLog.Eventlog("fkt_ReadRegistrySettings", dy_sErrorMessage & vbCrLf & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
190:
            ' Err.Erl reports the last numeric line label passed, so the labels in this function
            ' must stay for the log to locate the error.
            Return 0

        End Try
    End Function

    ' ************************************************************************************************************
    ' *************************          CRYPTO FUNCTIONS         ************************************************
    ' ************************************************************************************************************
    Public Function fkt_PasswortSave(ByVal dy_sPassword As String) As Boolean
        ' Password, serial and name share the .crc file as keys c1, c2 and c3 of section crypt.
        Dim dy_sfile As String = gl_sPathAllUserApplication & gl_sPrgName & ".crc"

        clsFU.INIWrite(dy_sfile, "crypt", "c1", dy_sPassword)

        Return True
    End Function

    Public Function fkt_PasswortRead() As Boolean
        Dim boolReturn As Boolean = False
        Dim dy_sfile As String = gl_sPathAllUserApplication & gl_sPrgName & ".crc"

        gl_sPassword = clsFU.INIRead(dy_sfile, "crypt", "c1", "")
        ' True only when a nonempty value is stored.
        If gl_sPassword.Length > 0 Then boolReturn = True

        Return boolReturn
    End Function

    Public Function fkt_SerialSave(ByVal dy_sSerial As String, ByVal dy_sName As String) As Boolean
        Dim datFile As String = gl_sPathAllUserApplication & gl_sPrgName & ".crc"

        clsFU.INIWrite(datFile, "crypt", "c2", dy_sSerial)
        clsFU.INIWrite(datFile, "crypt", "c3", dy_sName)

        Return True
    End Function

    Public Function fkt_SerialRead() As Boolean
        Dim boolReturn As Boolean = False
        Dim datFile As String = gl_sPathAllUserApplication & gl_sPrgName & ".crc"

        gl_sLicenceSerialno = clsFU.INIRead(datFile, "crypt", "c2", "")
        gl_sLicenceName = clsFU.INIRead(datFile, "crypt", "c3", "")
        If gl_sLicenceSerialno.Length > 0 Then boolReturn = True

        Return boolReturn
    End Function

    ''' <summary>
    ''' An empty argument makes it read the stored serial and name; with none stored it returns
    ''' False before the option bits, leaving the licence flags unchanged. Options and date are
    ''' evaluated even when no program ID matched. With the 90-day bit set, only the date decides:
    ''' it passes while the licence date is on or after dDate.
    ''' </summary>
    Public Function fkt_SerialCheckOK(ByVal dDate As Date, Optional ByVal sSerial As String = "", Optional ByVal sName As String = "") As Boolean

10:     Dim strMsg As New StringBuilder
20:     strMsg.Append("mod_function.fkt_SerialCheckOK").AppendLine()

50:     Dim boolCheckResult As Boolean = False
30:     Try
40:
60:         If sSerial.Length = 0 OrElse sName.Length = 0 Then
70:             If Not fkt_SerialRead() Then
80:                 Return False
                End If
100:
            End If

110:        If sSerial.Length = 0 Then sSerial = gl_sLicenceSerialno
120:        If sName.Length = 0 Then sName = gl_sLicenceName
431:        strMsg.Append(gl_sLicenceSerialno & vbCrLf & gl_sLicenceName).AppendLine()

130:        Dim Lic As yadvlic.cls_mainLic
            'create object
            Lic = New yadvlic.cls_mainLic
            'Values:
            'value1 Company name as string {IN}
            'value2 ProgamID as string {IN}
            'value3 Licence-No as string {IN}
            'value4 Licence Nr (crypted) as string{OUT}
            'value5 Options as Integer {OUT} (Usage as Bitstream , Option 1=1 , Option 2=2 , Option 3=4 etc.)
            'value6 expire date as date {OUT}
            'deallocate memory - not necessary because the GC makes this

            Dim intI As Integer
140:        For intI = 0 To gl_sLicenceProgID.Length - 1
150:            If Lic.checklic(sName, gl_sLicenceProgID(intI), sSerial, gl_sLicenceSerialnoCry, gl_iLicenceOptionen, gl_sLicenceDate) = 0 Then
160:                boolCheckResult = True
170:                Exit For
                End If
190:
            Next intI

200:        Dim binOptions As BitArray = New BitArray(New Integer() {gl_iLicenceOptionen})

210:        For intI = 0 To binOptions.Count - 1
220:            Select Case intI
                    ' Bit 0 is the lowest bit of gl_iLicenceOptionen; 5 (binary 101) sets 90 days
                    ' and Option3 and clears OneProject. Bits above 5 are ignored.
                    Case 0 : gl_bLicence90Days = binOptions(intI)
230:
                    Case 1 : gl_bLicenceOneProject = binOptions(intI)
240:
                    Case 2 : gl_bLicenceOption3 = binOptions(intI)
250:
                    Case 3 : gl_bLicenceOption4 = binOptions(intI)
260:
                    Case 4 : gl_bLicenceOption5 = binOptions(intI)
270:
                    Case 5 : gl_bLicenceWelbetorOnly = binOptions(intI)
280:
                End Select
290:
            Next intI

300:        If gl_bLicence90Days = True Then
310:            'Lizenz für 90 Tage
320:            Dim dTempDate As Date = CDate(String.Format(CDate("20" & gl_sLicenceDate.Substring(0, 2) & "/" & gl_sLicenceDate.Substring(2, 2) & "/" & gl_sLicenceDate.Substring(4, 2)), "short date"))

330:            If DateDiff(DateInterval.Day, dDate, dTempDate) > -1 Then
340:                boolCheckResult = True
350:
                Else
360:                boolCheckResult = False
370:
                End If
380:
            End If

390:        If gl_sLicenceSerialno <> gl_sLicenceSerialnoCry And boolCheckResult = True Then
400:            fkt_SerialSave(gl_sLicenceSerialnoCry, gl_sLicenceName)
410:
            End If
420:

        Catch ex As Exception
430:        strMsg.Append("Error line: " & CStr(Err.Erl)).AppendLine()
440:        strMsg.Append(ex.ToString).AppendLine()
450:        clsLog.Eventlog(strMsg, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

            ' A licence date shorter than six characters or not forming a valid date also lands
            ' here.
            boolCheckResult = False
460:
        End Try

470:    Return boolCheckResult

    End Function

    ''' <summary>
    ''' Raw recorder value with its decimal point applied: AddDecimal(1234, 2) gives 12.34.
    ''' </summary>
    Public Function AddDecimal(ByVal dValue As Double, ByVal iDecPoint As Integer) As Double
        Return dValue / 10 ^ iDecPoint
    End Function

    ''' <summary>
    ''' True when dDate lies between dStart and dEnd; bInclusive lets the two bounds count.
    ''' </summary>
    Public Function fkt_IsDateBetween(ByVal dDate As Date, ByVal dStart As Date, ByVal dEnd As Date, Optional ByVal bInclusive As Boolean = True) As Boolean
        If bInclusive Then Return dDate >= dStart AndAlso dDate <= dEnd
        Return dDate > dStart AndAlso dDate < dEnd
    End Function

    ' **************************************************************************************
    ' *******************************  LEFT/RIGHT BUGS *************************************
    ' **************************************************************************************

    Public Function Left(ByVal sText As String, ByVal nLen As Integer) As String
        ' Lengths beyond the text are clamped, so Left("abc", 5) gives "abc"; a Nothing text
        ' throws instead of giving an empty string.
        If nLen > sText.Length Then nLen = sText.Length
        Return sText.Substring(0, nLen)
    End Function
    Public Function Right(ByVal sText As String, ByVal nLen As Integer) As String
        If nLen > sText.Length Then nLen = sText.Length
        ' Right("abcd", 2) gives "cd".
        Return sText.Substring(sText.Length - nLen)
    End Function

    Public Function SetListViewBackgroundImage(ByVal ListView As ListView, ByVal BackgroundImageFileName As String) As Boolean
        Dim lvb As LVBKIMAGE
        lvb.pszImage = BackgroundImageFileName
        lvb.cchImageMax = Len(lvb.pszImage)
        lvb.ulFlags = LVBKIF_SOURCE_URL Or LVBKIF_STYLE_TILE
        ' A nonzero result from the control converts to True.
        Return SendMessage(ListView.Handle, LVM_SETBKIMAGE, IntPtr.Zero, lvb).ToInt32
    End Function

    Public Function SetListBoxBackgroundImage(ByVal Listbox As ListBox, ByVal BackgroundImageFileName As String) As Boolean
        Dim lvb As LVBKIMAGE
        lvb.pszImage = BackgroundImageFileName
        lvb.cchImageMax = Len(lvb.pszImage)
        lvb.ulFlags = LVBKIF_SOURCE_URL Or LVBKIF_STYLE_TILE
        Return SendMessage(Listbox.Handle, LVM_SETBKIMAGE, IntPtr.Zero, lvb).ToInt32
    End Function

End Module
