' Reads the header summary and the group and channel layout of recorder data files through the
' DllDXADV reader calls, turning raw numeric codes and fixed-length text buffers into display
' strings and arrays. Both reading routines accept an existing file handle or, when the handle is
' 0, open the named file themselves and close it on both the normal and the error path. The reader
' calls write into module-level buffers and numeric variables, so a value stays there until a
' later call overwrites it or sub_DXAClearValues resets it. Failures are not thrown but written to
' the event log with the numeric label last reached.
Option Strict Off
Option Explicit On

Imports System.Text
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module DllDXADVFileAccess
    ''' <summary>
    ''' Fixed-length buffers for the reader calls to fill with text; each width is the most
    ''' characters that field can hold. They live at module level, so every call shares and
    ''' overwrites them.
    ''' </summary>
    Dim outFileName As New VB6.FixedLengthString(256)
    Dim serialNo As New VB6.FixedLengthString(16)
    ''' <summary>
    ''' Upper bound 16 gives 17 bytes; the connection-info call receives only its first element.
    ''' </summary>
    Dim GUID(16) As Byte
    Dim hardName As New VB6.FixedLengthString(16)
    Dim fileText As New VB6.FixedLengthString(50)
    Dim startUser As New VB6.FixedLengthString(20)
    Dim stopUser As New VB6.FixedLengthString(20)
    Dim batchName As New VB6.FixedLengthString(32)
    Dim title As New VB6.FixedLengthString(20)
    Dim text As New VB6.FixedLengthString(30)
    Dim userName As New VB6.FixedLengthString(20)
    Dim comment As New VB6.FixedLengthString(50)
    Dim msgStr As New VB6.FixedLengthString(32)
    Dim name As New VB6.FixedLengthString(16)
    Dim chname As New VB6.FixedLengthString(32)
    Dim tag As New VB6.FixedLengthString(32)
    Dim [Unit] As New VB6.FixedLengthString(6)

    Dim subLogString As New VB6.FixedLengthString(64)
    Dim logUserName As New VB6.FixedLengthString(24)
    Dim actionInfoString As New VB6.FixedLengthString(24)
    Dim signUserName As New VB6.FixedLengthString(24)
    Dim signComment As New VB6.FixedLengthString(40)

    ''' <summary>
    ''' Resets every module-level numeric result to 0 and the derived strings to empty, so a new
    ''' read cannot show values left over from an earlier file.
    ''' </summary>
    Friend Sub sub_DXAClearValues()
        startTime = 0
        startmsec = 0
        endTime = 0
        endmsec = 0
        fileType = 0
        timeChangeCnt = 0
        startFactor = 0
        endFactor = 0
        FileNo = 0
        HH = 0
        MM = 0
        YY = 0
        DD = 0
        MI = 0
        SS = 0
        langCode = 0
        tagChannel = 0
        dstFlag = 0
        timeZone = 0
        logDigit = 0
        crcStatus = 0
        dataNum = 0
        trig_msec = 0
        trigIdx = 0
        trigTime = 0
        interval = 0
        channelNum = 0
        alarmEventNum = 0
        alarmLevelNum = 0
        startAction = 0
        stopAction = 0
        batchValidFlag = 0
        CmtTime = 0
        Cmtmsec = 0
        messageNum = 0
        actTime = 0
        msgTime = 0
        msgNo = 0
        dataIdx = 0
        action = 0
        msgmsec = 0
        actmsec = 0
        groupNum = 0
        chNumPerGroup = 0
        channelNumInGroup = 0
        groupNo = 0
        groupValidFlag = 0
        chIdx = 0
        tripBSw = 0
        show = 0
        tripASw = 0
        yaxisShow = 0
        tripA = 0.0#
        min = 0.0#
        max = 0.0#
        tripB = 0.0#
        minPos = 0
        maxPos = 0
        Color = 0
        yAxis = 0
        mathChNum = 0
        totalNum = 0
        measChNum = 0
        extChNum = 0
        chType = 0
        dataType = 0
        decPnt = 0
        logMin = 0
        linScl = 0
        logMax = 0
        chIndex = 0
        maxnum = 0
        alarmType = 0
        alarmmsec = 0
        scanDataNo = 0
        channelNo = 0
        alarmTime = 0
        Level = 0
        alarmaction = 0

        sTimeDate = ""
        sTimeTime = ""
        sBatchCMMTusername = ""
        dy_sFileType = ""
        lChannelDecPoint = ""
    End Sub
    ''' <summary>
    ''' Builds three parallel arrays indexed by group number: the filtered group name, its channel
    ''' count, and a comma-separated list of channel numbers. It asks for the group count, then for
    ''' each group reads its header and probes ten channel slots. Arrays grow only for valid groups,
    ''' using ReDim Preserve so earlier entries survive. Nothing is returned on failure; the arrays
    ''' keep whatever was filled before the error.
    ''' </summary>
    Friend Sub DXADVGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
        Dim lFileHandle As Integer
        Dim i As Integer
        Dim lChIdx As Integer
        Dim sChname As String
        Dim lChno As Short
10:
        Dim sError As New StringBuilder
20:
        sError.Append("DllDXADVFileAccess.DXADVGetGroupInfo").AppendLine()
30:
        sError.Append(sFileName).AppendLine()
50:
40:
        Try
60:
70:
80:
            ' CInt throws for a handle outside the Integer range; that exception lands in the
            ' Catch, which does not close anything because the handle is non-zero.
            lFileHandle = CInt(lhandle)
90:
            ' A zero handle means the caller has no open file, so this routine opens it and is
            ' responsible for closing it.
            If lhandle = 0 Then
                DllDXADVOpenReadFile(sFileName, lFileHandle)
            End If
100:
            DllDXADVGetGroupNumInfo(lFileHandle, groupNum, chNumPerGroup)
110:
            For i = 0 To groupNum - 1
120:
                ' Clears the name buffer so a short name from this group does not keep trailing
                ' text from the previous one.
                name.Value = ""
130:
                DllDXADVGetGroupInfo(lFileHandle, i, name.Value, channelNumInGroup, groupNo, groupValidFlag)
140:
                If groupValidFlag <> 0 Then
150:
                    ReDim Preserve arGroupName(i)
160:
                    ReDim Preserve arGroupChannelCount(i)
170:
                    ReDim Preserve arGroupChannel(i)
180:
                    arGroupName(i) = DllDXFileAccess.fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
190:
                    arGroupChannelCount(i) = channelNumInGroup
200:
                End If
                groupIdx = i
210:
                ' Slots 0 to 9 are probed for every group, whatever chNumPerGroup reports, and
                ' whether or not the group is valid.
                For lChIdx = 0 To 9
220:
                    chIdxInGr = lChIdx
230:
                    DllDXADVGetGroupChInfo(lFileHandle, groupIdx, chIdxInGr, chIdx, show, min, max, minPos, maxPos, tripASw, tripBSw, tripA, tripB, Color, yaxisShow, yAxis)
240:
                    ' A negative channel index marks an empty slot, which adds nothing to the
                    ' list.
                    If chIdx >= 0 Then
250:
                        chIndex = chIdx
260:
                        ' This call also overwrites min, max, Color and yAxis, which the
                        ' group-slot call just set, so afterwards they hold the channel's values.
                        DllDXADVGetChannelInfo(lFileHandle, chIndex, chType, dataType, chname.Value, tag.Value, [Unit].Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
270:
                        sChname = DllDXFileAccess.fkt_StrFilter(chname.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
280:
                        ' Filters the name with only digits allowed, and Val turns the result into
                        ' a number; for example, a filtered text of "012" gives 12.
                        lChno = CShort(Val(DllDXFileAccess.fkt_StrFilter(sChname, "0123456789", True)))
290:
                        ' Appends with a trailing comma, so three channels 1, 2 and 5 give
                        ' "1,2,5,", and the caller must allow for the final empty item.
                        arGroupChannel(i) &= lChno & ","
300:
                    End If
310:
                Next
320:
            Next
330:
            ' Only a handle opened here is closed; a caller's handle stays open for further calls.
            If lhandle = 0 Then
                DllDXADVCloseFile(lFileHandle)
            End If
340:

        Catch ex As Exception
            If lhandle = 0 Then
                DllDXADVCloseFile(lFileHandle)
            End If
350:
            ' Err.Erl reports the last numeric label passed before the failure, which is why every
            ' step carries one.
            sError.Append("Error line: " & Err.Erl).AppendLine()
360:
            sError.Append(ex.ToString).AppendLine()
370:
            clsLog.Eventlog(sError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
380:
        End Try

    End Sub
    ''' <summary>
    ''' Fills the caller's outputs with a summary of one file: connection data, start and stop
    ''' causes, users, times, sample rate, groups, and counts of events, channels, log entries and
    ''' signatures. Each coded number is mapped to fixed text, and unknown codes produce an
    ''' "UNKNOWN" or "?:" marker. The handle rules and the error logging match DXADVGetGroupInfo.
    ''' </summary>
    Friend Sub DXADVGetInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lCRCStatus As Integer,
    ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String,
    ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer,
    ByRef lMathChannelCount As Integer, ByRef lExtChannelCount As Integer, ByRef lValidDataCount As Integer,
    ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String,
    ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer,
    ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String,
    ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef sStartingCond As String, ByRef sDividingCond As String,
    ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String,
    ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer,
    ByRef sStartDate As String, ByRef sStartTimeMsec As String, Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "", Optional ByRef lLogNum As Integer = 0, Optional ByRef lSignatureNum As Integer = 0)

        Dim lFileHandle As Integer
        Dim sEndDate As String
        Dim sEndTimeMsec As String
        Dim dDateTime As Date
10:
        Dim sError As New StringBuilder
20:
        sError.Append("DllDXADVFileAccess.DXADVGetInfo").AppendLine()
30:
        sError.Append(sFileName).AppendLine()
90:
40:
        Try
50:
60:
70:
80:

            'Datei öffnen --------------------------------------
100:
110:
            lFileHandle = CInt(lhandle)
120:
            If lhandle = 0 Then
                DllDXADVOpenReadFile(sFileName, lFileHandle)
            End If
130:
            DllDXADVGetCnctInfo(lFileHandle, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor,
                endFactor, GUID(0), FileNo)
140:
            ' Hex turns the file-type code into hexadecimal text; for example, 161 becomes "A1",
            ' so its first and last characters can be tested as separate codes.
            dy_sFileType = Hex(fileType)

150:
            ' The leading hex digit selects the recorder family; any other digit gives "?:"
            ' followed by that digit.
            Select Case Left(dy_sFileType, 1)
                Case "A"
                    sFileType = "DX1000"
160:
                Case "B"
                    sFileType = "DX2000"
170:
                Case "C"
                    sFileType = "MV1000"
180:
                Case "D"
                    sFileType = "MV2000"
190:
                Case Else
                    sFileType = "?:" & Left(dy_sFileType, 1)
200:
            End Select
210:
            ' The trailing hex digit selects the file kind and assigns sFileType again; with "A1"
            ' the result is "Event File".
            Select Case Right(dy_sFileType, 1)
                Case "1"
                    sFileType = "Event File"
220:
                Case "2"
                    sFileType = "Display File"
230:
                Case Else
                    sFileType = "?:" & Right(dy_sFileType, 1)
240:
            End Select
250:
            ' Start and divide codes share the same numbering, 1 to 5 and 20; any other value
            ' becomes "UNKNOWN".
            Select Case startFactor
                Case 1
                    sStartingCond = "Manual"
260:
                Case 2
                    sStartingCond = "Auto"
270:
                Case 3
                    sStartingCond = "Restart after Black Out"
280:
                Case 4
                    sStartingCond = "TRIGGER"
290:
                Case 5
                    sStartingCond = "INSAMPLE"
300:
                Case 20
                    sStartingCond = "RESERVED"
310:
                Case Else
                    sStartingCond = "UNKNOWN"
320:
            End Select

330:
            Select Case endFactor
                Case 1
                    sDividingCond = "Manual"
340:
                Case 2
                    sDividingCond = "Auto"
350:
                Case 3
                    sDividingCond = "Black Out"
360:
                Case 4
                    sDividingCond = "TRIGGER"
370:
                Case 5
                    sDividingCond = "INSAMPLE"
380:
                Case 20
                    sDividingCond = "RESERVED"
390:
                Case Else
                    sDividingCond = "UNKNOWN"
400:
            End Select

410:
            DllDXADVGetBatchInfo(lFileHandle, startAction, stopAction, startUser.Value, stopUser.Value, batchValidFlag)
420:
            sStartUser = DllDXFileAccess.fkt_StrFilter(startUser.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
430:
            ' Codes outside 0 to 5 keep their number in the text, so 7 becomes "[UNKNOWN-7]"; the
            ' stop mapping below works the same way but reads 0 as "[AUTO]".
            Select Case startAction
                Case 0
                    sStartedBy = "[USER]"
440:
                Case 1
                    sStartedBy = "[KEY IN]"
450:
                Case 2
                    sStartedBy = "[REMOTE]"
460:
                Case 3
                    sStartedBy = "[COMMUNICATION]"
470:
                Case 4
                    sStartedBy = "[EVENT]"
480:
                Case 5
                    sStartedBy = "[SYSTEM IN]"
490:
                Case Else
                    sStartedBy = "[UNKNOWN-" & startAction & "]"
500:
            End Select
510:
            sStopUser = DllDXFileAccess.fkt_StrFilter(stopUser.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
520:
            Select Case stopAction
                Case 0
                    sStoppedBy = "[AUTO]"
530:
                Case 1
                    sStoppedBy = "[KEY IN]"
540:
                Case 2
                    sStoppedBy = "[REMOTE]"
550:
                Case 3
                    sStoppedBy = "[COMMUNICATION]"
560:
                Case 4
                    sStoppedBy = "[EVENT]"
570:
                Case 5
                    sStoppedBy = "[SYSTEM IN]"
580:
                Case Else
                    sStoppedBy = "[UNKNOWN-" & stopAction & "]"
590:
            End Select

600:
610:
            ' Converts the raw start seconds and milliseconds, together with the time-change
            ' count, into the date, millisecond, short and full text outputs; dDateTime is only
            ' scratch space shared by the three conversions.
            ConvertRecorderTimeInSecToDateTime(startTime, startmsec, dDateTime, 0, timeChangeCnt, sStartDate, sStartTimeMsec, sStartTimeEasy, sStartTime, "", 0)
620:
            ConvertRecorderTimeInSecToDateTime(endTime, endmsec, dDateTime, 0, timeChangeCnt, sEndDate, sEndTimeMsec, sEndTimeEasy, sEndTime, "", 0)
630:
            sSerialNo = DllDXFileAccess.fkt_StrFilter(serialNo.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
640:
            sTimeCorrect = CStr(timeChangeCnt)
650:

            DllDXADVGetCommonInfo(lFileHandle, hardName.Value, dstFlag, timeZone, tagChannel, logDigit, fileText.Value, langCode, crcStatus)
660:
            sDeviceType = DllDXFileAccess.fkt_StrFilter(hardName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
670:
            sFileMessage = DllDXFileAccess.fkt_StrFilter(fileText.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

680:
            lCRCStatus = crcStatus

690:

            'sampledata and alarm---------------------------

            DllDXADVGetSampleDataInfo(lFileHandle, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)

700:
            lValidDataCount = dataNum
710:
            lAlarmNum = alarmEventNum
720:
            ' The trigger's time-only text goes to the module-level sTimeTime rather than to a
            ' caller output.
            ConvertRecorderTimeInSecToDateTime(trigTime, trig_msec, dDateTime, 0, timeChangeCnt, sTriggerDate, sTimeTime, sTriggerTime, sTriggerDateTime, "", 0)

730:
            ' Puts the decimal separator before the last three digits; for example, 1500 gives
            ' "1500" after Str and Trim, then "1" & separator & "500", and 1000 gives "1" &
            ' separator & "000".
            If interval > 999 Then
740:
                sSampleRate = Left(Trim(Str(interval)), Len(Trim(Str(interval))) - 3) & gl_sDecSeparator & Right(Trim(Str(interval)), 3)
750:

            Else
760:
                ' Below one second the fraction keeps three digits, e.g. 50 gives "0" & separator &
                ' "050".
                sSampleRate = "0" & gl_sDecSeparator & interval.ToString("000")
770:

            End If
780:
            lTriggerNo = trigIdx

790:
            ' Starts empty so the loop can append one entry per valid group.
            sGroupName = ""

800:
            DllDXADVGetGroupNumInfo(lFileHandle, groupNum, chNumPerGroup)
810:
            For i As Integer = 0 To groupNum - 1
820:
                name.Value = ""
830:
                DllDXADVGetGroupInfo(lFileHandle, i, name.Value, channelNumInGroup, groupNo, groupValidFlag)
840:
                If groupValidFlag <> 0 Then
850:
                    ' Each valid group adds its name, its channel count in brackets and two
                    ' spaces; for example, a group named "Line1" with 6 channels adds "Line1 [6]
                    ' ".
                    sGroupName &= DllDXFileAccess.fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True) & " [" & Trim(Str(channelNumInGroup)) & "]  "
860:
                End If
870:
            Next

            'event---------------------------------------------

880:
            DllDXADVGetMessageNum(lFileHandle, messageNum)
890:
            lEventNum = messageNum

900:
            DllDXADVGetChannelNumInfo(lFileHandle, totalNum, measChNum, mathChNum, extChNum)
910:
            lMeasChannelCount = measChNum
920:
            lMathChannelCount = mathChNum
930:
            ' A negative external-channel count is reported as 0.
            lExtChannelCount = CInt(IIf((extChNum >= 0), extChNum, 0))
940:
            ' messageNum is reused as scratch for the log and signature counts; the event count
            ' was copied out just above, so it is not lost.
            DllDXADVGetLogNum(lFileHandle, messageNum)
950:
            lLogNum = messageNum
960:
            DllDXADVGetSignatureNum(lFileHandle, messageNum)
970:
            lSignatureNum = messageNum
            ' Datei schließen ---------------------------------
980:
            ' Close only what this routine opened; the Catch below repeats this so an error does
            ' not leave the file open.
            If lhandle = 0 Then
                DllDXADVCloseFile(lFileHandle)
            End If
990:
        Catch ex As Exception
            If lhandle = 0 Then
                DllDXADVCloseFile(lFileHandle)
            End If
1000:
            sError.Append("Error line: " & Err.Erl).AppendLine()
1010:
            sError.Append(ex.ToString).AppendLine()
1020:
            ' The error goes to the event log instead of being rethrown, so callers receive only
            ' the outputs set before the failure.
            clsLog.Eventlog(sError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1030:
        End Try

    End Sub


End Module
