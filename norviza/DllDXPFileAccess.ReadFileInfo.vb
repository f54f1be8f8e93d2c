Imports System.Text

Partial Module DllDXPFileAccess

    ''' <summary>
    ''' Reads the header of the DXP file sFileName (DBD/DBE), lists it as tab-separated lines in
    ''' obj_lstbox and returns the same values as a {name, value} array, as fkt_ReadDXFileInfo
    ''' does for DX files. The values come from DXPGetFileElements (which fills the module fields
    ''' from the basic, connection, group and batch info), the group names, the first batch
    ''' comment and the operator log. On error (a file that cannot be opened among them) it lists
    ''' the log text line by line in the list box and returns Nothing.
    ''' </summary>
    Friend Function fkt_ReadDXPFileInfo(ByRef sFileName As String, ByRef obj_lstbox As ListBox) As System.Array

        ' Collects the routine name and file name up front; on failure the Catch block adds the
        ' Erl label and exception text, then both logs this text and lists it in the list box.
        Dim sbErrorInfo As StringBuilder
        ' Holds zero until DllDXPopenReadFile fills it and is set back to zero right after
        ' DllDXPcloseReadFile, so the Catch block takes a nonzero value to mean the file is still
        ' open and must be closed.
        Dim iHandle As Integer
        Dim iGroup As Integer
        ' Serves two purposes: first it is the size of the log arrays, raised to at least 1, and
        ' later it is the loop index for listing entries. With opeLogNum = 0, the arrays get one
        ' slot and the listing loop runs 0 To -1, which is zero passes.
        Dim iLog As Integer

        ' Every string starts as "" so that any value not filled on this path, such as the comment
        ' time when batFlag is 0, reaches the list and the array as an empty string. The event bit
        ' is tested before the display bit, so a type with both bits set reads as "Event file".
        Dim sFileType As String = ""
        ' Filled from strComment, keeping only the characters in cNumbers, cLetters and cSigns,
        ' then trimmed; the user, batch level and batch name texts below are filtered the same
        ' way.
        Dim sFileMessage As String = ""
        Dim sStartTime As String = ""
        Dim sEndTime As String = ""
        ' The "Easy" start and end times are returned only in the array; the list box shows only
        ' sStartTime and sEndTime.
        Dim sStartTimeEasy As String = ""
        Dim sEndTimeEasy As String = ""
        ' Built as whole seconds, the decimal separator, then the 125 ms part times 125. For
        ' example, circleTime 2 and circleTime125ms 4 give "2" & gl_sDecSeparator & "500" & "
        ' sec", which is "2.500 sec" with a dot separator.
        Dim sSampleRate As String = ""
        ' Reads "None" only when timeChange equals DllDXP_FFlag_timeNormal; any other value gives
        ' "YES".
        Dim sTimeCorrect As String = ""
        Dim sTriggerTime As String = ""
        ' The start and stop user appear in the list only when userFlag > 0, but they are always
        ' part of the returned array.
        Dim sStartUser As String = ""
        Dim sStopUser As String = ""
        Dim sStartedBy As String = ""
        Dim sStoppedBy As String = ""
        ' The four start and stop texts are filled by GetStartStopReason from startFlag, endFlag,
        ' startFactor and endFactor.
        Dim sStartingCond As String = ""
        Dim sDividingCond As String = ""
        ' Built by the group loop, where each appended group carries a leading " [" and a trailing
        ' "] ". Groups "A", "B" and "C" give "A [B]  [C] ", with two spaces between the brackets.
        Dim sGroupName As String = ""
        ' The batch level and name values are listed only when batFlag > 0, but they are returned
        ' in the array in every case.
        Dim sBatchLevel1 As String = ""
        Dim sBatchLevel2 As String = ""
        Dim sBatchLevel3 As String = ""
        Dim sBatchName As String = ""
        ' Taken from strUser after the call at label 140 has overwritten it with the user of
        ' comment 0; when batFlag is 0, strUser keeps whatever DXPGetFileElements left in it.
        Dim sBatchCommentUser As String = ""
        Dim sBatchCommentTime As String = ""

        ' These are parallel arrays with one slot per operator log entry, filled by
        ' DXPGetOperatingLogInf. They are sized only after DllDXPgetOpeLogInf has reported
        ' opeLogNum.
        Dim sOpeDate() As String
        Dim sOpeTime() As String
        Dim lLogNo() As Integer
        Dim lLogNoSerial() As Integer
        Dim lConfigSerial() As Integer
        Dim lDataNo() As Integer
        Dim sInputType() As String
        Dim sOpeAction() As String
        Dim sOpeActionShort() As String
        Dim sUserName() As String

        ' The first two text lines name the routine and the file, so every logged error identifies
        ' its source.
        sbErrorInfo = New StringBuilder
        sbErrorInfo.Append("DllDXPFileAccess.fkt_ReadDXPFileInfo").AppendLine()
        sbErrorInfo.Append(sFileName).AppendLine()

        Try
10:         Call sub_DXPClearValues()
            ' This routine opens the file itself and hands the handle down, so the readers below
            ' neither open nor close it.
20:         lError = DllDXPopenReadFile(sFileName, fileType, iHandle)
30:         If lError <> DllDXP_FRet_noError Then
40:             Throw New System.IO.IOException("DllDXPopenReadFile: " & CStr(lError))
            End If

50:         Call DXPGetFileElements(iHandle, sFileName)

            ' Group 0 is the plain name, and each further group is appended in brackets, as in
            ' fkt_ReadDXFileInfo.
60:         For iGroup = 0 To groupNum - 1
70:             groupName.Value = ""
80:             lError = DllDXPgetGroupInfo(iHandle, iGroup, groupName.Value, chnum)
90:             If iGroup = 0 Then
100:                sGroupName = Trim(fkt_StrFilter(groupName.Value, cNumbers & cLetters & cSigns, True))
                Else
110:                sGroupName = sGroupName & " [" & Trim(fkt_StrFilter(groupName.Value, cNumbers & cLetters & cSigns, True)) & "] "
                End If
120:        Next iGroup

            ' DXPGetFileElements reads comments 0 to 2 and keeps the user and time of the last
            ' one; the user and time shown are those of the first comment.
130:        If batFlag > 0 Then
140:            lError = DllDXPgetBatchComment(iHandle, 0, strUser.Value, timeComment, timeComment125ms, strbatComment.Value)
            End If

150:        lError = DllDXPgetOpeLogInf(iHandle, opeLogNum)
160:        iLog = IIf(opeLogNum > 0, opeLogNum, 1)
170:        ReDim sOpeDate(iLog - 1)
            ' The rest of the arrays get the same size as sOpeDate, so the listing loop can index
            ' all of them with one index.
            ReDim sOpeTime(iLog - 1)
            ReDim lLogNo(iLog - 1)
            ReDim lLogNoSerial(iLog - 1)
            ReDim lConfigSerial(iLog - 1)
            ReDim lDataNo(iLog - 1)
            ReDim sInputType(iLog - 1)
            ReDim sOpeAction(iLog - 1)
            ReDim sOpeActionShort(iLog - 1)
            ReDim sUserName(iLog - 1)
180:        Call DXPGetOperatingLogInf(iHandle, sFileName, opeLogNum, sOpeDate, sOpeTime, lLogNo, lLogNoSerial, lConfigSerial, lDataNo, sInputType, sOpeAction, sOpeActionShort, sUserName)

190:        Call DllDXPcloseReadFile(iHandle)
200:        iHandle = 0

            ' The file kind is in the low 16 bits of fileType, as a set of single bits.
210:        If (fileType And DllDXP_FType_evtMask) <> 0 Then
220:            sFileType = "Event file"
230:        ElseIf (fileType And DllDXP_FType_dspMask) <> 0 Then
240:            sFileType = "Display File"
            Else
250:            sFileType = "unknown file type -" & Hex(fileType)
            End If
260:        sFileMessage = Trim(fkt_StrFilter(strComment.Value, cNumbers & cLetters & cSigns, True))
270:        Call DisplayTimeDXP(startDataTime, startDataTime125ms, sStartTime, "", "", sStartTimeEasy)
280:        Call DisplayTimeDXP(endDataTime, endDataTime125ms, sEndTime, "", "", sEndTimeEasy)
            ' circleTime is the sampling interval in seconds, circleTime125ms its 125 ms part.
290:        sSampleRate = Trim(Str(circleTime)) & gl_sDecSeparator & Trim(Str(circleTime125ms * 125)) & " sec"
300:        sTimeCorrect = IIf(timeChange = DllDXP_FFlag_timeNormal, "None", "YES")
310:        Call DisplayTimeDXP(triggerTime, triggerTime125ms, "", "", sTriggerTime)
320:        sStartUser = Trim(fkt_StrFilter(strStartUser.Value, cNumbers & cLetters & cSigns, True))
330:        sStopUser = Trim(fkt_StrFilter(strEndUser.Value, cNumbers & cLetters & cSigns, True))
340:        Call GetStartStopReason(startFlag, endFlag, startFactor, endFactor, sStartedBy, sStoppedBy, sStartingCond, sDividingCond)
350:        sBatchLevel1 = Trim(fkt_StrFilter(strLevel1.Value, cNumbers & cLetters & cSigns, True))
360:        sBatchLevel2 = Trim(fkt_StrFilter(strLevel2.Value, cNumbers & cLetters & cSigns, True))
370:        sBatchLevel3 = Trim(fkt_StrFilter(strLevel3.Value, cNumbers & cLetters & cSigns, True))
380:        sBatchName = Trim(fkt_StrFilter(strBatName.Value, cNumbers & cLetters & cSigns, True))
390:        sBatchCommentUser = Trim(fkt_StrFilter(strUser.Value, cNumbers & cLetters & cSigns, True))
400:        If batFlag > 0 Then
410:            Call DisplayTimeDXP(timeComment, timeComment125ms, sBatchCommentTime)
            End If

            ' This is a 36-row by 2-column table in which column 0 is the key name and column 1
            ' the text value. Unlike the list box, it includes alarmLevels and the "Easy" times,
            ' and it keeps the batch and user rows even when their flags are 0.
            Dim arInfoValues(,) As String
            ' Refers to the list box's own Items collection, so Clear and Add change the visible
            ' list directly.
            Dim objListItems As ListBox.ObjectCollection
420:        objListItems = obj_lstbox.Items
430:        objListItems.Clear()
440:        If crcStatus > 0 Then
450:            objListItems.Add("" & vbTab & "File damaged!")
            End If
460:        objListItems.Add("File Type: " & vbTab & sFileType)
470:        objListItems.Add("Device Type: " & vbTab & Trim(ti_R))
480:        objListItems.Add("Serial No: " & vbTab & ti_S)
490:        objListItems.Add("File Message: " & vbTab & sFileMessage)
500:        objListItems.Add("Meas. Ch. Count: " & vbTab & measChNum.ToString)
510:        objListItems.Add("Math. Ch. Count: " & vbTab & mathChNum.ToString)
520:        objListItems.Add("Data Count: " & vbTab & validNum.ToString)
530:        objListItems.Add("Start Time: " & vbTab & sStartTime)
540:        objListItems.Add("End Time: " & vbTab & sEndTime)
550:        objListItems.Add("Alarm Num.: " & vbTab & alarmNum.ToString)
560:        objListItems.Add("Event Num.: " & vbTab & messageNum.ToString)
570:        objListItems.Add("Sampling Int.: " & vbTab & sSampleRate)
580:        objListItems.Add("Time Correct.: " & vbTab & sTimeCorrect)
590:        objListItems.Add("Trigger Time: " & vbTab & sTriggerTime)
600:        objListItems.Add("Trigger No: " & vbTab & triggerNo.ToString)
610:        If userFlag > 0 Then
620:            objListItems.Add("Start User: " & vbTab & sStartUser)
630:            objListItems.Add("Stop User: " & vbTab & sStopUser)
            End If
640:        objListItems.Add("Started by: " & vbTab & sStartedBy)
650:        objListItems.Add("Stopped by: " & vbTab & sStoppedBy)
660:        objListItems.Add("Starting Cond.: " & vbTab & sStartingCond)
670:        objListItems.Add("Dividing Cond.: " & vbTab & sDividingCond)
680:        objListItems.Add("Group Name: " & vbTab & sGroupName)
690:        If batFlag > 0 Then
700:            objListItems.Add("")
710:            objListItems.Add("Level 1: " & vbTab & sBatchLevel1)
720:            objListItems.Add("Level 2: " & vbTab & sBatchLevel2)
730:            objListItems.Add("Level 3: " & vbTab & sBatchLevel3)
740:            objListItems.Add("Batch Name: " & vbTab & sBatchName)
750:            objListItems.Add("Batch No: " & vbTab & vbTab & batNo.ToString)
760:            objListItems.Add("Comment User: " & vbTab & sBatchCommentUser)
770:            objListItems.Add("Comment Time: " & vbTab & sBatchCommentTime)
780:            objListItems.Add("Comment 1: " & vbTab & ti_C1)
790:            objListItems.Add("Comment 2: " & vbTab & ti_C2)
800:            objListItems.Add("Comment 3: " & vbTab & ti_C3)
810:            objListItems.Add("")
            End If
            ' One line per operator log entry: date and time, short and long action text, user.
820:        objListItems.Add("Ope. Log Num.: " & vbTab & opeLogNum.ToString)
830:        For iLog = 0 To opeLogNum - 1
840:            objListItems.Add(sOpeDate(iLog) & " " & sOpeTime(iLog) & ": " & vbTab & sOpeActionShort(iLog) & " " & sOpeAction(iLog) & " " & Trim(sUserName(iLog)))
850:        Next iLog
860:        objListItems = Nothing

870:        arInfoValues = {
                {"sFileType", sFileType},
                {"sDeviceType", Trim(ti_R)},
                {"sSerialNo", ti_S},
                {"sFileMessage", sFileMessage},
                {"lMeasChannelCount", measChNum.ToString},
                {"lMathChannelCount", mathChNum.ToString},
                {"lValidDataCount", validNum.ToString},
                {"sStartTime", sStartTime},
                {"sEndTime", sEndTime},
                {"sStartTimeEasy", sStartTimeEasy},
                {"sEndTimeEasy", sEndTimeEasy},
                {"lAlarmNum", alarmNum.ToString},
                {"alarmLevels", alarmLevels.ToString},
                {"lEventNum", messageNum.ToString},
                {"sSampleRate", sSampleRate},
                {"sTimeCorrect", sTimeCorrect},
                {"sTriggerTime", sTriggerTime},
                {"lTriggerNo", triggerNo.ToString},
                {"sStartUser", sStartUser},
                {"sStopUser", sStopUser},
                {"sStartedBy", sStartedBy},
                {"sStoppedBy", sStoppedBy},
                {"sStartingCond", sStartingCond},
                {"sDividingCond", sDividingCond},
                {"sGroupName", sGroupName},
                {"sBatchLevel1", sBatchLevel1},
                {"sBatchLevel2", sBatchLevel2},
                {"sBatchLevel3", sBatchLevel3},
                {"sBatchName", sBatchName},
                {"lBatchNo", batNo.ToString},
                {"sBatchCommentUser", sBatchCommentUser},
                {"sBatchCommentTime", sBatchCommentTime},
                {"sBatchComment1", ti_C1},
                {"sBatchComment2", ti_C2},
                {"sBatchComment3", ti_C3},
                {"lOpeLogNum", opeLogNum.ToString}}

880:        Return arInfoValues
        Catch ex As Exception
            ' After label 200 the handle is already zero, so a failure during the display steps
            ' does not close the file a second time.
            If iHandle <> 0 Then
                Call DllDXPcloseReadFile(iHandle)
            End If
            ' Err.Erl is the last numbered label reached before the exception, not a source line.
            sbErrorInfo.Append("Error line: " & CStr(Err.Erl)).AppendLine()
            sbErrorInfo.Append(ex.ToString).AppendLine()
            ' The same text is logged first and then shown in the list box.
            clsLog.Eventlog(sbErrorInfo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

            ' A second local is needed because the one declared in the Try block is not in scope
            ' here. The list is not cleared first, so the error lines are added after any existing
            ' items.
            Dim objListItems As ListBox.ObjectCollection
            objListItems = obj_lstbox.Items
            ' AppendLine ends each line with a carriage return and line feed, so splitting on vbLf
            ' leaves a trailing carriage return on each line. The final AppendLine also produces
            ' one last empty item.
            For Each sline As String In Split(sbErrorInfo.ToString(), vbLf)
                objListItems.Add(sline)
            Next
            objListItems = Nothing
            ' Callers must test for Nothing before reading the array; the list box then holds the
            ' error text instead of file information.
            Return Nothing
        End Try

    End Function

End Module
