' Reads the operating-log entries of a recorder data file through the DllDXP routines and turns
' each entry into display strings. Each entry yields a date and time, an input type with an
' error/message/warning prefix, a long action text looked up in a language .bin ini file, a short
' action label and a filtered user name. DXPGetOperatingLogInf either works on a handle the caller
' already opened or opens the file and closes it itself. It relies on shared variables (lError,
' logTime, opeID, errNo and others) that the DllDXP calls fill by reference, so their values
' belong to the most recent call. DisplayTimeDXP separately turns a recorder second count plus 125
' ms ticks into date/time text and a Unix timestamp.
Option Strict Off
Option Explicit On

Imports norviza.mod_function
Imports norviza.mod_globalvariable
Imports Microsoft.VisualBasic.Compatibility

Partial Module DllDXPFileAccess

    ''' <summary>
    ''' Fills the output arrays for entries 0 to lOpeLogNum - 1, where lOpeLogNum is read as an
    ''' input count and never written back. Every array must already hold at least lOpeLogNum
    ''' elements, because each is indexed directly without being resized. Any exception, including a
    ''' failed open or an index out of range, is logged and swallowed. The caller then gets no
    ''' error, and the arrays keep whatever was filled before the failure.
    ''' </summary>
    Friend Sub DXPGetOperatingLogInf(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lOpeLogNum As Integer, ByRef sOpeDate() As String, ByRef sOpeTime() As String, ByRef lLogNo() As Integer, ByRef lLogNoSerial() As Integer, ByRef lConfigSerial() As Integer, ByRef lDataNo() As Integer, ByRef sInputType() As String, ByRef sOpeAction() As String, ByRef sOpeActionShort() As String, ByRef sUserName() As String)
        ' ********************************************************************************
        ' Description: 	Funktion gibt die Betriebszustände zurück
        '
        ' Parameters:	lHandle     - Handle der Datei (Wenn 0 dann Datei öffnen und am Ende wieder schließen)
        '               sFileName   - Datei, in der gesucht wird
        '               lOpeLogNum  - Anzahl der gefundenen Datensätze
        '               sOpeDate    - Datum, an dem der Meldung ausgegeben wurde
        '               sOpeTime    - Zeitpunkt, an dem er ausgegeben wurde
        '               lLogNo      - Lufende Nummer, nicht Seriennummer, wie oft die Meldung bereits berechnet wurde, z.B. wenn einzelne Kanäle alarmieren und daher die Meldung 2* hintereinande
        '               lLogNoSerial- Serielle Meldungsnummer FIFO
        '               lConfigSerial-um was für eine Meldung es sich handelt
        '               lDataNo-    wie oft Messdaten und Maximum bisher
        '               sInputType  - Art des Inputs
        '              sOpeAction  - Betriebszustand
        '      sUserName   - Angemeldeter Benutzer
        '
        ' ********************************************************************************

        Dim sTmp As String

        ' Handle actually used for the reads; it is either the caller's lHandle or the one
        ' returned by DllDXPopenReadFile.
        Dim lHandleNo As Integer

        Dim dTmp As Date

        ' Receive the formatted date and time from ConvertRecorderTimeInSecToDateTime for the
        ' current entry before they are copied into sOpeDate and sOpeTime.
        Dim s_sDAQLogDate As String
        Dim s_sDAQLogTime As String

        ' Collects the method name, file name and each looked-up string so the event-log entry
        ' written in the Catch shows the context of a failure.
        Dim sbLog As System.Text.StringBuilder
        Dim lStep As Integer = 10
        sbLog = New System.Text.StringBuilder
        lStep = 20
        sbLog.Append("DllDXPFileAccess.DXPGetOperatingLogInf").AppendLine()
        lStep = 30
        sbLog.Append(sFileName).AppendLine()
        lStep = 40

        Try

            lStep = 50
            lStep = 70

            lStep = 80
            lStep = 90

            ' The lookup file name is the base name of gl_sLanguageFile from clsFU.GetFileNameOnly
            ' with ".bin" appended, placed under gl_sPathApplication. The same file serves both
            ' the DXPErrorWarning and DXPMessages sections below.
            dy_ininame = clsFU.GetFileNameOnly(gl_sLanguageFile, False) & ".bin"
            lStep = 100
            dy_ininame = gl_sPathApplication & dy_ininame
            lStep = 110
            'Check if ini file is existing
            If Not clsFU.FileExists(dy_ininame) Then
                lStep = 120
                ' If the language-specific file is missing, the English file in the application
                ' path is used instead, so lookups still have a source.
                dy_ininame = gl_sPathApplication & "english.bin"
                lStep = 130
            End If
            lStep = 140

            lHandleNo = lHandle
            lStep = 150
            ' A handle of 0 means the caller has no open file, so the file is opened here and must
            ' also be closed here at the end or in the Catch.
            If lHandle = 0 Then

                'Datei öffnen (enthält nur die Konfigurationsdaten)
                lStep = 160
                lError = DllDXPopenReadFile(sFileName, fileType, lHandleNo)
                lStep = 170
                ' A nonzero open result is turned into an IOException, so control jumps straight
                ' to the Catch, which logs the code text such as "DllDXPopenReadFile: 3".
                If lError <> DllDXP_FRet_noError Then Throw New System.IO.IOException("DllDXPopenReadFile: " & CStr(lError))
            End If
            ' Among other values, this call supplies timeChange, which is passed to
            ' ConvertRecorderTimeInSecToDateTime for every entry below.
            lError = DllDXPgetCnctInfo(lHandleNo, strSerialNo.Value, startDataNo, endDataNo, startDataTime, startDataTime125ms, endDataTime, endDataTime125ms, fileType, timeChange, startFactor, endFactor, batSerial, dataSaveAbuNo, dataSaveRelaNo, convertFlag, saveType)
            lStep = 180

            lStep = 190
            ' With lOpeLogNum of 0 or less the loop body never runs and only the open/close
            ' handling takes place.
            For lLoop As Integer = 0 To lOpeLogNum - 1
                lStep = 200
                ' Fills the shared variables for entry lLoop; everything written into the arrays
                ' below comes from these values.
                lError = DllDXPgetEachOpeLoginf(lHandleNo, lLoop, logTime, logTime125, logSerial, configSerial, dataNo, inputType, opeID, userName.Value, errNo, FileName.Value)
                lStep = 210
                ' lLogNo receives the position in the loop, not a value read from the file; the
                ' file's own sequence number goes to lLogNoSerial.
                lLogNo(lLoop) = lLoop
                lStep = 220
                lLogNoSerial(lLoop) = logSerial
                lStep = 230
                lConfigSerial(lLoop) = configSerial
                lStep = 240
                lDataNo(lLoop) = dataNo
                lStep = 250
                ' The prefix is built in three steps, each keeping the previous result unless its
                ' range matches. errNo 0 or below gives "", 1 to 499 gives "Error: ", 500 to 599
                ' gives "Message: ", and 600 or more gives "Warning: ". For example, errNo 520
                ' yields "" at the first step, "Message: " at the second, and the third step keeps
                ' it.
                sTmp = IIf(errNo > 0 And errNo < 500, "Error: ", "")
                lStep = 260
                sTmp = IIf(errNo >= 500 And errNo < 600, "Message: ", sTmp)
                lStep = 270
                sTmp = IIf(errNo >= 600, "Warning: ", sTmp)
                lStep = 280

                ' The prefix is combined with a text for the input kind. Literal 11 maps to
                ' "Auto", and a value matching no case gives "unknown -" followed by the number.
                Select Case inputType
                    Case DllDXP_FLog_kindKeyIn
                        sInputType(lLoop) = sTmp & "Key operation"
                        lStep = 290
                    Case DllDXP_FLog_kindRemote
                        sInputType(lLoop) = sTmp & "Remote control"
                        lStep = 300
                    Case DllDXP_FLog_kindUserKey
                        sInputType(lLoop) = sTmp & "User key"
                        lStep = 310
                    Case DllDXP_FLog_kindCommu
                        sInputType(lLoop) = sTmp & "Comm. entry"
                        lStep = 320
                    Case 11
                        sInputType(lLoop) = sTmp & "Auto"
                        lStep = 330
                    Case Else
                        sInputType(lLoop) = sTmp & "unknown -" & CStr(inputType)
                        lStep = 340
                End Select
                lStep = 350

                ' Entries with a positive errNo are described by their error code. All other
                ' entries are described by their operation ID, using a different ini section and
                ' short label.
                If errNo > 0 Then
                    lStep = 360
                    ' Looks up the DXPErrorWarning entry keyed by the error number, with "0" as
                    ' the default when the key is absent. The raw value is logged before decoding.
                    dy_sTmpString = clsFU.INIRead(dy_ininame, "DXPErrorWarning", CStr(errNo), "0")
                    lStep = 370
                    sbLog.Append("dy_sTmpString:" & dy_sTmpString).AppendLine()
                    lStep = 380
                    sbLog.Append("errNo:" & CStr(errNo)).AppendLine()

                    lStep = 390
                    ' The ini value is stored as hex text and decoded with fkt_HEXtoASCII into the
                    ' displayed long text.
                    sOpeAction(lLoop) = fkt_HEXtoASCII(dy_sTmpString)
                    lStep = 400
                    ' The short label is just the code number, e.g. errNo 512 gives "Code512".
                    sOpeActionShort(lLoop) = "Code" & CStr(errNo)
                    lStep = 410
                Else
                    lStep = 420
                    ' Looks up the DXPMessages entry keyed by opeID, with "0" as the default.
                    dy_sTmpString = clsFU.INIRead(dy_ininame, "DXPMessages", CStr(opeID), "0")
                    lStep = 430
                    sbLog.Append("dy_sTmpString:" & dy_sTmpString).AppendLine()
                    lStep = 440
                    sbLog.Append("opeID:" & CStr(opeID)).AppendLine()

                    lStep = 450
                    sOpeAction(lLoop) = fkt_HEXtoASCII(dy_sTmpString)
                    lStep = 460

                    ' Maps opeID 0 to 58 to fixed short labels that do not depend on the language
                    ' file. Both 2 and 35 give "UserLocked", and both 45 and 46 give "CCSet##".
                    Select Case opeID
                        Case 0
                            sOpeActionShort(lLoop) = "Login"
                            lStep = 470
                        Case 1
                            sOpeActionShort(lLoop) = "Logout"
                            lStep = 480
                        Case 2
                            sOpeActionShort(lLoop) = "UserLocked"
                            lStep = 490
                        Case 3
                            sOpeActionShort(lLoop) = "MemStart"
                            lStep = 500
                        Case 4
                            sOpeActionShort(lLoop) = "MemStop"
                            lStep = 510
                        Case 5
                            sOpeActionShort(lLoop) = "AlarmACK"
                            lStep = 520
                        Case 6
                            sOpeActionShort(lLoop) = "Message"
                            lStep = 530
                        Case 7
                            sOpeActionShort(lLoop) = "Manual"
                            lStep = 540
                        Case 8
                            sOpeActionShort(lLoop) = "Trigger"
                            lStep = 550
                        Case 9
                            sOpeActionShort(lLoop) = "MathStart"
                            lStep = 560
                        Case 10
                            sOpeActionShort(lLoop) = "MathStop"
                            lStep = 570
                        Case 11
                            sOpeActionShort(lLoop) = "MathReset"
                            lStep = 580
                        Case 12
                            sOpeActionShort(lLoop) = "MathACK"
                            lStep = 590
                        Case 13
                            sOpeActionShort(lLoop) = "Snapshot"
                            lStep = 600
                        Case 14
                            sOpeActionShort(lLoop) = "MailStart"
                            lStep = 610
                        Case 15
                            sOpeActionShort(lLoop) = "MailStop"
                            lStep = 620
                        Case 16
                            sOpeActionShort(lLoop) = "DispSave"
                            lStep = 630
                        Case 17
                            sOpeActionShort(lLoop) = "EventSave"
                            lStep = 640
                        Case 18
                            sOpeActionShort(lLoop) = "DispLoad"
                            lStep = 650
                        Case 19
                            sOpeActionShort(lLoop) = "EventLoad"
                            lStep = 660
                        Case 20
                            sOpeActionShort(lLoop) = "ConfChng"
                            lStep = 670
                        Case 21
                            sOpeActionShort(lLoop) = "NewTime"
                            lStep = 680
                        Case 22
                            sOpeActionShort(lLoop) = "TimeChg"
                            lStep = 690
                        Case 23
                            sOpeActionShort(lLoop) = "TimeAdj"
                            lStep = 700
                        Case 24
                            sOpeActionShort(lLoop) = "BlackOut"
                            lStep = 710
                        Case 25
                            sOpeActionShort(lLoop) = "Recover"
                            lStep = 720
                        Case 26
                            sOpeActionShort(lLoop) = "LdOpInf"
                            lStep = 730
                        Case 27
                            sOpeActionShort(lLoop) = "Clear1"
                            lStep = 740
                        Case 28
                            sOpeActionShort(lLoop) = "Clear2"
                            lStep = 750
                        Case 29
                            sOpeActionShort(lLoop) = "Clear3"
                            lStep = 760
                        Case 30
                            sOpeActionShort(lLoop) = "LoginLoad"
                            lStep = 770
                        Case 31
                            sOpeActionShort(lLoop) = "PowerOff"
                            lStep = 780
                        Case 32
                            sOpeActionShort(lLoop) = "PowerOn"
                            lStep = 790
                        Case 33
                            sOpeActionShort(lLoop) = "BatchNoSet"
                            lStep = 800
                        Case 34
                            sOpeActionShort(lLoop) = "LotNoSet"
                            lStep = 810
                        Case 35
                            sOpeActionShort(lLoop) = "UserLocked"
                            lStep = 820
                        Case 36
                            sOpeActionShort(lLoop) = "EngLoad"
                            lStep = 830
                        Case 37
                            sOpeActionShort(lLoop) = "SysLoad"
                            lStep = 840
                        Case 38
                            sOpeActionShort(lLoop) = "EngSet"
                            lStep = 850
                        Case 39
                            sOpeActionShort(lLoop) = "SysSet"
                            lStep = 860
                        Case 40
                            sOpeActionShort(lLoop) = "LoginSet"
                            lStep = 870
                        Case 41
                            sOpeActionShort(lLoop) = "Log&SysSet"
                            lStep = 880
                        Case 42
                            sOpeActionShort(lLoop) = "Eng&SysSet"
                            lStep = 890
                        Case 43
                            sOpeActionShort(lLoop) = "Log&EngSet"
                            lStep = 900
                        Case 44
                            sOpeActionShort(lLoop) = "AllSet"
                            lStep = 910
                        Case 45
                            sOpeActionShort(lLoop) = "CCSet##"
                            lStep = 920
                        Case 46
                            sOpeActionShort(lLoop) = "CCSet##"
                            lStep = 930
                        Case 47
                            sOpeActionShort(lLoop) = "EngSave"
                            lStep = 940
                        Case 48
                            sOpeActionShort(lLoop) = "SysSave"
                            lStep = 950
                        Case 49
                            sOpeActionShort(lLoop) = "ErrorXXX"
                            lStep = 960
                        Case 50
                            sOpeActionShort(lLoop) = "WarningXXX"
                            lStep = 970
                        Case 51
                            sOpeActionShort(lLoop) = "UsrLockACK"
                            lStep = 980
                        Case 52
                            sOpeActionShort(lLoop) = "ChgPasswd"
                            lStep = 990
                        Case 53
                            sOpeActionShort(lLoop) = "ConctClose"
                            lStep = 1000
                        Case 54
                            sOpeActionShort(lLoop) = "FileGet"
                            lStep = 1010
                        Case 55
                            sOpeActionShort(lLoop) = "FilePut"
                            lStep = 1020
                        Case 56
                            sOpeActionShort(lLoop) = "MemorySave"
                            lStep = 1030
                        Case 57
                            sOpeActionShort(lLoop) = "A/DCalDisp"
                            lStep = 1040
                        Case 58
                            sOpeActionShort(lLoop) = "A/DCalExec"
                            lStep = 1050
                        Case Else
                            lStep = 1060
                            ' For an opeID outside 0 to 58, both strings are overwritten,
                            ' replacing the ini text already decoded into sOpeAction; opeID 60
                            ' gives "unknown-60" in both.
                            sOpeActionShort(lLoop) = "unknown-" & CStr(opeID)
                            lStep = 1070
                            sOpeAction(lLoop) = "unknown-" & CStr(opeID)
                            lStep = 1080
                    End Select
                    lStep = 1090
                End If
                lStep = 1100
                ' The user name read from the file is passed through fkt_StrFilter with the
                ' character set shown before it is stored.
                sUserName(lLoop) = DllDXFileAccess.fkt_StrFilter(userName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                lStep = 1110

                ' logTime125 counts 125 ms ticks, so multiplying by 125 gives milliseconds, e.g. 3
                ' ticks gives 375. Only the date and time strings of this conversion are used.
                Call ConvertRecorderTimeInSecToDateTime(logTime, logTime125 * 125, dTmp, 0, timeChange, s_sDAQLogDate, "", s_sDAQLogTime, "", "", 0)
                lStep = 1160
                sOpeDate(lLoop) = s_sDAQLogDate
                lStep = 1170
                sOpeTime(lLoop) = s_sDAQLogTime
                lStep = 1180

            Next lLoop
            lStep = 1190

            ' Closes the file only when it was opened in this call, so a handle the caller passed
            ' in stays open and remains the caller's to close.
            If lHandle = 0 Then DllDXPcloseReadFile(lHandleNo)
            lStep = 1200
        Catch ex As Exception
            lStep = 1210
            ' Adds the error details to the collected context, and the whole text is written to
            ' the event log as an error entry.
            sbLog.Append("Error line: " & Err.Erl).AppendLine()
            lStep = 1220
            sbLog.Append(ex.ToString).AppendLine()
            lStep = 1230
            clsLog.Eventlog(sbLog, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            lStep = 1240
            ' The Catch repeats the close so a handle opened here is not left open after a
            ' failure. The nonzero check avoids closing when the open itself never produced a
            ' handle.
            If lHandle = 0 And lHandleNo <> 0 Then DllDXPcloseReadFile(lHandleNo)
        End Try

    End Sub

    ''' <summary>
    ''' Splits timeSec into calendar parts with DllDXADVtoDateTime and builds the date, time and
    ''' millisecond strings through the optional ByRef parameters. It returns the Unix timestamp of
    ''' the combined text. timemsec is a count of 125 ms ticks, not milliseconds.
    ''' </summary>
    Friend Function DisplayTimeDXP(ByVal timeSec As Integer, ByVal timemsec As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "", Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "") As Integer
        ' ********************************************************************************
        '   Description:	Time calculation
        '
        '   Parameters:
        '       timeSec		- seconds
        '       timemsec	- msec
        '		sDate		- calculated date
        '		sTime		- calculated time
        '
        '   Returns:
        '		dateTimeUnix - calculated Unixtimestamp
        ' ********************************************************************************

        Dim year As Integer
        Dim month As Integer
        Dim day As Integer
        Dim hour As Integer
        Dim minute As Integer
        Dim second As Integer
        Dim dateTimeUnix As Integer

        'Get date / time
        DllDXADVtoDateTime(timeSec, year, month, day, hour, minute, second)

        ' CDate parses the "year/month/day" text using the current culture.
        ' The date is converted with gl_CultureOriginal and then formatted as a short date string.
        sDate = System.Convert.ToDateTime(CDate(CStr(year) & "/" & CStr(month) & "/" & CStr(day)), gl_CultureOriginal).ToShortDateString
        ' Str puts a leading space before a non-negative number, which Trim removes; 5 ticks gives
        ' "625".
        sTimeMsec = Trim(Str(timemsec * 125))
        ' The format string is sTimeMsec itself and has no placeholder, so the "000" argument has
        ' no effect and the value stays as it is, e.g. 0 ticks gives "0".
        sTimeMsec = String.Format(sTimeMsec, "000")
        ' The text is used as a format string without placeholders, so "Long Time" has no effect
        ' and the parts stay unpadded, e.g. 9, 5 and 3 give "9:5:3".
        sTimeEasy = String.Format(CStr(hour) & ":" & CStr(minute) & ":" & CStr(second), "Long Time")
        sTime = sTimeEasy & "." & sTimeMsec
        ' Example result: the short date, a space, then "9:5:3.625"; this text is what is parsed
        ' back for the timestamp.
        sDateTime = sDate & " " & sTime
        ' The composed text is parsed back with CDate, so sDate and sTime must stay in a form the
        ' current culture can read.
        'Umwandeln in Unixzeit
        dateTimeUnix = cls_convert.DateTimeToUnixTimestamp(CDate(sDateTime))

        ' The return value comes only from cls_convert.DateTimeToUnixTimestamp applied to the
        ' re-parsed text, not directly from timeSec.
        DisplayTimeDXP = dateTimeUnix

        'ENDE Umwandeln in Unixzeit

    End Function

End Module
