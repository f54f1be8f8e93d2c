Imports System.Text

Partial Module DllDXADVFileAccess

    ''' <summary>
    ''' Returns one cls_ListMeasurementValues per selected channel and sample, channel by channel,
    ''' read through DXADVGetMeasData. Channels are chosen as all of them, only those in
    ''' sIncludeChannel, or all except those in sExcludeChannel; the lists hold channel numbers as
    ''' DXADVGetChDataInfoEx gives them ("1", not "001"). sDate, sTime, sTimeEasy and sTimeMsec are
    ''' replaced by new arrays of iValidNum + 1 elements. bDemoVersion defaults to True. Errors are
    ''' logged, and the rows added so far are returned.
    ''' </summary>
    Friend Function DXADVGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String,
                                       ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String,
                                       Optional ByRef sIncludeChannel() As String = Nothing,
                                       Optional ByRef sExcludeChannel() As String = Nothing,
                                       Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        Dim sbErrorTxt As New StringBuilder
        Dim larr_ListMeasurementValues As New List(Of cls_ListMeasurementValues)
        Dim acls As cls_ListMeasurementValues
        Dim lstChannelInfo As New List(Of cls_ListChannelInfo)
        Dim lstSelected As New List(Of cls_ListChannelInfo)
        Dim lstChannels As List(Of String)
        Dim iHandle As Integer
        Dim iValidNum As Integer
        Dim bEventFile As Boolean
        Dim sChIndex() As String
        Dim iDecPoint() As Integer
        Dim lChannelDataType() As Integer
        Dim lArrayLinearScaleFlag() As Integer
        Dim dDatamin(,) As Double
        Dim dDatamax(,) As Double
        Dim sDataAlarmStatus(,) As String
        Dim sDateTime() As String
        Dim dtDateTime() As Date
        Dim lTimeInSec() As Integer
        Dim dStart As Date
        Dim sStartDate As String = ""
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

10:     sbErrorTxt.Append("DllDXADVFileAccess.DXADVGetMeasDataEx").AppendLine()
20:     sbErrorTxt.Append(sFileName).AppendLine()

        Try
            ' A handle of 0 means this routine opens the file and closes it at the end. Any other
            ' value stays open for the caller.
30:         iHandle = lhandle
40:         If lhandle = 0 Then
                DllDXADVOpenReadFile(sFileName, iHandle)
            End If
            ' The access calls leave their outputs unchanged on a failed handle, so the shared
            ' fields are cleared first.
50:         Call sub_DXAClearValues()
60:         DllDXADVGetCnctInfo(iHandle, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
            ' Last hex digit 1 is an event file, which has no max values (as in DXADVGetInfo).
70:         bEventFile = (Right(Hex(fileType), 1) = "1")
80:         DllDXADVGetSampleDataInfo(iHandle, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)
90:         iValidNum = dataNum
            ' Channel k of the file is lstChannelInfo(k) and column k + 1 of DXADVGetMeasData.
100:        lstChannelInfo = DXADVGetChDataInfoEx(iHandle, sFileName)
110:        lstSelected = lstChannelInfo
120:        If Not IsNothing(sIncludeChannel) Then
130:            lstChannels = clsConvert.ConvArray2ListObject(sIncludeChannel)
140:            lstSelected = lstChannelInfo.FindAll(Function(y) lstChannels.Contains(y.iChannelNo.ToString))
            End If
            ' The exclude pass runs last and selects from all channels again, as in the DX reader.
150:        If Not IsNothing(sExcludeChannel) Then
160:            lstChannels = clsConvert.ConvArray2ListObject(sExcludeChannel)
170:            lstSelected = lstChannelInfo.FindAll(Function(y) Not lstChannels.Contains(y.iChannelNo.ToString))
            End If

180:        ReDim sChIndex(lstChannelInfo.Count + 1)
190:        ReDim iDecPoint(lstChannelInfo.Count + 1)
200:        ReDim lChannelDataType(lstChannelInfo.Count + 1)
210:        ReDim lArrayLinearScaleFlag(lstChannelInfo.Count + 1)
220:        For k = 1 To lstChannelInfo.Count
230:            sChIndex(k) = CStr(k - 1)
240:            iDecPoint(k) = lstChannelInfo(k - 1).iChannelDecPoint
250:            lChannelDataType(k) = lstChannelInfo(k - 1).iChannelDataType
260:            lArrayLinearScaleFlag(k) = lstChannelInfo(k - 1).iChannellinScl
            Next
            ' DXADVGetMeasData writes rows 1 to iValidNum of the tables and elements 0 to
            ' iValidNum - 1 of the time arrays.
270:        ReDim dDatamin(iValidNum + 1, lstChannelInfo.Count + 1)
280:        ReDim dDatamax(iValidNum + 1, lstChannelInfo.Count + 1)
290:        ReDim sDataAlarmStatus(iValidNum + 1, lstChannelInfo.Count + 1)
300:        ReDim sDate(iValidNum)
310:        ReDim sTime(iValidNum)
320:        ReDim sTimeEasy(iValidNum)
330:        ReDim sTimeMsec(iValidNum)
340:        ReDim sDateTime(iValidNum)
350:        ReDim dtDateTime(iValidNum)
360:        ReDim lTimeInSec(iValidNum)
            ' Element 0 carries the start time in ms of the day, the start date and the sampling
            ' interval in ms; DXADVGetMeasData builds the sample times from them.
370:        ConvertRecorderTimeInSecToDateTime(startTime, startmsec, dStart, 0, timeChangeCnt, sStartDate)
380:        sTime(0) = CStr(CLng(dStart.TimeOfDay.TotalMilliseconds))
390:        sTimeEasy(0) = sStartDate
400:        sTimeMsec(0) = CStr(interval)
410:        If iValidNum > 0 Then
420:            DXADVGetMeasData(iHandle, sFileName, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, lChannelDataType, sDataAlarmStatus, lArrayLinearScaleFlag, bEventFile)
            End If
430:        For j = 0 To iValidNum - 1
440:            dtDateTime(j) = CDate(sDate(j) & " " & sTime(j))
450:            sDateTime(j) = sDate(j) & " " & sTimeEasy(j)
460:            lTimeInSec(j) = cls_convert.DateTimeToUnixTimestamp(dtDateTime(j))
            Next

470:        For i = 0 To lstSelected.Count - 1
480:            k = lstChannelInfo.IndexOf(lstSelected(i)) + 1
490:            For j = 0 To iValidNum - 1
500:                acls = New cls_ListMeasurementValues
510:                acls.ValueMin = dDatamin(j + 1, k)
                    ' An event file has no max values: max is a copy of min, as in the DX reader.
520:                acls.ValueMax = IIf(bEventFile, dDatamin(j + 1, k), dDatamax(j + 1, k))
                    ' Demo masking hits samples 0, 5, 10 and so on: both values become 0 and the
                    ' date and time strings become "DEMO", in the caller's arrays too.
530:                If bDemoVersion And j Mod 5 = 0 Then
540:                    acls.ValueMin = 0
550:                    acls.ValueMax = 0
560:                    sDate(j) = "DEMO"
570:                    sDateTime(j) = "DEMO"
580:                    sTime(j) = "DEMO"
590:                    sTimeEasy(j) = "DEMO"
                    End If
600:                acls.AlarmStatus = Val(sDataAlarmStatus(j + 1, k))
                    ' Channel is the number taken from the name, ChannelIndex the position within
                    ' the selection, as in the DX reader.
610:                acls.Channel = lstSelected(i).iChannelNo
620:                acls.ChannelIndex = i
630:                acls.DecPoint = lstSelected(i).iChannelDecPoint
640:                acls.lTimeInSec = lTimeInSec(j)
650:                acls.lTimeInMSec = Val(sTimeMsec(j))
660:                acls.sDate = sDate(j)
670:                acls.sDateTime = sDateTime(j)
680:                If sDateTime(j) = "DEMO" Then
690:                    acls.dtDateTime = Now
                    Else
700:                    acls.dtDateTime = dtDateTime(j)
                    End If
710:                acls.sTime = sTime(j)
720:                acls.sTimeEasy = sTimeEasy(j)
730:                acls.sTimeMsec = sTimeMsec(j)
740:                acls.MeasurementIndex = j
750:                acls.sChannelName = lstSelected(i).sChannelName
760:                acls.sChannelTAG = lstSelected(i).sChannelTag
770:                acls.sChannelTAGComment = lstSelected(i).sChannelTagComment
780:                acls.sChannelUnit = lstSelected(i).sChannelUnit
790:                larr_ListMeasurementValues.Add(acls)
                Next
            Next

        Catch ex As Exception
800:        sbErrorTxt.Append("i:" & i.ToString & "  j:" & j.ToString).AppendLine()
810:        sbErrorTxt.Append("Error line: " & Err.Erl).AppendLine()
820:        sbErrorTxt.Append(ex.ToString).AppendLine()
830:        clsLog.Eventlog(sbErrorTxt, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        ' Outside the Try, so a handle opened here is closed after success and after a logged error.
840:    If lhandle = 0 Then
            DllDXADVCloseFile(iHandle)
        End If
850:    Return larr_ListMeasurementValues
    End Function

End Module
