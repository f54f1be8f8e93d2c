' Reads recorder data files through the DllGXFA file-access calls and turns what they return into
' display text, lookup tables and shared arrays. fkt_ReadGXFileInfo must run first. It opens the
' file, pulls header and batch details, fills a ListBox and a key/value table, and stores the
' channel counts, sample count, start date/time and sample rate in module globals.
' fkt_getMeasurementDataGX then reopens the same file, sizes the shared measurement arrays from
' those globals and fills them. The two user-info functions each open the file on their own and
' read its login user list.
Option Strict Off
Option Explicit On

Imports System.Text
Partial Module DllGXFileAccessFkt


   ''' <summary>
   ''' Maps a channel type code to a label, for example 2 gives "mathematics". Any code outside 0 to
   ''' 3 matches no Case, so the function returns Nothing. The ByRef argument is only read.
   ''' </summary>
   Private Function fkt_getsChannelType(ByRef lChannelType As Integer) As String
      Select Case lChannelType
         Case 0
            fkt_getsChannelType = "unknown"
         Case 1
            fkt_getsChannelType = "measure"
         Case 2
            fkt_getsChannelType = "mathematics"
         Case 3
            fkt_getsChannelType = "communication"
      End Select
   End Function

   ''' <summary>
   ''' Opens the file, reads its header and batch details, closes it, then lists them in obj_lstbox
   ''' and returns them as a name/value table. It also leaves the channel counts, sample count,
   ''' start date/time and sample rate in globals, and fkt_getMeasurementDataGX sizes and seeds its
   ''' arrays from those globals.
   ''' </summary>
   Friend Function fkt_ReadGXFileInfo(ByRef sFileName As String, ByRef obj_lstbox As ListBox) As System.Array

10:
      ' The method name and file name go into the log buffer first, so the Catch block can write
      ' them out together with the error. The numeric labels such as "790:" are what Err.Erl
      ' reports there. A failure inside GXGetInfo would log 790, the last label passed.
      Dim dy_logtext As New System.Text.StringBuilder
20:
      dy_logtext.Append("DLLGXFileAccessFkt.fkt_ReadGXFileInfo").AppendLine()
30:
      dy_logtext.Append(sFileName).AppendLine()
40:
50:
      ' iFileID starts at 0, and every close below runs only when iFileID > 0. If the open leaves
      ' it at 0, no close is attempted.
      Dim iFileID As Integer
      Dim lDayLightSetting As Integer, lFileStatus As Integer
      Dim sFileType As String, dy_sDeviceType As String, dy_sSerialNo As String, sFileMessage As String
      Dim lMeasChannelCount As Integer, lMathChannelCount As Integer, lExtChannelCount As Integer, lValidDataCount As Integer
      Dim sStartTime As String, sEndTime As String, sStartTimeEasy As String, sEndTimeEasy As String
      Dim sSampleRate As String, sTimeCorrect As String, sTriggerDateTime As String, sTriggerDate As String, sTriggerTime As String
      Dim lTriggerNo As Integer, lLoginUserNum As Integer
      Dim sStartUserName As String, sStopUserName As String, sStartedBy As String, sStoppedBy As String, sStartingCond As String, sDividingCond As String
      Dim lAux1 As Integer, lAux2 As Integer
      Dim dy_sGroupName As String
      Dim lAlarmNum As Integer, lEventNum As Integer, lAux3 As Integer, lImageNum As Integer, lAux4 As Integer, lAux5 As Integer, lBatchEnabled As Integer
      Dim sBatchApplication As String, sBatchName As String, lBatchNo As Integer
      Dim sBatchComment1 As String, sBatchComment2 As String, sBatchComment3 As String
      Dim sBatchText1 As String, sBatchText2 As String, sBatchText3 As String, sBatchText4 As String, sBatchText5 As String, sBatchText6 As String, sBatchText7 As String, sBatchText8 As String
      Dim sBatchAux1 As String, sBatchAux2 As String, sBatchAux3 As String, sBatchAux4 As String, sBatchAux5 As String, sBatchAux6 As String, sBatchAux7 As String, sBatchAux8 As String, sBatchAux9 As String, sBatchAux10 As String
      Dim sStartTimeMsec As String, sStartDate As String, sEndDate As String, sEndTimeMsec As String
      Dim lStartSerial As Integer, lEndSerial As Integer, lTimeZone As Integer, lLogDigit As Integer, lLogNum As Integer, lSignatureNum As Integer
      Dim sProcessType As String, sCalibrationMode As String, sTriggerTimeMsec As String
      Dim cCls_ListSign As cls_ListSign
      Dim dt_Sign As List(Of cls_ListSign)
      Dim sSplitList() As String
      Dim sArrayList As String(,)
      Dim oitems As System.Windows.Forms.ListBox.ObjectCollection

      Try
60:
70:
80:
         sFileType = "" ' Must be initialised as empty string to avoid unassigned var. compile error
90:
         dy_sDeviceType = ""
100:
         dy_sSerialNo = ""
110:
         sFileMessage = ""
120:
130:
140:
150:
160:
         sStartTime = "" ' Must be initialised as empty string to avoid unassigned var. compile error
170:
         sEndTime = "" ' Must be initialised as empty string to avoid unassigned var. compile error
180:
         sStartTimeEasy = "" ' Must be initialised as empty string to avoid unassigned var. compile error
190:
         sEndTimeEasy = "" ' Must be initialised as empty string to avoid unassigned var. compile error
200:
         sSampleRate = ""
210:
         sTimeCorrect = ""
220:
         sTriggerDateTime = ""
230:
         sTriggerDate = ""
240:
         sTriggerTime = ""
250:
260:
270:
         sStartUserName = ""
280:
         sStopUserName = ""
290:
         sStartedBy = ""
300:
         sStoppedBy = ""
310:
         sStartingCond = ""
320:
         sDividingCond = ""
330:
340:
350:
         dy_sGroupName = ""
360:
370:
380:
390:
400:
410:
420:
430:
         sBatchApplication = ""
440:
450:
460:
         sBatchName = ""
470:
480:
         sBatchComment1 = ""
490:
         sBatchComment2 = ""
500:
         sBatchComment3 = ""
510:
         sBatchText1 = ""
520:
         sBatchText2 = ""
530:
         sBatchText3 = ""
540:
         sBatchText4 = ""
550:
         sBatchText5 = ""
560:
         sBatchText6 = ""
570:
         sBatchText7 = ""
580:
         sBatchText8 = ""
590:
         sBatchAux1 = ""
600:
         sBatchAux2 = ""
610:
         sBatchAux3 = ""
620:
         sBatchAux4 = ""
630:
         sBatchAux5 = ""
640:
         sBatchAux6 = ""
650:
         sBatchAux7 = ""
660:
         sBatchAux8 = ""
670:
         sBatchAux9 = ""
680:
         sBatchAux10 = ""
690:
         sStartTimeMsec = ""
700:
         sStartDate = ""
710:
720:
730:
740:
750:
         sProcessType = ""
760:
         sCalibrationMode = ""
770:
         sTriggerTimeMsec = ""
780:
         ' The open status goes into the shared dy_iErrStatus, and this method does not branch on
         ' it. The reads that follow depend only on iFileID.
         dy_iErrStatus = DllGXFAOpenFile(sFileName, iFileID)

790:
         ' All outputs are ByRef and positional.
         GXGetInfo(iFileID, sFileName, lFileStatus, sFileType, dy_sDeviceType, dy_sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lLoginUserNum, sStartUserName, sStopUserName, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lAux1, lAux2, dy_sGroupName, lAlarmNum, lEventNum, lAux3, lAux4, lAux5, sStartDate, sStartTimeMsec, sStartTimeEasy, sEndTimeEasy, sEndDate, sEndTimeMsec, lStartSerial, lEndSerial, lTimeZone, lLogDigit, lImageNum, lDayLightSetting, lLogNum, lSignatureNum, sProcessType, sCalibrationMode, sTriggerTimeMsec)

800:
         ' Arguments are positional and deliberately not in name order: Aux7 to Aux10 follow the
         ' comments, and the later Aux fields interleave as 1, 4, 2, 5, 3, 6. Reordering them
         ' would put values in the wrong variables.
         GXGetBatchInfo(iFileID, sFileName, lBatchEnabled, sBatchName, lBatchNo, sBatchApplication, sBatchComment1, sBatchComment2, sBatchComment3, sBatchAux7, sBatchAux8, sBatchAux9, sBatchAux10, sBatchText1, sBatchText2, sBatchText3, sBatchText4, sBatchText5, sBatchText6, sBatchText7, sBatchText8, sBatchAux1, sBatchAux4, sBatchAux2, sBatchAux5, sBatchAux3, sBatchAux6)

810:

820:

         dt_Sign = New List(Of cls_ListSign)
830:

         ' The file is closed before any UI work, because every value needed later has already
         ' been copied into locals.
         If iFileID > 0 Then
            DllGXFACloseFile(iFileID)
         End If
840:
         oitems = obj_lstbox.Items
850:
         ' Clearing first means the box shows only this file's details, not those of a file read
         ' earlier.
         oitems.Clear()
860:
         ' A nonzero status only adds a warning row at the top. The remaining fields are still
         ' listed from whatever the reads returned.
         If lFileStatus > 0 Then
870:
            oitems.Add("" & vbTab & "File damaged!")
880:
         End If
890:
         oitems.Add("File Type: " & vbTab & sFileType)
900:
         oitems.Add("Device Type: " & vbTab & dy_sDeviceType)
910:
         oitems.Add("Serial No: " & vbTab & dy_sSerialNo)
920:
         oitems.Add("File Message: " & vbTab & sFileMessage)
930:
         ' Str puts a leading space before non-negative numbers, so Str(12) is " 12", and Trim
         ' removes it to give "12".
         oitems.Add("Meas. Ch. Count: " & vbTab & Trim(Str(lMeasChannelCount)))
940:
         oitems.Add("Math. Ch. Count: " & vbTab & Trim(Str(lMathChannelCount)))
950:
         oitems.Add("Ext. Ch. Count: " & vbTab & Trim(Str(lExtChannelCount)))
960:
         oitems.Add("Data Count: " & vbTab & Trim(Str(lValidDataCount)))
970:
         ' The displayed start and end combine the separate date and millisecond-time outputs. The
         ' globals set further down come instead from splitting sStartTime.
         oitems.Add("Start Time: " & vbTab & sStartDate & " " & sStartTimeMsec)
980:
         oitems.Add("End Time: " & vbTab & sEndDate & " " & sEndTimeMsec)
990:
         ' Under Option Strict Off, & converts the Integer to text implicitly, so no Str/Trim is
         ' needed here.
         oitems.Add("Start Serial: " & vbTab & lStartSerial)
1000:
         oitems.Add("End Serial: " & vbTab & lEndSerial)
1010:
         oitems.Add("Time Zone: " & vbTab & lTimeZone.ToString)
1020:
         oitems.Add("Day Light active: " & vbTab & lDayLightSetting.ToString)
1030:
         oitems.Add("Log Digit: " & vbTab & lLogDigit)
1040:
         oitems.Add("Alarm Num.: " & vbTab & Trim(Str(lAlarmNum)))
1050:
         oitems.Add("Event Num.: " & vbTab & lEventNum.ToString)
1060:
         oitems.Add("Operation Log: " & vbTab & lLogNum.ToString)
1070:
         oitems.Add("Image Num.: " & vbTab & lImageNum.ToString)
1080:
         oitems.Add("Sampling Int.: " & vbTab & sSampleRate) ' in sec
1090:
         oitems.Add("Time Correct.: " & vbTab & sTimeCorrect)
1100:
         oitems.Add("Trigger Time: " & vbTab & sTriggerDate & " " & sTriggerTimeMsec)
1110:
         oitems.Add("Trigger No: " & vbTab & Trim(Str(lTriggerNo)))
1120:
         ' Start and stop user names are listed only when the file reports at least one login
         ' user.
         If lLoginUserNum > 0 Then
1130:
            oitems.Add("Start User: " & vbTab & sStartUserName)
1140:
            oitems.Add("Stop User: " & vbTab & sStopUserName)
1150:
         End If
1160:
         oitems.Add("Started by: " & vbTab & sStartedBy)
1170:
         oitems.Add("Stopped by: " & vbTab & sStoppedBy)
1180:
         oitems.Add("Starting Cond.: " & vbTab & sStartingCond)
1190:
         oitems.Add("Dividing Cond.: " & vbTab & sDividingCond)
1200:
         oitems.Add("Process Type: " & vbTab & sProcessType)
1210:
         oitems.Add("Calibration Mode: " & vbTab & sCalibrationMode)
1220:
         oitems.Add("Group Name: " & vbTab & dy_sGroupName)
1230:
         ' The batch block, framed by blank rows, appears only when batch mode is reported as
         ' enabled. The batch values still go into the returned table either way.
         If lBatchEnabled > 0 Then
1240:
            oitems.Add("")
1250:
            oitems.Add("Application : " & vbTab & sBatchApplication)
1260:
            oitems.Add("Batch Name: " & vbTab & sBatchName)
1270:
            oitems.Add("Batch No: " & vbTab & vbTab & Trim(Str(lBatchNo)))
1280:
            oitems.Add("Comment 1: " & vbTab & sBatchComment1)
1290:
            oitems.Add("Comment 2: " & vbTab & sBatchComment2)
1300:
            oitems.Add("Comment 3: " & vbTab & sBatchComment3)
1310:
            oitems.Add("Text 1: " & vbTab & sBatchText1)
1320:
            oitems.Add("Text 2: " & vbTab & sBatchText2)
1330:
            oitems.Add("Text 3: " & vbTab & sBatchText3)
1340:
            oitems.Add("Text 4: " & vbTab & sBatchText4)
1350:
            oitems.Add("Text 5: " & vbTab & sBatchText5)
1360:
            oitems.Add("Text 6: " & vbTab & sBatchText6)
1370:
            oitems.Add("Text 7: " & vbTab & sBatchText7)
1380:
            oitems.Add("Text 8: " & vbTab & sBatchText8)
1390:
            oitems.Add("")
1400:
         End If
1410:
         ' Each signature entry produces two rows with the same "Signature n:" prefix: the first
         ' holds the status, the second the comment.
         If dt_Sign.Count > 0 Then
1420:
            For Each cCls_ListSign In dt_Sign
1430:
               oitems.Add("Signature " & cCls_ListSign.SignNo.ToString & ": " & vbTab & cCls_ListSign.sSignStatus)
1440:
               oitems.Add("Signature " & cCls_ListSign.SignNo.ToString & ": " & vbTab & cCls_ListSign.sSignComment)
1450:
            Next
1460:
         End If
1470:
         ' This releases only the local reference. The items stay in the ListBox.
         oitems = Nothing
1480:
         ' fkt_getMeasurementDataGX sizes its arrays from these globals, so they must be set by
         ' this call for the same file before that function runs. Reading another file overwrites
         ' them.
         gl_iMeasurementcount = lValidDataCount 'for arraysize of measurement data
1490:
         gl_lMeasChannelCount = lMeasChannelCount
1500:
         gl_lMathChannelCount = lMathChannelCount
1510:
         gl_lExtChannelCount = lExtChannelCount
1520:
         ' The start time is split at spaces, date first. For a value "X Y", gl_sStartDate becomes
         ' "X" and gl_sStartTimeMsec becomes "Y". Without a space, gl_sStartTimeMsec keeps
         ' whatever value it held before.
         sSplitList = sStartTime.Split(" "c)
1530:
         If sSplitList.Length > 1 Then
            gl_sStartTimeMsec = sSplitList(1)
         End If
1540:
         ' Split always returns at least one element, so index 0 exists even for an empty string,
         ' which yields "".
         gl_sStartDate = sSplitList(0)
1550:
         gl_sSampleRate = sSampleRate

         'Return list
1560:
         ' The result is a two-column String array: column 0 holds the key name and column 1 the
         ' value. The Integer entries near the end are converted to String implicitly because
         ' Option Strict is Off.
         sArrayList = {{"sFileType", sFileType}, {"sDeviceType", dy_sDeviceType}, {"sSerialNo", dy_sSerialNo},
             {"sFileMessage", sFileMessage}, {"lMeasChannelCount", lMeasChannelCount.ToString}, {"lMathChannelCount", lMathChannelCount.ToString},
             {"lExtChannelCount", lExtChannelCount.ToString}, {"lValidDataCount", lValidDataCount.ToString}, {"sStartTime", sStartTime}, {"sEndTime", sEndTime},
             {"sStartTimeEasy", sStartTimeEasy}, {"sEndTimeEasy", sEndTimeEasy}, {"lAlarmNum", lAlarmNum.ToString}, {"lEventNum", lEventNum.ToString},
             {"sSampleRate", sSampleRate}, {"sTimeCorrect", sTimeCorrect}, {"sTriggerDateTime", sTriggerDateTime},
             {"lTriggerNo", lTriggerNo.ToString}, {"sStartUser", sStartUserName}, {"sStopUser", sStopUserName}, {"sStartedBy", sStartedBy}, {"sStoppedBy", sStoppedBy},
             {"sStartingCond", sStartingCond}, {"sDividingCond", sDividingCond}, {"sGroupName", dy_sGroupName}, {"sBatchApplication", sBatchApplication}, {"sBatchName", sBatchName}, {"lBatchNo", lBatchNo.ToString},
             {"sBatchComment1", sBatchComment1}, {"sBatchComment2", sBatchComment2}, {"sBatchComment3", sBatchComment3}, {"sBatchText1", sBatchText1},
             {"sBatchText2", sBatchText2}, {"sBatchText3", sBatchText3}, {"sBatchText4", sBatchText4}, {"sBatchText5", sBatchText5}, {"sBatchText6", sBatchText6}, {"sBatchText7", sBatchText7},
             {"sBatchText8", sBatchText8}, {"lStartSerial", lStartSerial}, {"lEndSerial", lEndSerial}, {"lTimeZone", lTimeZone}, {"lLogDigit", lLogDigit}, {"lImageNum", lImageNum}, {"lDayLightSettingFlag", lDayLightSetting},
             {"lLogNum", lLogNum}, {"lSignatureNum", lSignatureNum}, {"sProcessType", sProcessType}, {"sCalibrationMode", sCalibrationMode}}
1570:
         Return sArrayList

      Catch ex As Exception
1590:
         ' The error path also closes the file, so a failure after the open does not leave it
         ' held.
         If iFileID > 0 Then
            DllGXFACloseFile(iFileID)
         End If
1600:
         dy_logtext.Append("Error line: " & Err.Erl).AppendLine()
1610:
         dy_logtext.Append(ex.ToString).AppendLine()
1620:
         clsLog.Eventlog(dy_logtext, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1630:
         ' The error result keeps the same two-column shape. The full log text sits under the
         ' "sFileType" key and the Err.Erl label number under "sDeviceType", so callers that read
         ' by key still find something.
         Dim sArrayList2 As String(,) = {{"sFileType", dy_logtext.ToString}, {"sDeviceType", Nothing}}
         sArrayList2(1, 1) = Err.Erl.ToString
1640:
         With obj_lstbox.Items
1650:
            ' The log is split at line feeds and each piece is added as a row after the items
            ' already in the box. If the error came before the Clear, the earlier rows remain.
            Dim sLines() As String = Split(dy_logtext.ToString, vbLf)
1660:
            For Each line As String In sLines
1670:
               .Add(line.ToString)
1680:
            Next
1690:
         End With
1700:
         Return sArrayList2
      End Try


   End Function


   ''' <summary>
   ''' Reads the measurement values of a file already described by fkt_ReadGXFileInfo, relying on
   ''' the globals that call left behind. It reopens the file and collects each channel's decimal
   ''' position. It then resizes the shared dy_ arrays, seeds element 0 with start time, start date
   ''' and sample rate, and hands everything to GXGetMeasData. The return sits after the Try, so
   ''' dy_messdataarrayChannelmin is returned even after a logged error, in whatever state it was
   ''' left.
   ''' </summary>
   Friend Function fkt_getMeasurementDataGX(ByRef sFileName As String) As System.Array
10:
      Dim dy_logtext As New System.Text.StringBuilder
20:
      dy_logtext.Append("DLLGXFileAccessFkt.fkt_getMeasurementDataGX").AppendLine()
30:
      dy_logtext.Append(sFileName).AppendLine()
40:
      ' Declared before the Try, so the Catch can close the file opened below.
      Dim iFileID As Integer

      Try
50:
         'initialize variables and arrays
60:
         dy_iErrStatus = DllGXFAOpenFile(sFileName, iFileID)
70:
         ' Channel arrays are indexed from 1, and slot 0 goes unused. With 4 measurement, 2 math
         ' and 0 external channels the total is 6, the bounds are 0 to 7, and the loop fills 1 to
         ' 6.
         Dim iChannelDeci(gl_lMathChannelCount + gl_lMeasChannelCount + gl_lExtChannelCount + 1) As Integer
80:
         Dim channeldatatype(gl_lMathChannelCount + gl_lMeasChannelCount + gl_lExtChannelCount + 1) As Integer
90:
         Dim dy_ArrayCondStart(gl_lMathChannelCount + gl_lMeasChannelCount + gl_lExtChannelCount + 1) As Integer
100:
         Dim i As Integer
110:
         ' The loop counter is 1-based for the arrays, while the channel index passed to the
         ' driver is i - 1, which is 0-based.
         For i = 1 To gl_lMathChannelCount + gl_lMeasChannelCount + gl_lExtChannelCount
120:
            ' The channel info lands in shared DllGXFileAccess fields that each pass overwrites.
            ' Only the decimal position is kept per channel.
            dy_iErrStatus = DllGXFAGetChannelInfo(iFileID, i - 1, DllGXFileAccess.chType, DllGXFileAccess.dataType, DllGXFileAccess.deciPos, DllGXFileAccess.scaleFmt, DllGXFileAccess.linearMin, DllGXFileAccess.linearMax, DllGXFileAccess.logMin, DllGXFileAccess.logMax, DllGXFileAccess.chColor, DllGXFileAccess.channelName, DllGXFileAccess.tagNo, DllGXFileAccess.tagComment, DllGXFileAccess.unit, DllGXFileAccess.low, DllGXFileAccess.high)
130:
            iChannelDeci(i) = DllGXFileAccess.deciPos
140:
         Next i
150:
         ' ReDim without Preserve discards any earlier contents. A bound of gl_iMeasurementcount
         ' gives count + 1 slots, with index 0 used for the seed values below.
         ReDim dy_messdatetimearray(gl_iMeasurementcount)
160:
         ReDim dy_messdatearray(gl_iMeasurementcount)
170:
         ReDim dy_messtimearray(gl_iMeasurementcount)
180:
         ReDim dy_messtimearrayeasy(gl_iMeasurementcount)
190:
         ReDim dy_messtimearraymsec(gl_iMeasurementcount)
200:
         ReDim dy_ArrayChNo(gl_lMathChannelCount + gl_lMeasChannelCount + gl_lExtChannelCount + 1)
210:
         ' The two-dimensional arrays get one extra row and two extra columns beyond the counts.
         ' For 100 samples and 6 channels that is bounds (101, 8).
         ReDim dy_messdataarrayChannelmin(gl_iMeasurementcount + 1, gl_lMathChannelCount + gl_lMeasChannelCount + gl_lExtChannelCount + 2)
220:
         ReDim dy_messdataarrayChannelmax(gl_iMeasurementcount + 1, gl_lMathChannelCount + gl_lMeasChannelCount + gl_lExtChannelCount + 2)
230:
         ReDim dy_dateAlarmStatusarray(gl_iMeasurementcount + 1, gl_lMathChannelCount + gl_lMeasChannelCount + gl_lExtChannelCount + 2)

240:
         ' Element 0 carries the start values that fkt_ReadGXFileInfo split out, and it is filled
         ' before GXGetMeasData receives the arrays. The time string is converted with
         ' DllMXFileAccess.fkt_DateTimeToMsec.
         dy_messtimearray(0) = DllMXFileAccess.fkt_DateTimeToMsec(gl_sStartTimeMsec)
250:
         dy_messtimearrayeasy(0) = gl_sStartDate
260:
         dy_messtimearraymsec(0) = gl_sSampleRate

270:
         ' The arrays go in ByRef and are filled in place. gl_iMeasurementcount gives the number
         ' of samples to read.
         GXGetMeasData(iFileID, sFileName, dy_ArrayChNo, gl_iMeasurementcount, iChannelDeci, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec, dy_messdataarrayChannelmin, dy_messdataarrayChannelmax, channeldatatype, dy_dateAlarmStatusarray, dy_ArrayLinearScaleFlag, True)
280:
         If iFileID > 0 Then
            DllGXFACloseFile(iFileID)
         End If
290:
      Catch ex As Exception
         If iFileID > 0 Then
            DllGXFACloseFile(iFileID)
         End If
300:
         dy_logtext.Append("Error line: " & Err.Erl).AppendLine()
310:
         dy_logtext.Append(ex.ToString).AppendLine()
320:
         clsLog.Eventlog(dy_logtext, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

330:
      End Try
340:
      ' The shared minimum-value array is returned. The max array, the time arrays and the alarm
      ' status array stay in module scope for other readers.
      Return dy_messdataarrayChannelmin

   End Function

   ''' <summary>
   ''' Fills the three caller arrays with one entry per login user and returns True, or logs the
   ''' error and returns False. Only names come from the file; ID and password entries are set to
   ''' "?". With zero users, ReDim(-1) produces empty arrays and the loop does not run.
   ''' </summary>
   Friend Function GXGetUserInfo(ByRef sFileName As String, ByRef sUserName() As String, ByRef sUserID() As String, ByRef sUserPW() As String) As Boolean

10:
      Dim dy_logtext As New System.Text.StringBuilder
20:
      dy_logtext.Append("DllGXFAFileAccess.GXAdvGetUserInfo").AppendLine()
30:
      dy_logtext.Append(sFileName).AppendLine()
40:

      Try
50:
         Dim iFileID, lLoginUserNum, ilevel, lUserID As Integer
         Dim sUserShortname As String
         Dim lPwd, lPwdLen As Integer
60:
70:
80:

90:
100:
110:
120:
130:
140:
160:
         ' The open status is not kept. The user-count call below works on whatever iFileID the
         ' open produced.
         DllGXFAOpenFile(sFileName, iFileID)
170:
         DllGXFAGetLoginUserNum(iFileID, lLoginUserNum)
180:
         ReDim sUserName(lLoginUserNum - 1)
190:
         ReDim sUserID(lLoginUserNum - 1)
200:
         ReDim sUserPW(lLoginUserNum - 1)
210:
         Dim i As Integer
220:
         For i = 0 To lLoginUserNum - 1
230:
            ' Only the short name is copied out. The level, ID and password outputs land in locals
            ' that the array entries do not use.
            DllGXFAGetLoginUserInfo(iFileID, i, ilevel, lUserID, sUserShortname, lPwd, lPwdLen)
240:
            sUserName(i) = sUserShortname
250:
            sUserID(i) = "?"
260:
            sUserPW(i) = "?"
270:
         Next i

280:
         If iFileID > 0 Then
            DllGXFACloseFile(iFileID)
         End If
290:
         ' Assigning to the function name sets the result, which is returned when End Function is
         ' reached.
         GXGetUserInfo = True

      Catch ex As Exception

310:
         dy_logtext.Append("Error line: " & Err.Erl).AppendLine()
320:
         dy_logtext.Append(ex.ToString).AppendLine()
330:
         clsLog.Eventlog(dy_logtext, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
340:
         GXGetUserInfo = False

      End Try


   End Function

   ''' <summary>
   ''' Builds one cls_ListUserInfo per login user, storing each raw code alongside a text label. If
   ''' the user count cannot be read, it returns a one-element list carrying "File not supported"
   ''' and the error code. After an exception it returns Nothing, so callers must handle both
   ''' Nothing and the error-element list.
   ''' </summary>
   Friend Function GXGetUserInfoEx(ByRef sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListUserInfo)
      Dim iFileID As Integer, lLoginUserNum As Integer
      Dim lLoginMode As Integer, lSignInAuth As Integer
      Dim pszUserName As String
      Dim lUserOption As Integer, ulAccountStatus As Integer, lAccountLevel As Integer
      Dim cListUserInfoElement As cls_ListUserInfo
      Dim dt_ListUserInfoElement As New List(Of cls_ListUserInfo)
      Dim dy_logtext As New System.Text.StringBuilder

      dy_logtext.Append("DllGXFAFileAccess.GXAdvGetUserInfo").AppendLine()
      dy_logtext.Append(sFileName).AppendLine()

      Try
         Dim iErrStatus As Integer
         Dim pszUserID As String = ""
         Dim pszPWD As String = ""
         DllGXFAOpenFile(sFileName, iFileID)

         iErrStatus = DllGXFAGetLoginUserNum(iFileID, lLoginUserNum)
         ' On a nonzero status the error code is placed in sUserPW, so a caller showing the normal
         ' columns displays "Error:" followed by the code.
         If iErrStatus <> 0 Then
            cListUserInfoElement = New cls_ListUserInfo
            cListUserInfoElement.sUserName = "File not supported"
            cListUserInfoElement.sUserID = "Error:"
            cListUserInfoElement.sUserPW = iErrStatus.ToString
            cListUserInfoElement.sAccountStatus = ""
            cListUserInfoElement.sAccountLevel = ""
            dt_ListUserInfoElement.Add(cListUserInfoElement)
            If iFileID > 0 Then
               DllGXFACloseFile(iFileID)
            End If
            Return dt_ListUserInfoElement
         End If


         Dim iIndex As Integer
         ' Every user gets a fresh element, so no values carry over from the previous one.
         For iIndex = 0 To lLoginUserNum - 1
            cListUserInfoElement = New cls_ListUserInfo
            DllGXFAGetLoginUserInfoEx(iFileID, iIndex, lLoginMode, lSignInAuth, pszUserName, pszUserID, pszPWD, lUserOption, ulAccountStatus, lAccountLevel)
            cListUserInfoElement.sUserName = pszUserName
            ' ID and password are never copied from the file's outputs. Both fields always hold
            ' "?".
            cListUserInfoElement.sUserID = "?"
            cListUserInfoElement.sUserPW = "?"
            cListUserInfoElement.lLoginMode = lLoginMode
            ' Codes without a matching Case leave sLoginMode at its default. For example,
            ' lLoginMode 5 keeps the number but gets no label. The other Select blocks behave the
            ' same way.
            Select Case lLoginMode
               Case 0
                  cListUserInfoElement.sLoginMode = "None"
               Case 1
                  cListUserInfoElement.sLoginMode = "Key"
               Case 2
                  cListUserInfoElement.sLoginMode = "Com"
               Case 3
                  cListUserInfoElement.sLoginMode = "Web"
               Case 4
                  cListUserInfoElement.sLoginMode = "KeyCom"
            End Select
            cListUserInfoElement.lSigninAuth = lSignInAuth
            ' The raw sign-in code is kept in lSigninAuth, and the label below is derived from it.
            ' The labels are exactly as written in each Case.
            Select Case lSignInAuth
               Case -1
                  cListUserInfoElement.sSigninAuth = "Invalid"
               Case 0
                  cListUserInfoElement.sSigninAuth = "Off"
               Case 1
                  cListUserInfoElement.sSigninAuth = "Level 1"
               Case 2
                  cListUserInfoElement.sSigninAuth = "Level 2"
               Case 3
                  cListUserInfoElement.sSigninAuth = "Level 3"
               Case 4
                  cListUserInfoElement.sSigninAuth = "Level 7"
               Case 7
                  cListUserInfoElement.sSigninAuth = "All Level"
            End Select
            cListUserInfoElement.lAccountStatus = ulAccountStatus
            ' Only 0 and 1 get an account-status label. Other values keep just the numeric field.
            Select Case ulAccountStatus
               Case 0
                  cListUserInfoElement.sAccountStatus = "Disabled"
               Case 1
                  cListUserInfoElement.sAccountStatus = "Active"
            End Select
            cListUserInfoElement.lAccountLevel = lAccountLevel
            Select Case lAccountLevel
               Case -1
                  cListUserInfoElement.sAccountLevel = "Invalid"
               Case 0
                  cListUserInfoElement.sAccountLevel = "User"
               Case 1
                  cListUserInfoElement.sAccountLevel = "Admin"
            End Select


            dt_ListUserInfoElement.Add(cListUserInfoElement)
         Next

         If iFileID > 0 Then
            DllGXFACloseFile(iFileID)
         End If
         ' The list goes back through the function name and is returned at End Function.
         GXGetUserInfoEx = dt_ListUserInfoElement


      Catch ex As Exception
         dy_logtext.Append("Error line: " & Err.Erl).AppendLine()
         dy_logtext.Append(ex.ToString).AppendLine()
         ' After an exception the log text is built in this block, and Nothing is returned to the
         ' caller.
         GXGetUserInfoEx = Nothing

      End Try

   End Function


End Module
