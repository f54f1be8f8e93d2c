' Reads recorder data files through a native file-access layer and turns the results into list box
' text, a name/value array, gl_ variables and calibration records. The file routines share one
' pattern: open a handle with DllDXADVOpenReadFile (or reuse a non-zero one), query it, and close
' it when the handle is greater than 0. On an exception they append the label reported by Err.Erl
' and the exception text to a StringBuilder and pass it to clsLog.Eventlog. DXADVGetCC1Data
' depends on DXADVExportSettingCommand, which writes a PNL text file that is then parsed line by
' line and deleted. fkt_logvalue is a standalone conversion from a linear range to a base-10 log
' scale.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Text

Partial Module DllDXADVFileAccess


#Region "FileProperties"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Read File information into list box
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <param name="obj_lstbox"></param>
    ''' <returns>array with file information</returns>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Friend Function fkt_ReadDXADVFileInfo(ByRef sFileName As String, ByRef obj_lstbox As ListBox) As System.Array
        ' Holds the function name and file name from the start, so the log entry written in the
        ' catch identifies the call even when the failure happens before any data is read.
        Dim sbError As System.Text.StringBuilder
        ' Starts at 0, and DllDXADVCloseFile is called only when it is greater than 0, in both the
        ' normal path and the catch.
        Dim lHandle As Integer
        ' Any value above 0 puts a "File damaged!" line at the top of the list box, but every
        ' other field is still listed and returned, so a damaged file does not stop the display.
        Dim lErrnum As Integer

        Dim sFileType As String
        Dim sDeviceType As String
        Dim sSerialNo As String
        Dim sFileMessage As String
        ' The three channel counts and lValidDataCount are copied to their gl_ variables only
        ' after the list box has been filled, so an exception while filling it leaves those
        ' variables at their previous values.
        Dim lMeasChannelCount As Integer
        Dim lMathChannelCount As Integer
        ' Listed every time as "Ext. Ch. Count" and, when above 0, a second time as "Ext.
        ' Channel".
        Dim lExtChannelCount As Integer
        Dim lValidDataCount As Integer
        ' Split on spaces after display: the part before the first space goes to gl_sStartDate and
        ' the part after it to gl_sStartTimeMsec. With no space the whole string becomes
        ' gl_sStartDate and gl_sStartTimeMsec keeps whatever it held before; an empty string makes
        ' gl_sStartDate empty; anything after a second space is ignored.
        Dim sStartTime As String
        Dim sEndTime As String
        Dim sStartTimeEasy As String
        Dim sEndTimeEasy As String
        ' Kept as text, shown as the sampling interval and copied unchanged to gl_sSampleRate.
        Dim sSampleRate As String
        Dim sTimeCorrect As String
        Dim sTriggerDateTime As String
        Dim sTriggerDate As String
        Dim sTriggerTime As String
        Dim lTriggerNo As Integer
        ' The start and stop user lines appear in the list box only when this is above 0; the
        ' returned array carries both values either way.
        Dim lLoginUserNum As Integer
        Dim sStartUser As String
        Dim sStopUser As String
        Dim sStartedBy As String
        Dim sStoppedBy As String
        Dim sStartingCond As String
        Dim sDividingCond As String
        Dim lGroupNum As Integer
        Dim lChInGrpNum As Integer
        Dim sGroupName As String
        Dim lAlarmNum As Integer
        Dim lEventNum As Integer
        Dim lBlockNum As Integer
        Dim lAlarmON As Integer
        Dim lAlarmLevels As Integer
        ' Controls the whole batch section of the list box: when it is 0 or less, no batch name,
        ' number, comment or text lines are shown, though the batch strings still go into the
        ' returned array.
        Dim lBatchNum As Integer
        Dim sBatchApplication As String
        Dim sBatchName As String
        Dim lBatchNo As Integer
        ' These three comment strings and the eight text strings below are filled by
        ' DXADVGetBatchInfo and go only into the returned array; the list box takes its batch
        ' comments and texts from the list that call returns.
        Dim sBatchComment1 As String
        Dim sBatchComment2 As String
        Dim sBatchComment3 As String

        Dim sBatchText1 As String
        Dim sBatchText2 As String
        Dim sBatchText3 As String
        Dim sBatchText4 As String
        Dim sBatchText5 As String
        Dim sBatchText6 As String
        Dim sBatchText7 As String
        Dim sBatchText8 As String

        Dim sBatchCommentUser1 As String
        Dim sBatchCommentUser2 As String
        Dim sBatchCommentUser3 As String
        Dim sBatchCommentTime1 As String
        Dim sBatchCommentTime2 As String
        Dim sBatchCommentTime3 As String

        Dim sBatchStartAction As String
        Dim sBatchStartUser As String
        Dim sBatchStopAction As String
        Dim sBatchStopUser As String
        Dim sStartTimeMsec As String
        Dim sStartDate As String

        ' Both counts are placed into the string array as integers and, with Option Strict Off,
        ' converted to text when the array is built, under the keys "lLogNum" and "lSignatureNum".
        Dim lLogNum As Integer
        Dim lSignNum As Integer

10:     sbError = New StringBuilder

20:     sbError.Append("DllDXADVFileAccess.fkt_ReadDXADVFileInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()

40:
50:
60:     sFileType = ""
70:     sDeviceType = ""
80:     sSerialNo = ""
90:     sFileMessage = ""

100:
110:
120:
130:
140:    sStartTime = ""
150:    sEndTime = ""
160:    sStartTimeEasy = ""
170:    sEndTimeEasy = ""
180:    sSampleRate = ""
190:    sTimeCorrect = ""
200:    sTriggerDateTime = ""
210:    sTriggerDate = ""
220:    sTriggerTime = ""
230:
240:

250:    sStartUser = ""
260:    sStopUser = ""
270:    sStartedBy = ""
280:    sStoppedBy = ""
290:    sStartingCond = ""
300:    sDividingCond = ""
310:
320:
330:    sGroupName = ""
340:
350:
360:
370:
380:
390:
400:    sBatchApplication = ""
410:
420:
430:    sBatchName = ""
440:
450:    sBatchComment1 = ""
460:    sBatchComment2 = ""
470:    sBatchComment3 = ""
480:    sBatchText1 = ""
490:    sBatchText2 = ""
500:    sBatchText3 = ""
510:    sBatchText4 = ""
520:    sBatchText5 = ""
530:    sBatchText6 = ""
540:    sBatchText7 = ""
550:    sBatchText8 = ""
560:    sBatchCommentUser1 = ""
570:    sBatchCommentUser2 = ""
580:    sBatchCommentUser3 = ""
590:    sBatchCommentTime1 = ""
600:    sBatchCommentTime2 = ""
610:    sBatchCommentTime3 = ""
620:    sBatchStartAction = ""
630:    sBatchStartUser = ""
640:    sBatchStopAction = ""
650:    sBatchStopUser = ""
660:    sStartTimeMsec = ""
670:    sStartDate = ""

680:

690:    Dim cls_BatchText As cls_ListBatchData
        ' The list box code splits this list by filter: entries with lBatchCommentNo above 0 give
        ' three lines each (user, date plus time, comment), and entries with lBatchTextNo above 0
        ' give one text line. FindAll keeps the list's order, an entry matching both filters
        ' appears in both places, and one matching neither is not shown.
        Dim cls_BatchTexts As List(Of cls_ListBatchData)

        Dim cls_Sign As cls_ListSign
        ' Each signature adds two list lines with the same "Signature n:" label, the first holding
        ' the status and the second the comment; gl_bDemoVersion is passed through to
        ' DXADVGetSignEx as it is.
        Dim cls_Signs As List(Of cls_ListSign)

        ' Built only on success: 41 rows of two columns, where column 0 is a fixed key such as
        ' "sFileType" and column 1 the value as text. Callers reading it by position depend on
        ' this row order; on failure the function returns Nothing instead.
        Dim sOutput(,) As String
        ' Alias for obj_lstbox.Items; clearing it before adding means each call replaces the
        ' previous file's lines rather than appending to them.
        Dim oitems As ListBox.ObjectCollection

        ' All three native queries run before the list box is touched, so the handle can be closed
        ' as soon as reading ends.
        Try
700:        DllDXADVOpenReadFile(sFileName, lHandle)

            'Read file infos
710:        DXADVGetInfo(lHandle, sFileName, lErrnum, sFileType, sDeviceType, sSerialNo, _
                         sFileMessage, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, _
                         sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, _
                         sTriggerDate, sTriggerTime, lTriggerNo, lLoginUserNum, _
                         sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, _
                         lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, _
                         lBlockNum, lAlarmON, lAlarmLevels, sStartDate, sStartTimeMsec, _
                         sStartTimeEasy, sEndTimeEasy, lLogNum, lSignNum)

720:

730:        cls_BatchTexts = New List(Of cls_ListBatchData)
740:        cls_BatchTexts = DXADVGetBatchInfo(lHandle, sFileName, lBatchNum, sBatchName, lBatchNo, sBatchApplication, _
                                                sBatchComment1, sBatchComment2, sBatchComment3, _
                                                sBatchStartAction, sBatchStartUser, sBatchStopAction, sBatchStopUser, _
                                                sBatchText1, sBatchText2, sBatchText3, sBatchText4, sBatchText5, sBatchText6, _
                                                sBatchText7, sBatchText8, _
                                                sBatchCommentUser1, sBatchCommentTime1, sBatchCommentUser2, sBatchCommentTime2, _
                                                sBatchCommentUser3, sBatchCommentTime3)

750:

760:        cls_Signs = New List(Of cls_ListSign)
770:        cls_Signs = DXADVGetSignEx(lHandle, sFileName, gl_bDemoVersion)


780:        If lHandle > 0 Then
                ' From here on only the local copies filled above are used, so the file no longer
                ' needs to be open.
                DllDXADVCloseFile(lHandle)
            End If

790:        oitems = obj_lstbox.Items

800:        oitems.Clear()

810:        If lErrnum > 0 Then
820:            oitems.Add(Chr(9) & "File damaged!")
830:
            End If

840:        oitems.Add("File Type: " & Chr(9) & sFileType)
850:        oitems.Add("Device Type: " & Chr(9) & sDeviceType)
860:        oitems.Add("Serial No: " & Chr(9) & sSerialNo)
870:        oitems.Add("File Message: " & Chr(9) & sFileMessage)
880:        oitems.Add("Meas. Ch. Count: " & Chr(9) & Trim(Str(lMeasChannelCount)))
890:        oitems.Add("Math. Ch. Count: " & Chr(9) & Trim(Str(lMathChannelCount)))
900:        oitems.Add("Ext. Ch. Count: " & Chr(9) & Trim(Str(lExtChannelCount)))
910:        oitems.Add("Data Count: " & Chr(9) & Trim(Str(lValidDataCount)))

920:        oitems.Add("Start Time: " & Chr(9) & sStartTime)
930:        oitems.Add("End Time: " & Chr(9) & sEndTime)
940:        If lExtChannelCount > 0 Then
                ' Str without Trim keeps the leading space Str gives non-negative numbers, so this
                ' value prints with an extra space after the tab, unlike the trimmed counts.
                oitems.Add("Ext. Channel: " & Chr(9) & Str(lExtChannelCount))
            End If
950:        oitems.Add("Alarm Num.: " & Chr(9) & Trim(Str(lAlarmNum)))
960:        oitems.Add("Event Num.: " & Chr(9) & Trim(Str(lEventNum)))

970:        oitems.Add("Sampling Int.: " & Chr(9) & sSampleRate)
980:        oitems.Add("Time Correct.: " & Chr(9) & sTimeCorrect)
990:        oitems.Add("Trigger Time: " & Chr(9) & sTriggerDateTime)
1000:       oitems.Add("Trigger No: " & Chr(9) & Trim(Str(lTriggerNo)))
1010:       If lLoginUserNum > 0 Then
1020:           oitems.Add("Start User: " & Chr(9) & sStartUser)
1030:           oitems.Add("Stop User: " & Chr(9) & sStopUser)
1040:
            End If
1050:       oitems.Add("Started by: " & Chr(9) & sStartedBy)
1060:       oitems.Add("Stopped by: " & Chr(9) & sStoppedBy)
1070:       oitems.Add("Starting Cond.: " & Chr(9) & sStartingCond)
1080:       oitems.Add("Dividing Cond.: " & Chr(9) & sDividingCond)

1090:       oitems.Add("Group Name: " & Chr(9) & sGroupName)

1100:       If lBatchNum > 0 Then
1110:           oitems.Add("")
1120:           oitems.Add("Batch Name: " & Chr(9) & sBatchName)
1130:           oitems.Add("Batch No: " & Chr(9) & Chr(9) & Trim(Str(lBatchNo)))

1140:           Dim retComments As List(Of cls_ListBatchData)
                ' The same variable is reused for the text filter below; each FindAll returns a
                ' new list, so the one created here is replaced at once.
                retComments = New List(Of cls_ListBatchData)

1150:           retComments = cls_BatchTexts.FindAll(Function(y As cls_ListBatchData) y.lBatchCommentNo > 0)

1160:           For Each cls_BatchText In retComments
1170:               oitems.Add("Comment user " & cls_BatchText.lBatchCommentNo.ToString & ": " & Chr(9) & cls_BatchText.sBatchCommentUser)
1180:               oitems.Add("Comment time " & cls_BatchText.lBatchCommentNo.ToString & ": " & Chr(9) & cls_BatchText.sBatchCommentDate & " " & cls_BatchText.sBatchCommentTime)
1190:               oitems.Add("Comment " & cls_BatchText.lBatchCommentNo.ToString & ": " & Chr(9) & cls_BatchText.sBatchComment)
1200:
                Next

1210:           retComments = cls_BatchTexts.FindAll(Function(y As cls_ListBatchData) y.lBatchTextNo > 0)
1220:           For Each cls_BatchText In retComments
1230:               oitems.Add("Text " & cls_BatchText.lBatchTextNo.ToString & ": " & Chr(9) & cls_BatchText.sbatchText)
1240:
                Next

1250:           oitems.Add("")
1260:
            End If
1270:       If cls_Signs.Count > 0 Then
1280:           For Each cls_Sign In cls_Signs
1290:               oitems.Add("Signature " & cls_Sign.SignNo.ToString & ": " & Chr(9) & cls_Sign.sSignStatus)
1300:               oitems.Add("Signature " & cls_Sign.SignNo.ToString & ": " & Chr(9) & cls_Sign.sSignComment)
1310:
                Next
1320:
            End If


1330:       oitems = Nothing

            'save the measurement value count
1340:       gl_iMeasurementcount = lValidDataCount

            ' save number of channels
1350:       gl_lMeasChannelCount = lMeasChannelCount
1360:       gl_lMathChannelCount = lMathChannelCount
1370:       gl_lExtChannelCount = lExtChannelCount

1380:       Dim aTmpTime As String() = sStartTime.Split(" "c)
1390:       If aTmpTime.Length > 1 Then
                ' Example with placeholders: a start time of "X Y" gives gl_sStartDate "X" and
                ' gl_sStartTimeMsec "Y".
                gl_sStartTimeMsec = aTmpTime(1)
            End If

1400:       gl_sStartDate = aTmpTime(0)
1410:       gl_sSampleRate = sSampleRate

1420:       sOutput = New String(,) {{"sFileType", sFileType}, _
                                     {"sDeviceType", sDeviceType}, _
                                     {"sSerialNo", sSerialNo}, _
                                     {"sFileMessage", sFileMessage}, _
                                     {"lMeasChannelCount", lMeasChannelCount.ToString}, _
                                     {"lMathChannelCount", lMathChannelCount.ToString}, _
                                     {"lExtChannelCount", lExtChannelCount.ToString}, _
                                     {"lValidDataCount", lValidDataCount.ToString}, _
                                     {"sStartTime", sStartTime}, _
                                     {"sEndTime", sEndTime}, _
                                     {"sStartTimeEasy", sStartTimeEasy}, _
                                     {"sEndTimeEasy", sEndTimeEasy}, _
                                     {"lAlarmNum", lAlarmNum.ToString}, _
                                     {"lEventNum", lEventNum.ToString}, _
                                     {"sSampleRate", sSampleRate}, _
                                     {"sTimeCorrect", sTimeCorrect}, _
                                     {"sTriggerDateTime", sTriggerDateTime}, _
                                     {"lTriggerNo", lTriggerNo.ToString}, _
                                     {"sStartUser", sStartUser}, _
                                     {"sStopUser", sStopUser}, _
                                     {"sStartedBy", sStartedBy}, _
                                     {"sStoppedBy", sStoppedBy}, _
                                     {"sStartingCond", sStartingCond}, _
                                     {"sDividingCond", sDividingCond}, _
                                     {"sGroupName", sGroupName}, _
                                     {"sBatchApplication", sBatchApplication}, _
                                     {"sBatchName", sBatchName}, _
                                     {"lBatchNo", lBatchNo.ToString}, _
                                     {"sBatchComment1", sBatchComment1}, _
                                     {"sBatchComment2", sBatchComment2}, _
                                     {"sBatchComment3", sBatchComment3}, _
                                     {"sBatchText1", sBatchText1}, _
                                     {"sBatchText2", sBatchText2}, _
                                     {"sBatchText3", sBatchText3}, _
                                     {"sBatchText4", sBatchText4}, _
                                     {"sBatchText5", sBatchText5}, _
                                     {"sBatchText6", sBatchText6}, _
                                     {"sBatchText7", sBatchText7}, _
                                     {"sBatchText8", sBatchText8}, _
                                     {"lLogNum", lLogNum}, _
                                     {"lSignatureNum", lSignNum}}

1430:       Return sOutput

        Catch ex As Exception
1450:       If lHandle > 0 Then
                ' The list box is not cleared in this path: if the failure happened before
                ' Items.Clear, the error lines are added below whatever was shown before.
                DllDXADVCloseFile(lHandle)
            End If

1460:       sbError.Append("Error line: " & Err.Erl).AppendLine()
1470:       sbError.Append(ex.ToString).AppendLine()
1480:       Call clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

1490:       Dim objItems As ListBox.ObjectCollection
            ' The log text is split on line feeds only. AppendLine writes Environment.NewLine,
            ' which on Windows is a carriage return plus a line feed, so each item keeps a
            ' trailing carriage return, and the part after the final line feed becomes an empty
            ' last item.
            objItems = obj_lstbox.Items
1500:       Dim tmp() As String = Split(sbError.ToString, Chr(10))
1510:       For Each sTmp As String In tmp
1520:           objItems.Add(sTmp.ToString)
1530:
            Next
1540:       objItems = Nothing

1550:       Return Nothing
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' calculate in advanced way loga. file values
    '''                 file:  file value value parameters 
    '''                        (scalevaluemax - scalevaluemin) * (MV - lStartPosition) 
    '''                        ----------------------------------------------------
    '''                        (lEndPosition - lStartPosition)                      
    '''                 system: dLogDiff=dlogmax - dlogmin
    ''' </summary>
    ''' <param name="dFileValue">file value</param>
    ''' <param name="dLogMax">logarithmic boundary values for scale</param>
    ''' <param name="dLogMin">logarithmic boundary values for scale</param>
    ''' <param name="lMin">logarithmic boundary values for scale</param>
    ''' <param name="lMax">lMax boundary for value</param>
    ''' <returns>Double value</returns>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Friend Function fkt_logvalue(ByRef dFileValue As Object, _
                                 ByRef dLogMax As Integer, _
                                 ByRef dLogMin As Integer, _
                                 ByRef lMin As Double, _
                                 ByRef lMax As Double) As Double
        ' Written to the log only if the late-bound arithmetic throws, for example when dFileValue
        ' cannot be converted to a number; the function then returns 0.
        Dim sbError As System.Text.StringBuilder
        ' Maps a position between lMin and lMax onto a base-10 log scale from dLogMin to dLogMax:
        ' 10 ^ ((dLogMax - dLogMin) * (value - lMin) / (lMax - lMin) + dLogMin). Example: dLogMin
        ' 0, dLogMax 3, lMin 0, lMax 100 and value 50 give 3 * 50 / 100 = 1.5 and 10 ^ 1.5 ≈
        ' 31.62; value 0 gives 1 and value 100 gives 1000.
        Dim dReturn As Double
10:     sbError = New StringBuilder

20:     sbError.Append("DllDXADVFileAccess.fkt_logvalue").AppendLine()
30:     dReturn = 0.0#
40:
        ' Equal lMin and lMax divide by zero in Double arithmetic, which yields Infinity or NaN
        ' rather than an exception, so the catch is not reached in that case.
        Try
            ' With Option Strict Off these Object variables make the arithmetic late-bound, so the
            ' subtraction with dFileValue is resolved at run time from the value it actually
            ' holds.
            Dim dLogDiff As Object
            Dim dFileDiff As Object
            Dim dSystemDiff As Object
50:
60:         dLogDiff = dLogMax - dLogMin
70:         dFileDiff = dFileValue - lMin
80:         dSystemDiff = lMax - lMin
90:         dReturn = 10 ^ ((dLogDiff * dFileDiff) / dSystemDiff + dLogMin)
100:
        Catch ex As Exception
110:        sbError.Append("Error line: " & Err.Erl).AppendLine()
120:        sbError.Append(ex.ToString).AppendLine()
130:        Call clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

140:
        End Try
150:    Return dReturn

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Get user info of ADV file
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <param name="sUserName"></param>
    ''' <param name="sUserID"></param>
    ''' <param name="sUserPW"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------

    Friend Function DXAdvGetUserInfo(ByRef sFileName As String, _
                                     ByRef sUserName() As String, _
                                     ByRef sUserID() As String, _
                                     ByRef sUserPW() As String) As Boolean

        ' The count from DllDXADVGetLoginUserNum sizes the three ByRef arrays, then one
        ' DllDXADVGetLoginUserInfo call per index fills one element of each. Returns True on
        ' success and False after logging an exception.
        Dim sbError As System.Text.StringBuilder
10:     sbError = New StringBuilder

20:     sbError.Append("DllDXADVFileAccess.DXAdvGetUserInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:
        Try
            Dim lHandle As Integer
            ' If this is 0, ReDim to -1 produces empty arrays, the loop does not run and the
            ' function still returns True.
            Dim lUserNum As Integer
            Dim lLoginMode As Integer
            Dim lSignAuth As Integer
            ' The fixed lengths 24, 16 and 24 set the buffer sizes handed to
            ' DllDXADVGetLoginUserInfo; the same three buffers serve every user, and each result
            ' goes through fkt_StrFilter with one shared character list before it is stored.
            Dim sUserNameTmp As VB6.FixedLengthString
            Dim sUserIDTmp As VB6.FixedLengthString
            Dim sUserPWTmp As VB6.FixedLengthString
            Dim iPWStatus As Integer
            Dim iAccStatus As Integer
            Dim iAccLevel As Integer
50:
60:
70:
80:
90:         sUserNameTmp = New VB6.FixedLengthString(24)
100:        sUserIDTmp = New VB6.FixedLengthString(16)
110:        sUserPWTmp = New VB6.FixedLengthString(24)
120:
130:
140:
150:        Dim sGroupName As New VB6.FixedLengthString(16)

160:        DllDXADVOpenReadFile(sFileName, lHandle)
170:        DllDXADVGetLoginUserNum(lHandle, lUserNum)
180:        ReDim sUserName(lUserNum - 1)
190:        ReDim sUserID(lUserNum - 1)
200:        ReDim sUserPW(lUserNum - 1)
210:        Dim iCount As Integer = 0

220:        For iCount = 0 To lUserNum - 1
230:            DllDXADVGetLoginUserInfo(lHandle, iCount, lLoginMode, lSignAuth, sUserNameTmp.Value, sUserIDTmp.Value, sUserPWTmp.Value, iPWStatus, iAccStatus, iAccLevel)
240:            sUserName(iCount) = DllDXFileAccess.fkt_StrFilter(sUserNameTmp.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
250:            sUserID(iCount) = DllDXFileAccess.fkt_StrFilter(sUserIDTmp.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
260:            sUserPW(iCount) = DllDXFileAccess.fkt_StrFilter(sUserPWTmp.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
270:
            Next
280:        If lHandle > 0 Then
                DllDXADVCloseFile(lHandle)
            End If
290:        Return True

        Catch ex As Exception
310:        sbError.Append("Error line: " & Err.Erl).AppendLine()
320:        sbError.Append(ex.ToString).AppendLine()
330:        Call clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

340:        Return False
        End Try

    End Function

    ''' <summary>
    ''' Transforms a ADV file into a pnl file
    ''' </summary>
    ''' <param name="lhandle"></param>
    ''' <param name="sFileName">please insert a adv file name here that is already opened</param>
    ''' <returns>a string with the name of the pnl file</returns>
    Friend Function DXADVExportSettingCommand(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef sExportFilenamePath As String = "") As String
10:     Dim sbError As System.Text.StringBuilder = New System.Text.StringBuilder
20:     sbError.Append("DllDXADVFileAccess.DXADVExportSettingCommand").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     sbError.Append("ExportFilename:" & sExportFilenamePath).AppendLine()
50:     Dim sOutFileName As String = sExportFilenamePath

60:
80:     Dim Count As Integer
70:
        ' lhandle is Long and j is Integer, so with Option Strict Off the assignment narrows
        ' implicitly and a value above Integer.MaxValue raises OverflowException, which the catch
        ' handles.
        Try
90:         Dim j As Integer = lhandle
100:        If lhandle = 0 Then
                ' Output name rule: a given name that already ends in .pnl, in any letter case, is
                ' kept, and any other name gets .pnl appended, so "out.txt" becomes "out.txt.pnl".
                ' An empty name uses a temporary file from clsFU.GetTempFile, which
                ' DXADVGetCC1Data deletes after reading it.
                DllDXADVOpenReadFile(sFileName, j)
            End If

110:        If sOutFileName.Length > 0 Then
120:            If clsFU.GetFileExtension(sOutFileName).ToUpper <> "PNL" Then
130:                sOutFileName = sOutFileName & ".pnl"
140:
                End If
150:
            Else
160:            sOutFileName = clsFU.GetTempFile("Lanrevo", "")
170:
            End If
180:        clsFU.GetPathOnly(sFileName, True)

190:        clsFU.GetPathOnly(sOutFileName, True)
200:        outFileName.Value = sOutFileName
210:        Count = DllDXADVExportSettingCommand(j, outFileName.Value)

220:        If j > 0 Then
                ' Closes the handle used here: the one opened above, or the one the caller passed
                ' in. The caller must not use its handle after this call, because lhandle is ByVal
                ' and the caller's variable still holds the old value.
                Dim i As Integer = j
                DllDXADVCloseFile(i)
                lhandle = i
            End If

230:        Return sOutFileName

        Catch ex As Exception
            ' On failure the handle passed in by the caller is closed when non-zero, the error is
            ' logged and an empty string is returned. DXADVGetCC1Data passes that empty name on to
            ' StreamReader, which throws and sends control to its own catch.
            If lhandle > 0 Then
                Dim i As Integer = lhandle
                DllDXADVCloseFile(i)
                lhandle = i
            End If
250:        sbError.Append("Error line: " & Err.Erl).AppendLine()
260:        sbError.Append(ex.ToString).AppendLine()
270:        Call clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

280:        Return ""
        End Try

    End Function
#End Region

    'New Data Classe
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Get List of cc1 Data from advanalyser
    ''' </summary>
    ''' <param name="lhandle"></param>
    ''' <param name="sFileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DXADVGetCC1Data(ByVal lhandle As Long, _
                                    ByVal sFileName As String, _
                                    Optional ByRef sIncludeChannel() As String = Nothing, _
                                    Optional ByRef sExcludeChannel() As String = Nothing, _
                                    Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListCC1Data)


10:     Dim Retcc1data As cls_ListCC1Data
20:     Dim Result As New List(Of cls_ListCC1Data)
30:     Dim RetIncludechc1data As New List(Of cls_ListCC1Data)
        ' Parses the exported settings text and keeps only lines that start with "EH" and have
        ' "SET" as the second field. For example, "EH12,SET,3,1.5,1.48" gives ChannelNo 12,
        ' SETCount 3, MeasuredValue 1.5 and TrueValue 1.48. CInt and CDbl follow the current
        ' culture. A line shorter than two characters, such as an empty one, is skipped.
        Dim sFileNamePNL As String

40:     Dim sbError As System.Text.StringBuilder = New System.Text.StringBuilder
50:     sbError.Append("DllDXADVFileAccess.DXADVExportSettingCommand").AppendLine()
60:     sbError.Append(sFileName).AppendLine()
70:     sFileNamePNL = ""
80:
90:
        ' Passing 0 as the handle makes the export open and close the file itself, and leaving out
        ' the output name gives a temporary PNL file. If the export fails, StreamReader throws
        ' ArgumentException for the empty name and the list comes back empty. An "EH" line with
        ' too few fields or a non-numeric value also throws, and the entries parsed so far are
        ' returned without the include or exclude filters.
        Try
100:        sFileNamePNL = DXADVExportSettingCommand(0, sFileName)
110:        Dim CSV_File_Reader As New StreamReader(sFileNamePNL)
120:        Dim row As String = ""
130:        Dim fields() As String
140:        Do While CSV_File_Reader.EndOfStream = False
150:            row = CSV_File_Reader.ReadLine
160:            If Left(row, 2) = "EH" Then
170:                fields = row.Split(",")
180:                If fields(1).ToUpper = "SET" Then
190:                    Retcc1data = New cls_ListCC1Data
200:                    Retcc1data.ChannelNo = CInt(fields(0).Substring(2))
210:                    Retcc1data.SETCount = CInt(fields(2))
220:                    Retcc1data.MeasuredValue = CDbl(fields(3))
230:                    Retcc1data.TrueValue = CDbl(fields(4))
240:                    Result.Add(Retcc1data)
250:
                    End If
260:
                End If
270:
            Loop
            ' The reader is closed before DeleteFile so the PNL file is no longer held open when
            ' it is removed. The include list then collects matches in include-list order, once
            ' per listed occurrence, and passes them through cls_data.CopyList. The exclude list
            ' loops over a ToArray copy, because removing from a List during its own For Each
            ' would throw. Channel strings go through CInt, so a non-numeric entry throws.
            CSV_File_Reader.Close()
280:        clsFU.DeleteFile(sFileNamePNL, True)
290:
300:        If IsNothing(sIncludeChannel) = False Then
310:            For i = 0 To sIncludeChannel.Length - 1
320:                Dim chNo As Integer = CInt(sIncludeChannel(i))
330:                For Each Retcc1data In Result
340:                    If Retcc1data.ChannelNo = chNo Then
350:                        RetIncludechc1data.Add(Retcc1data)
360:
                        End If
370:
                    Next
380:
                Next
390:            Result.Clear()
400:            Dim pClsData As New cls_data
410:            Result = pClsData.CopyList(RetIncludechc1data)

420:
            End If
430:        If IsNothing(sExcludeChannel) = False Then
440:            For i = 0 To sExcludeChannel.Length - 1
450:                Dim chNo As Integer = CInt(sExcludeChannel(i))
460:                For Each Retcc1data In Result.ToArray()
470:                    If Retcc1data.ChannelNo = chNo Then
480:                        Result.Remove(Retcc1data)
490:
                        End If
500:
                    Next
510:
                Next
520:
            End If
530:
        Catch ex As Exception
540:        sbError.Append("Error line: " & Err.Erl).AppendLine()
550:        sbError.Append(ex.ToString).AppendLine()
560:        Call clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

570:
        End Try
580:    Return Result
    End Function


End Module
