' Reads sample, status, alarm and operation-log data from GX files by wrapping lower-level
' DllGXFileAccess calls. The four block readers walk the requested range in pieces of at most 10
' samples. Each piece goes to the matching DllGXFAGet routine through the first element of a small
' buffer, and what comes back is copied into one result array; the Boolean reader instead asks for
' one sample per call. A factor of 1 for event files and 2 otherwise sets how many array elements
' each sample takes. GXGetLogInfoEx opens the file when it is given no handle, reads the log count
' and common header through shared DllGXFileAccess fields, and turns each log entry into a
' cls_ListLog with text for its factor and action codes. Every function logs exceptions with its
' name and the last numeric statement label reached, taken from Err.Erl.
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Math


Partial Module DllGXFileAccessFkt
#Region "Access to GX file from external (API) - subroutines"

#End Region

#Region "Read data procedures for GX file - Functions"


    '***************************************************************
    'Function:      DllGXFAGetAlarmDataEx(...)
    'Input:         handle - handle of the file
    '               chIdx  - index of channel, the first channel for idx = 0
    '               beginAlarmIdx - begining index of getting data
    '               alarmNum - number of alarm
    'Output:        alarm  - array of alarm
    '               realNum - number of real outputed alarm
    'Return:        .
    'Description:   - read alarm data.
    'Remarks:       .
    '***************************************************************
    Friend Function DllGXFAGetAlarmDataEx(ByVal handle As Long, ByVal chIdx As Long, _
                                          ByVal beginAlarmIdx As Long, ByVal alarmNum As Long, _
                                          ByRef realNum As Long, Optional ByVal bEventfile As Boolean = True) As Byte()
        ' Holds the function name first; on failure the Catch adds the last reached statement
        ' label and the exception text, then writes it to the event log.
        Dim sErrText As New StringBuilder
        sErrText.Append("DLLGXFileAccessFkt.DllGXFAGetAlarmDataEx").AppendLine()

        ' Nothing inside Catch returns, so after a logged exception the function reaches End
        ' Function and the caller receives Nothing instead of a partly filled array.
        Try


            ' Elements per sample in alarm and tmpAlarm: 1 when bEventfile is True, 2 otherwise.
            ' Each call sets realNum, and realNum * rng elements are copied, so a short block
            ' copies fewer than 10 * rng.
            Dim rng As Integer
            ' Destination index j + nOrg * rng keeps the blocks back to back; with rng = 2 the
            ' block at nOrg 10 starts at alarm(20), and element j = 3 lands in alarm(23).
            Dim bufIdx As Integer
            ' Holds one block; ReDim tmpAlarm(10 * rng) gives 10 * rng + 1 elements, enough for a
            ' full block of 10 samples. After the loop realNum is set to UBound(alarm), which is
            ' alarmNum * rng - 1, e.g. 49 for alarmNum 25 and rng 2.
            Dim tmpAlarm() As Byte
            ' Number of samples already requested; the next native request starts at
            ' beginAlarmIdx + nOrg. Example: alarmNum = 25 and rng = 2 give blocks of 10, 10 and 5
            ' at nOrg 0, 10 and 20. The third block is copied to alarm(40) through alarm(49).
            Dim nOrg As Integer
            'Alarm are saved in memory in WORD format
20:         If (bEventfile = True) Then
30:             rng = 1
40:         Else
50:             rng = 2
60:         End If
70:         ReDim alarm(alarmNum * rng - 1)
80:         ReDim tmpAlarm(10 * rng)
90:         nOrg = 0
100:        bufIdx = 0
110:        While (nOrg < alarmNum)
120:            num = 10
130:            If (alarmNum - nOrg < num) Then
140:                num = alarmNum - nOrg
150:            End If
160:            DllGXFAGetAlarmData(handle, chIdx, beginAlarmIdx + nOrg, num, tmpAlarm(0), realNum)
                'Send data to array AlarmData
170:            For j = 0 To (realNum * rng - 1)
180:                bufIdx = j + nOrg * rng
190:                alarm(bufIdx) = tmpAlarm(j)
200:            Next
210:            nOrg = nOrg + num
220:        End While

230:        realNum = UBound(alarm)

240:        Return alarm

        Catch ex As Exception
            ' Err.Erl works because the statements carry numeric labels; an exception thrown in
            ' the read call reports 160, one thrown in the copy reports 190.
            sErrText.Append("Error line: " & Err.Erl).AppendLine()
            sErrText.Append(ex.ToString).AppendLine()
            ' Writes the collected text as an Error entry at Events0Main priority.
            clsLog.Eventlog(sErrText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

        End Try


    End Function

    '***************************************************************
    'Function:      DllGXFAGetBoolDataEx(...)
    'Input:         handle - handle of the file
    '               chIdx  - index of channel, the first channel for idx = 0
    '               beginDataIdx - begining index of getting data
    '               dataNum - number of data
    '               bEventfile - True, get data in Event file
    '                            False, get data in record file (saved in Continuous Manager file)
    'Output:        boolData  - array of data
    '               realNum - number of real outputed data
    'Return:        .
    'Description:   - read DO data.
    'Remarks:       .
    '***************************************************************
    Friend Function DllGXFAGetBoolDataEx(ByVal handle As Long, ByVal chIdx As Long, _
                                         ByVal beginDataIdx As Long, ByVal dataNum As Long, _
                                         ByRef realNum As Integer, _
                                         Optional ByVal bEventfile As Boolean = True) As Boolean()
        ' Same error-text pattern as the other readers, headed by this function's name.
        Dim sErrText As New StringBuilder
        sErrText.Append("DLLGXFileAccessFkt.DllGXFAGetBoolDataEx").AppendLine()

        ' Return sits after End Try, so a logged exception still returns boolData as far as it was
        ' filled, and realNum keeps the last value the read call wrote.
        Try
            ' Receives one sample per call: buf(0), plus buf(1) when rng is 2. It is sized dataNum
            ' * rng + 1, but only its first rng elements are read back.
            Dim buf() As Boolean

            ' Booleans per sample: 1 for an event file, 2 for a record file. Unlike the block
            ' readers, this function passes rng as the fourth argument of DllGXFAGetBoolData,
            ' where they pass their block size.
            Dim rng As Integer
            ' Absolute sample index, running from beginDataIdx to beginDataIdx + dataNum - 1 while
            ' j counts from 0. Example: beginDataIdx 5, dataNum 3 and rng 2 read samples 5, 6 and
            ' 7 into boolData(0..1), (2..3) and (4..5), and realNum ends as 6.
            Dim k As Integer

20:         If (bEventfile = True) Then
30:             rng = 1
40:         Else
50:             rng = 2
60:         End If

            'Booleans are saved in memory in BYTES format
70:         ReDim buf(dataNum * rng)
80:         ReDim boolData(dataNum * rng - 1)
90:         k = beginDataIdx
100:        j = 0
110:        While (k < beginDataIdx + dataNum)
120:            DllGXFAGetBoolData(CInt(handle), CInt(chIdx), k, rng, buf(0), realNum)
130:            If (bEventfile = True) Then
140:                boolData(j) = buf(0)
150:            Else
160:                boolData(j * rng) = buf(0)
170:                boolData(j * rng + 1) = buf(1)
180:            End If
190:            j = j + 1
192:            k = k + 1
200:        End While
210:        realNum = UBound(boolData) + 1
        Catch ex As Exception
            ' Reports the last numeric label reached, for example 120 when the per-sample read
            ' throws.
            sErrText.Append("Error line: " & Err.Erl).AppendLine()
            sErrText.Append(ex.ToString).AppendLine()
            ' Logs the error; execution then continues to the Return below.
            clsLog.Eventlog(sErrText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

        End Try

        ' Reached both after success and after a logged exception.
        Return boolData
    End Function

    '***************************************************************
    'Function:      DllGXFAGetShortDataEx(...)
    'Input:         handle - handle of the file
    '               chIdx  - index of channel, the first channel for idx = 0
    '               beginDataIdx - begining index of getting data
    '               dataNum - number of data
    'Output:        shortData  - array of data
    '               realNum - number of real outputed data
    'Return:        .
    'Description:   - read shortData.
    'Remarks:       .
    '***************************************************************
    Friend Function DllGXFAGetShortDataEx(ByVal handle As Integer, ByVal chIdx As Integer, _
                                          ByVal beginDataIdx As Integer, ByVal dataNum As Integer, _
                                          ByRef realNum As Integer, Optional ByVal bEventfile As Boolean = True) As Short()
        ' Error text header for this reader.
        Dim sErrText As New StringBuilder
        sErrText.Append("DLLGXFileAccessFkt.DllGXFAGetShortDataEx").AppendLine()

        ' No Return is reached from Catch, so an exception gives the caller Nothing.
        Try
            ' 1 element per sample for event files, 2 otherwise; it scales both the result size
            ' and the block offsets.
            Dim rng As Integer
            ' Target index j + nOrg * rng; for rng 1 the block at nOrg 20 starts at shortData(20).
            Dim bufIdx As Integer
            ' Integer buffer for one block of up to 10 * rng values. Each value passes through
            ' CShort on copy, which throws OverflowException outside -32768 to 32767 and so ends
            ' in the Catch.
            Dim tmpData() As Integer
            ' Advances by the requested block size num, not by the count returned, so the next
            ' block always starts at beginDataIdx + nOrg; dataNum 23 gives blocks of 10, 10 and 3.
            ' shortData is dimensioned dataNum * rng, one element more than the samples fill, and
            ' realNum ends as UBound(shortData), i.e. 23 for rng 1.
            Dim nOrg As Integer
20:         If (bEventfile = True) Then
30:             rng = 1
40:         Else
50:             rng = 2
60:         End If
            're.redim array shortData
70:         ReDim shortData(dataNum * rng)
80:         ReDim tmpData(10 * rng)
90:         nOrg = 0
100:        bufIdx = 0
            'XU LY KIEN DU LIEU VUOT QUA 10 DIEM TAI KEN THU Y
110:        While (nOrg < dataNum)
120:            num = 10
130:            If (dataNum - nOrg < num) Then
140:                num = dataNum - nOrg
150:            End If
160:            DllGXFAGetShortData(handle, chIdx, beginDataIdx + nOrg, num, tmpData(0), realNum)
                'Send data to array ShortData
170:            For j = 0 To (realNum * rng - 1)
180:                bufIdx = j + nOrg * rng
190:                shortData(bufIdx) = CShort(tmpData(j))
200:            Next
210:            nOrg = nOrg + num
220:        End While

230:        realNum = UBound(shortData)

240:        Return shortData

        Catch ex As Exception
            ' Adds the label reached, such as 190 for a failed CShort conversion.
            sErrText.Append("Error line: " & Err.Erl).AppendLine()
            sErrText.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sErrText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

        End Try

    End Function

    '***************************************************************
    'Function:      DllGXFAGetLongDataEx(...)
    'Input:         handle - handle of the file
    '               chIdx  - index of channel, the first channel for idx = 0
    '               beginDataIdx - begining index of getting data
    '               dataNum - number of data
    'Output:        longData  - array of data, Int32
    '               realNum - number of real outputed data
    'Return:        .
    'Description:   - read int32 data.
    'Remarks:       .
    '***************************************************************
    Friend Function DllGXFAGetLongDataEx(ByVal handle As Integer, ByVal chIdx As Integer, _
                                         ByVal beginDataIdx As Integer, ByVal dataNum As Integer, _
                                         ByRef realNum As Integer, _
                                         Optional ByVal bEventfile As Boolean = True) As Integer()
        ' Error text header for this reader.
        Dim sErrText As New StringBuilder
        sErrText.Append("DLLGXFileAccessFkt.DllGXFAGetLongDataEx").AppendLine()

        ' Return longData sits after End Try, so after a logged exception the caller gets longData
        ' as it stood when the error occurred.
        Try
            ' 1 element per sample for event files, 2 otherwise.
            Dim rng As Integer
            ' Target index j + nOrg * rng; e.g. rng 2, nOrg 10 and j 5 write longData(25).
            Dim bufIdx As Integer
            ' One block of up to 10 * rng Int32 values, copied over unchanged.
            Dim tmpData() As Integer
            ' Start offset of the current block relative to beginDataIdx, in steps of 10 until
            ' fewer remain. longData gets dataNum * rng + 1 elements, and realNum ends as dataNum
            ' * rng.
            Dim nOrg As Integer
20:         If (bEventfile = True) Then
30:             rng = 1
40:         Else
50:             rng = 2
60:         End If
            're.redim array longData
70:         ReDim longData(dataNum * rng)
80:         ReDim tmpData(10 * rng)
90:         nOrg = 0
100:        bufIdx = 0
            'XU LY KIEN DU LIEU VUOT QUA 10 DIEM TAI KEN THU Y
110:        While (nOrg < dataNum)
120:            num = 10
130:            If (dataNum - nOrg < num) Then
140:                num = dataNum - nOrg
150:            End If
160:            DllGXFAGetLongData(handle, chIdx, beginDataIdx + nOrg, num, tmpData(0), realNum)
                'Send data to array longData
170:            For j = 0 To (realNum * rng - 1)
180:                bufIdx = j + nOrg * rng
190:                longData(bufIdx) = tmpData(j)
200:            Next
210:            nOrg = nOrg + num
220:        End While

230:        realNum = UBound(longData)

        Catch ex As Exception
            ' Err.Erl gives the last label reached, e.g. 160 for the block read.
            sErrText.Append("Error line: " & Err.Erl).AppendLine()
            sErrText.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sErrText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

        End Try

        ' Runs on both the normal path and the logged-error path.
        Return longData
    End Function

    '***************************************************************
    'Function:      DllGXFAGetStatusEx(...)
    'Input:         handle - handle of the file
    '               chIdx  - index of channel, the first channel for idx = 0
    '               beginStatusIdx - begining index of getting data
    '               statusNum - number of status
    'Output:        status  - array of status
    '               realNum - number of real outputed status
    'Return:        .
    'Description:   - read sample status.
    'Remarks:       .
    '***************************************************************
    Friend Function DllGXFAGetStatusEx(ByVal handle As Integer, ByVal chIdx As Integer, _
    ByVal beginStatusIdx As Integer, ByVal statusNum As Integer, _
        ByRef realNum As Integer, Optional ByVal bEventfile As Boolean = True) As Integer()
        ' Error text header for this reader.
        Dim sErrText As New StringBuilder
        sErrText.Append("DLLGXFileAccessFkt.DllGXFAGetStatusEx").AppendLine()

        ' With no Return after Catch, an exception leaves the function returning Nothing.
        Try
            ' Elements per sample: 1 for event files, 2 otherwise.
            Dim rng As Integer
            ' Target index j + nOrg * rng, placing each block directly after the previous one.
            Dim bufIdx As Integer
            ' Buffer for one block of 10 * rng + 1 elements; the call receives it through
            ' tmpStatus(0) and sets realNum for that block.
            Dim tmpStatus() As Integer
            ' Example: statusNum 12 and rng 1 read 10 statuses at beginStatusIdx, then 2 at
            ' beginStatusIdx + 10, into status(0..11); status has 13 elements and realNum ends as
            ' 12.
            Dim nOrg As Integer
20:         If (bEventfile = True) Then
30:             rng = 1
40:         Else
50:             rng = 2
60:         End If
            're.redim array status
70:         ReDim status(statusNum * rng)
80:         ReDim tmpStatus(10 * rng)
90:         nOrg = 0
100:        bufIdx = 0
            'XU LY KIEN DU LIEU VUOT QUA 10 DIEM TAI KEN THU Y
110:        While (nOrg < statusNum)
120:            num = 10
130:            If (statusNum - nOrg < num) Then
140:                num = statusNum - nOrg
150:            End If
160:            DllGXFAGetStatus(handle, chIdx, beginStatusIdx + nOrg, num, tmpStatus(0), realNum)
                'Send data to array status
170:            For j = 0 To (realNum * rng - 1)
180:                bufIdx = j + nOrg * rng
190:                status(bufIdx) = tmpStatus(j)
200:            Next
210:            nOrg = nOrg + num
220:        End While
230:        realNum = UBound(status)

240:        Return status

        Catch ex As Exception
            ' Last label reached before the error.
            sErrText.Append("Error line: " & Err.Erl).AppendLine()
            sErrText.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sErrText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

        End Try

    End Function


    ''' <summary>
    ''' Builds one cls_ListLog per operation-log entry of a GX file. A caller-owned handle in
    ''' lhandle is used and left open. With lhandle 0 the file is opened by name and closed before
    ''' returning, even after a logged exception. DllGXFAGetCommonInfo is called with the shared
    ''' DllGXFileAccess header fields before any entry is read. On an exception, the entries already
    ''' added are returned.
    ''' </summary>
    Friend Function GXGetLogInfoEx(ByVal lhandle As Integer, _
                                   ByVal sFileName As String, _
                                   Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListLog)


        ' A fresh object is made per entry, so each list item is independent of the next.
        Dim logInfo As cls_ListLog
        ' Returned list; after an exception it holds the entries completed before the error.
        Dim output As List(Of cls_ListLog)
        ' Entry serial from DllGXFAGetLogInfo, stored in logSerial of each item.
        Dim logSerial As Integer
        ' Only its low part is used: it becomes lTimeInSec and is the seconds value handed to the
        ' time conversion.
        Dim logTime As DllGXFileAccess.GXFATime64
        ' Joined to logTime.low as text: low 1000 and msec 7 give "1000" & "007", so lTimeInMSec
        ' is 1000007, i.e. low * 1000 + msec for values 0 to 999.
        Dim logTimeMsec As Integer
        ' Cause code, kept raw in lLogFactor and mapped to text by the Select below.
        Dim logFactor As Integer
        ' Count of sub-entries; when it is 0, both sLogStr and sLogStrSub stay empty.
        Dim subLogNum As Integer
        Dim logUser As String
        ' Keeps only the first filtered sub-entry, which becomes sLogStr; it is reset per entry so
        ' no text carries over. With filtered sub-entries A, B and C, sLogStr is A and sLogStrSub
        ' is "A | B | C".
        Dim buf As String
        ' Taken from DllGXFileAccess.messageNum after DllGXFAGetLogNum fills it. When it is 0 the
        ' loop does not run and an empty list is returned.
        Dim logNum As Integer
        ' Entry index passed to DllGXFAGetLogInfo and stored as LogNo.
        Dim tmpI As Integer
        ' Text of one sub-entry, filled by DllGXFAGetSubLogInfo.
        Dim strSub As String
        ' Holds the function name and sFileName, so a logged error names the file.
        Dim sErrText As StringBuilder
        ' Equals lhandle when the caller supplies a handle; otherwise DllGXFAOpenFile sets it.
        Dim tempHandle As Integer
        ' Receives the DateTime from the conversion; only the formatted strings are stored in
        ' logInfo.
        Dim dtLogTime As DateTime


20:     output = New List(Of cls_ListLog)
40:     strSub = ""
70:     logUser = ""
80:     buf = ""
100:    sErrText = New StringBuilder
110:    sErrText.Append("DLLGXFileAccessFkt.GXGetLogInfoEx").AppendLine()
120:    sErrText.Append(sFileName).AppendLine()

140:    Try
            'get log info at 0 index
150:        logNum = 0

160:        tempHandle = lhandle
170:        If lhandle = 0 Then
                ' Opened only when no handle was passed; the matching close below uses the same
                ' lhandle = 0 test.
                DllGXFileAccess.DllGXFAOpenFile(sFileName, tempHandle)
            End If

180:        DllGXFileAccess.DllGXFAGetLogNum(tempHandle, DllGXFileAccess.messageNum)
190:        logNum = DllGXFileAccess.messageNum

200:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetCommonInfo(tempHandle, DllGXFileAccess.modeCode, DllGXFileAccess.fileHeader, _
                                                  DllGXFileAccess.dataNum, DllGXFileAccess.scanInterval, DllGXFileAccess.dstFlag, _
                                                  DllGXFileAccess.gxTimeZone, DllGXFileAccess.logDigit, DllGXFileAccess.crcStatus, _
                                                  DllGXFileAccess.trigIdx, DllGXFileAccess.trigTimeSec, DllGXFileAccess.trigTimeMsec)

210:        output.Clear()
220:        For tmpI = 0 To logNum - 1
230:            logInfo = New cls_ListLog
240:            DllGXFileAccess.DllGXFAGetLogInfo(tempHandle, tmpI, logSerial, _
                                                  logTime, logTimeMsec, logFactor, _
                                                  DllGXFileAccess.action, _
                                                  logUser, subLogNum, _
                                                  0)
250:            buf = ""

260:            logInfo.sLogStrSub = ""
270:            If subLogNum > 0 Then
280:                For j = 0 To subLogNum - 1
290:                    DllGXFileAccess.DllGXFAGetSubLogInfo(tempHandle, tmpI, j, strSub)
300:                    If j = 0 Then
310:                        logInfo.sLogStrSub = fkt_StrFilter(strSub, " " & ControlChars.CrLf & ControlChars.Tab, False)
320:                        buf = logInfo.sLogStrSub
330:                    Else
340:                        logInfo.sLogStrSub = logInfo.sLogStrSub & " | " & fkt_StrFilter(strSub, " " & ControlChars.CrLf & ControlChars.Tab, False)
350:                    End If

360:                Next
370:            End If

380:            logInfo.LogNo = tmpI
390:            logInfo.logSerial = logSerial
400:            logInfo.lLogFactor = logFactor
410:            Select Case logFactor
                    ' Codes 0 to 8 get fixed text; the raw code remains in lLogFactor.
                    Case 0
                        logInfo.sLogFactor = "None"
420:                Case 1
                        logInfo.sLogFactor = "Key entry"
430:                Case 2
                        logInfo.sLogFactor = "Remote entry"
440:                Case 3
                        logInfo.sLogFactor = "Communication entry"
450:                Case 4
                        logInfo.sLogFactor = "Event entry"
460:                Case 5
                        logInfo.sLogFactor = "System entry"
470:                Case 6
                        logInfo.sLogFactor = "Serial entry"
480:                Case 7
                        logInfo.sLogFactor = "External entry"
490:                Case 8
                        logInfo.sLogFactor = "PC Software entry"
500:                Case Else
                        ' Any code below 0 or above 8 falls here.
                        logInfo.sLogFactor = "unknown"
510:            End Select

520:            logInfo.sLogStr = buf
530:            logInfo.sLogUser = logUser
540:            logInfo.lLogAction = DllGXFileAccess.action
550:            Select Case DllGXFileAccess.action
                    ' DllGXFileAccess.action is a shared field written by DllGXFAGetLogInfo for
                    ' the current entry. Codes 0 to 66 map to text. With no Case Else, any other
                    ' code leaves sLogAction as cls_ListLog set it, and the raw code remains in
                    ' lLogAction.
                    Case 0
                        logInfo.sLogAction = "Power on"
560:                Case 1
                        logInfo.sLogAction = "Power off"
570:                Case 2
                        logInfo.sLogAction = "Login"
580:                Case 3
                        logInfo.sLogAction = "Logout"
590:                Case 4
                        logInfo.sLogAction = "New time"
600:                Case 5
                        logInfo.sLogAction = "Change time"
610:                Case 6
                        logInfo.sLogAction = "Change SNTP time"
620:                Case 7
                        logInfo.sLogAction = "DST start"
630:                Case 8
                        logInfo.sLogAction = "DST end"
640:                Case 9
                        logInfo.sLogAction = "Start to change time"
650:                Case 10
                        logInfo.sLogAction = "Terminate to change time"
660:                Case 11
                        logInfo.sLogAction = "Error"
670:                Case 12
                        logInfo.sLogAction = "Correct A/D"
680:                Case 13
                        logInfo.sLogAction = "Disable user"
690:                Case 14
                        logInfo.sLogAction = "Move mode"
700:                Case 15
                        logInfo.sLogAction = "Change password"
710:                Case 16
                        logInfo.sLogAction = "Illegal access ack"
720:                Case 17
                        logInfo.sLogAction = "Alarm ack"
730:                Case 18
                        logInfo.sLogAction = "Write message"
740:                Case 19
                        logInfo.sLogAction = "Start to record"
750:                Case 20
                        logInfo.sLogAction = "Stop to record"
760:                Case 21
                        logInfo.sLogAction = "Manual sample"
770:                Case 22
                        logInfo.sLogAction = "Start to math"
780:                Case 23
                        logInfo.sLogAction = "Stop to math"
790:                Case 24
                        logInfo.sLogAction = "Reset math"
800:                Case 25
                        logInfo.sLogAction = "Math miss ack"
810:                Case 26
                        logInfo.sLogAction = "Start to mail"
820:                Case 27
                        logInfo.sLogAction = "Stop to mail"
830:                Case 28
                        logInfo.sLogAction = "Manual reset Modbus"
840:                Case 29
                        logInfo.sLogAction = "Save display data"
850:                Case 30
                        logInfo.sLogAction = "Save event data"
860:                Case 31
                        logInfo.sLogAction = "Save manual data"
870:                Case 32
                        logInfo.sLogAction = "Snap shot"
880:                Case 33
                        logInfo.sLogAction = "Set batchNo"
890:                Case 34
                        logInfo.sLogAction = "Set lotNo"
900:                Case 35
                        logInfo.sLogAction = "Set batch text field"
910:                Case 36
                        logInfo.sLogAction = "Change display rate"
920:                Case 37
                        logInfo.sLogAction = "Reset timer"
930:                Case 38
                        logInfo.sLogAction = "Reset match timer"
940:                Case 39
                        logInfo.sLogAction = "Write communicate channel"
950:                Case 40
                        logInfo.sLogAction = "Write DO channel"
960:                Case 41
                        logInfo.sLogAction = "Write int-switch channel"
970:                Case 42
                        logInfo.sLogAction = "Save configuration"
980:                Case 43
                        logInfo.sLogAction = "Load configuration"
990:                Case 44
                        logInfo.sLogAction = "Generate key"
1000:               Case 45
                        logInfo.sLogAction = "Install certification"
1010:               Case 46
                        logInfo.sLogAction = "Create certification"
1020:               Case 47
                        logInfo.sLogAction = "Adjust touch panel"
1030:               Case 48
                        logInfo.sLogAction = "Initialize"
1040:               Case 49
                        logInfo.sLogAction = "Change setting"
1050:               Case 50
                        logInfo.sLogAction = "Change alarm setting"
1060:               Case 51
                        logInfo.sLogAction = "Change alarm delay setting"
1070:               Case 52
                        logInfo.sLogAction = "Calibration Correction Mode Point setting"
1080:               Case 53
                        logInfo.sLogAction = "Calibration Correction Value setting"

1090:               Case 54
                        logInfo.sLogAction = "Change the save directory"
1120:               Case 55
                        logInfo.sLogAction = "Change the recipient email address"
1130:               Case 56
                        logInfo.sLogAction = "Change the setting of user login"
1140:               Case 57
                        logInfo.sLogAction = "Update module"
1150:               Case 58
                        logInfo.sLogAction = "Cutting moduble"
1160:               Case 59
                        logInfo.sLogAction = "Install moduble"
1170:               Case 60
                        logInfo.sLogAction = "Moduble information"
1180:               Case 61
                        logInfo.sLogAction = "Activate moduble"
1190:               Case 62
                        logInfo.sLogAction = "Reconstruction"
1200:               Case 63
                        logInfo.sLogAction = "Signin"
1210:               Case 64
                        logInfo.sLogAction = "Update"
1220:               Case 65
                        logInfo.sLogAction = "Change the sender email address"
1230:               Case 66
                        logInfo.sLogAction = "Change title"


1240:           End Select

                ' logTimeMsec holds the milliseconds of the entry; its seconds are logTime.low.
1260:           logInfo.lTimeInSec = logTime.low

1270:           logInfo.lTimeInMSec = CLng(logTime.low.ToString & logTimeMsec.ToString("000"))

1280:           Call ConvertSmartDacRecorderTimeInSecToDateTime(logTime.low, logTimeMsec, dtLogTime, dstFlag, gxTimeZone, logInfo.sLogDate,
                        logInfo.sLogTimeWithMsec, logInfo.sLogTime, "", "", 0)

1290:           output.Add(logInfo)

1300:       Next


1310:   Catch ex As Exception
1320:       sErrText.Append("Error line: " & Err.Erl).AppendLine()
1330:       sErrText.Append(ex.ToString).AppendLine()
1340:       clsLog.Eventlog(sErrText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1350:   End Try

1360:   If lhandle = 0 Then
            ' Sits after End Try, so the file opened above is closed after a logged exception too.
            DllGXFileAccess.DllGXFACloseFile(tempHandle)
        End If
1370:   Return output
    End Function

#End Region

End Module
