Option Strict Off
Option Explicit On

Imports System.Text
Imports Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' The MX reader (MXD, MXS, MXC) over the DllMXFileAccess library, on the model of the DX reader:
''' fkt_ReadMXFileInfo and MXGetMeasDataEx. Times come as seconds since 1970 plus milliseconds and
''' go through DisplayTimeMX.
''' </summary>
Partial Module DllMXFileAccess

    Friend Const DllMX_FILE_OK As Short = 0
    Friend Const DllMX_FILE_ERROR As Short = 1
    Friend Const DllMX_FILE_NOT_EXIST As Short = -1         ' file does not exist
    Friend Const DllMX_FILE_UNSUPPORT As Short = -4         ' format version unusable

    ''' <summary>
    ''' Lengths of the FixedLengthString buffers handed to the native calls, which write text
    ''' into them in place.
    ''' </summary>
    Friend Const DllMX_FILE_HARDNAME_BUF_NUM As Short = 32      'Geraetename
    Friend Const DllMX_FILE_SERIAL_BUF_NUM As Short = 16        'Seriennummer
    Friend Const DllMX_FILE_CHID_BUF_NUM As Short = 8           'Channel-ID
    Friend Const DllMX_FILE_TAG_BUF_NUM As Short = 16           'Tag-Name
    Friend Const DllMX_FILE_UNIT_BUF_NUM As Short = 8           'Einheitenname

    ''' <summary>
    ''' Declare without a character-set modifier marshals String arguments as ANSI. ByVal String
    ''' parameters are buffers the library fills, so pass FixedLengthString.Value sized from the
    ''' constants above. Times are seconds since 1970 and milliseconds (0 to 999); scanInterval
    ''' is in milliseconds.
    ''' </summary>
    Friend Declare Function DllMXopenReadFile Lib "DllMXFileAccess" Alias "DllMXopenReadFile" (ByVal FileName As String, ByRef handle As Integer) As Integer
    Friend Declare Function DllMXcloseReadFile Lib "DllMXFileAccess" Alias "DllMXcloseReadFile" (ByVal handle As Integer) As Integer
    Friend Declare Function DllMXgetInfoFile Lib "DllMXFileAccess" Alias "DllMXgetInfoFile" (ByVal handle As Integer, ByVal hardName As String, ByVal serialNo As String, ByRef measChNum As Integer, ByRef mathChNum As Integer, ByRef validNum As Integer, ByRef scanInterval As Integer, ByRef startTime As Integer, ByRef startMsec As Integer, ByRef endTime As Integer, ByRef endMsec As Integer) As Integer
    Friend Declare Function DllMXgetChDataInfoFile Lib "DllMXFileAccess" Alias "DllMXgetChDataInfoFile" (ByVal handle As Integer, ByVal chIndx As Integer, ByRef chType As Integer, ByVal ChId As String, ByVal tag As String, ByVal Unit As String, ByRef decPnt As Integer) As Integer
    Friend Declare Function DllMXgetTimesFile Lib "DllMXFileAccess" Alias "DllMXgetTimesFile" (ByVal handle As Integer, ByVal dataNo As Integer, ByVal dataNum As Integer, ByRef time As Integer, ByRef timeMsec As Integer, ByRef validNum As Integer) As Integer
    ''' <summary>
    ''' dataMin and dataMax are the first elements of caller arrays of at least dataNum elements;
    ''' a file without min/max pairs gives the same value in both.
    ''' </summary>
    Friend Declare Function DllMXgetMeasDataFile Lib "DllMXFileAccess" Alias "DllMXgetMeasDataFile" (ByVal handle As Integer, ByVal chIndx As Integer, ByVal startNo As Integer, ByVal dataNum As Integer, ByRef dataMin As Integer, ByRef dataMax As Integer, ByRef validNum As Integer) As Integer

    ''' <summary>
    ''' Reads the header of sFileName, lists it as tab-separated lines in obj_lstbox and
    ''' returns the same values as a {name, value} array. A file that cannot be opened (missing,
    ''' or no MX file) and any other error list the log text line by line and return Nothing.
    ''' </summary>
    Friend Function fkt_ReadMXFileInfo(ByRef sFileName As String, ByRef obj_lstbox As ListBox) As System.Array

        Dim sbErrorInfo As New StringBuilder
        Dim iHandle As Integer
        Dim iRet As Integer
        Dim tHardName As New FixedLengthString(DllMX_FILE_HARDNAME_BUF_NUM)
        Dim tSerialNo As New FixedLengthString(DllMX_FILE_SERIAL_BUF_NUM)
        Dim lMeasChannelCount As Integer
        Dim lMathChannelCount As Integer
        Dim lValidDataCount As Integer
        Dim lScanInterval As Integer
        Dim lStartTime As Integer
        Dim lStartMsec As Integer
        Dim lEndTime As Integer
        Dim lEndMsec As Integer
        Dim sStartTime As String = ""
        Dim sEndTime As String = ""
        Dim sStartTimeEasy As String = ""
        Dim sEndTimeEasy As String = ""

10:     sbErrorInfo.Append("DllMXFileAccess.fkt_ReadMXFileInfo").AppendLine()
20:     sbErrorInfo.Append(sFileName).AppendLine()
        Try
30:         iRet = DllMXopenReadFile(sFileName, iHandle)
40:         If iRet <> DllMX_FILE_OK Then Throw New IO.IOException("DllMXopenReadFile returned " & CStr(iRet))
50:         Call DllMXgetInfoFile(iHandle, tHardName.Value, tSerialNo.Value, lMeasChannelCount, lMathChannelCount, lValidDataCount, lScanInterval, lStartTime, lStartMsec, lEndTime, lEndMsec)
60:         Call DllMXcloseReadFile(iHandle)
70:         iHandle = 0
80:         Call DisplayTimeMX(lStartTime, lStartMsec, sStartTime, "", "", sStartTimeEasy, "")
90:         Call DisplayTimeMX(lEndTime, lEndMsec, sEndTime, "", "", sEndTimeEasy, "")

            ' The file type is the extension: MXD, MXS or MXC.
100:        Dim sFileType As String = UCase(Mid(IO.Path.GetExtension(sFileName), 2))
110:        Dim sDeviceType As String = Trim(fkt_StrFilter(tHardName.Value, cNumbers & cLetters & cSigns, True))
120:        Dim sSerialNo As String = Trim(fkt_StrFilter(tSerialNo.Value, cNumbers & cLetters & cSigns, True))
130:        Dim sSampleRate As String = CStr(lScanInterval / 1000) & " sec"

140:        Dim objListItems As ListBox.ObjectCollection = obj_lstbox.Items
150:        objListItems.Clear()
160:        objListItems.Add("File Type: " & vbTab & sFileType)
170:        objListItems.Add("Device Type: " & vbTab & sDeviceType)
180:        objListItems.Add("Serial No: " & vbTab & sSerialNo)
190:        objListItems.Add("Meas. Ch. Count: " & vbTab & lMeasChannelCount.ToString)
200:        objListItems.Add("Math. Ch. Count: " & vbTab & lMathChannelCount.ToString)
210:        objListItems.Add("Data Count: " & vbTab & lValidDataCount.ToString)
220:        objListItems.Add("Start Time: " & vbTab & sStartTime)
230:        objListItems.Add("End Time: " & vbTab & sEndTime)
240:        objListItems.Add("Sampling Int.: " & vbTab & sSampleRate)

250:        Return New String(,) {
                {"sFileType", sFileType},
                {"sDeviceType", sDeviceType},
                {"sSerialNo", sSerialNo},
                {"lMeasChannelCount", lMeasChannelCount.ToString},
                {"lMathChannelCount", lMathChannelCount.ToString},
                {"lValidDataCount", lValidDataCount.ToString},
                {"sStartTime", sStartTime},
                {"sEndTime", sEndTime},
                {"sStartTimeEasy", sStartTimeEasy},
                {"sEndTimeEasy", sEndTimeEasy},
                {"sSampleRate", sSampleRate}}
        Catch ex As Exception
260:        If iHandle > 0 Then Call DllMXcloseReadFile(iHandle)
270:        sbErrorInfo.Append("Error line: " & CStr(Err.Erl)).AppendLine()
280:        sbErrorInfo.Append(ex.ToString).AppendLine()
290:        clsLog.Eventlog(sbErrorInfo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
300:        For Each sline As String In Split(sbErrorInfo.ToString(), vbLf)
310:            obj_lstbox.Items.Add(sline)
            Next
320:        Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns one cls_ListMeasurementValues per selected channel and sample, channel by
    ''' channel, as DXGetMeasDataEx does. Channels are chosen as all of them, only those in
    ''' sIncludeChannel, or all except those in sExcludeChannel (the exclude list wins when both
    ''' are given). sDate, sTime, sTimeEasy and sTimeMsec are replaced by new arrays of
    ''' iValidNum + 1 elements. With bDemoVersion (the default) every fifth sample from 0 is
    ''' masked: values 0 and the texts "DEMO". A handle of 0 opens and closes the file here.
    ''' Errors are logged, and the rows added so far are returned.
    ''' </summary>
    Friend Function MXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)

        Dim sb_errorInfo As New StringBuilder
        Dim acls As cls_ListMeasurementValues
        Dim larr_ListMeasurementValues As New List(Of cls_ListMeasurementValues)
        Dim handle As Integer
        Dim iRet As Integer
        Dim i As Integer
        Dim j As Integer
        Dim iValidNum As Integer
        Dim iValidRead As Integer
        Dim measChNum As Integer
        Dim mathChNum As Integer
        Dim scanInterval As Integer
        Dim startTime As Integer
        Dim startMsec As Integer
        Dim endTime As Integer
        Dim endMsec As Integer
        Dim tHardName As New FixedLengthString(DllMX_FILE_HARDNAME_BUF_NUM)
        Dim tSerialNo As New FixedLengthString(DllMX_FILE_SERIAL_BUF_NUM)
        Dim sChId As New FixedLengthString(DllMX_FILE_CHID_BUF_NUM)
        Dim sTag As New FixedLengthString(DllMX_FILE_TAG_BUF_NUM)
        Dim sUnit As New FixedLengthString(DllMX_FILE_UNIT_BUF_NUM)
        Dim iChannelType As Integer
        Dim iDecPoint As Integer
        Dim sChannelName As String
        Dim iChannelNo As Integer
        Dim bTake As Boolean
        Dim lstChIndex As New List(Of Integer)
        Dim lstChannelNo As New List(Of Integer)
        Dim lstDecPoint As New List(Of Integer)
        Dim lstChannelName As New List(Of String)
        Dim lstChannelTag As New List(Of String)
        Dim lstChannelUnit As New List(Of String)
        Dim lstInclude As List(Of String) = clsConvert.ConvArray2ListObject(sIncludeChannel)
        Dim lstExclude As List(Of String) = clsConvert.ConvArray2ListObject(sExcludeChannel)
        Dim lTime() As Integer
        Dim lTimeMsec() As Integer
        Dim lDataMin() As Integer
        Dim lDataMax() As Integer
        Dim dtTime() As Date
        Dim sDateTime() As String

10:     sb_errorInfo.Append("DllMXFileAccess.MXGetMeasDataEx").AppendLine()
20:     sb_errorInfo.Append(sFileName).AppendLine()
        Try
30:         handle = lhandle
40:         If lhandle = 0 Then
50:             iRet = DllMXopenReadFile(sFileName, handle)
60:             If iRet <> DllMX_FILE_OK Then Throw New IO.IOException("DllMXopenReadFile returned " & CStr(iRet))
            End If
70:         Call DllMXgetInfoFile(handle, tHardName.Value, tSerialNo.Value, measChNum, mathChNum, iValidNum, scanInterval, startTime, startMsec, endTime, endMsec)
80:         For i = 0 To measChNum + mathChNum - 1
90:             Call DllMXgetChDataInfoFile(handle, i, iChannelType, sChId.Value, sTag.Value, sUnit.Value, iDecPoint)
100:            sChannelName = Trim(fkt_StrFilter(sChId.Value, cNumbers & cLetters & cSigns, True))
                ' The channel number is taken from the last three characters of the ID, as
                ' DXGetMeasDataEx takes the last two: "A012" gives 12.
110:            iChannelNo = Val(Right(sChannelName, 3))
                ' Same selection as DXGetMeasDataEx: an exclude list is applied to all channels
                ' and overrides an include list.
120:            If Not IsNothing(sExcludeChannel) Then
130:                bTake = Not lstExclude.Contains(iChannelNo.ToString)
140:            ElseIf Not IsNothing(sIncludeChannel) Then
150:                bTake = lstInclude.Contains(iChannelNo.ToString)
                Else
160:                bTake = True
                End If
170:            If bTake Then
180:                lstChIndex.Add(i)
190:                lstChannelNo.Add(iChannelNo)
200:                lstDecPoint.Add(iDecPoint)
210:                lstChannelName.Add(sChannelName)
220:                lstChannelTag.Add(Trim(fkt_StrFilter(sTag.Value, cNumbers & cLetters & cSigns, True)))
230:                lstChannelUnit.Add(Trim(fkt_StrFilter(sUnit.Value, cNumbers & cLetters & cSigns, True)))
                End If
            Next
            ' iValidNum + 1 elements, so the native readers can write iValidNum values from
            ' element 0 on.
240:        ReDim lTime(iValidNum)
250:        ReDim lTimeMsec(iValidNum)
260:        ReDim lDataMin(iValidNum)
270:        ReDim lDataMax(iValidNum)
280:        ReDim dtTime(iValidNum)
290:        ReDim sDateTime(iValidNum)
300:        ReDim sDate(iValidNum)
310:        ReDim sTime(iValidNum)
320:        ReDim sTimeEasy(iValidNum)
330:        ReDim sTimeMsec(iValidNum)
            ' Sample times are read once and shared by every selected channel below.
340:        Call DllMXgetTimesFile(handle, 0, iValidNum, lTime(0), lTimeMsec(0), iValidRead)
350:        For j = 0 To iValidNum - 1
360:            dtTime(j) = DisplayTimeMX(lTime(j), lTimeMsec(j), sDateTime(j), sDate(j), sTime(j), sTimeEasy(j), sTimeMsec(j))
            Next
370:        For i = 0 To lstChIndex.Count - 1
380:            Call DllMXgetMeasDataFile(handle, lstChIndex(i), 0, iValidNum, lDataMin(0), lDataMax(0), iValidRead)
390:            For j = 0 To iValidNum - 1
400:                acls = New cls_ListMeasurementValues
410:                acls.ValueMin = mod_function.AddDecimal(lDataMin(j), lstDecPoint(i))
420:                acls.ValueMax = mod_function.AddDecimal(lDataMax(j), lstDecPoint(i))
                    ' Demo masking as in DXGetMeasDataEx: samples 0, 5, 10 ... The date and time
                    ' arrays are shared, so later channels show "DEMO" there too.
430:                If bDemoVersion And j Mod 5 = 0 Then
440:                    acls.ValueMin = 0
450:                    acls.ValueMax = 0
460:                    sDate(j) = "DEMO"
470:                    sDateTime(j) = "DEMO"
480:                    sTime(j) = "DEMO"
490:                    sTimeEasy(j) = "DEMO"
                    End If
500:                acls.AlarmStatus = 0
510:                acls.Channel = lstChannelNo(i)
520:                acls.ChannelIndex = i
530:                acls.DecPoint = lstDecPoint(i)
540:                acls.lTimeInSec = lTime(j)
550:                acls.lTimeInMSec = lTimeMsec(j)
560:                acls.dtDateTime = dtTime(j)
570:                acls.sDate = sDate(j)
580:                acls.sDateTime = sDateTime(j)
590:                acls.sTime = sTime(j)
600:                acls.sTimeEasy = sTimeEasy(j)
610:                acls.sTimeMsec = sTimeMsec(j)
620:                acls.MeasurementIndex = j
630:                acls.sChannelName = lstChannelName(i)
640:                acls.sChannelTAG = lstChannelTag(i)
650:                acls.sChannelUnit = lstChannelUnit(i)
660:                larr_ListMeasurementValues.Add(acls)
                Next
            Next
        Catch ex As Exception
670:        sb_errorInfo.Append("i:" & i.ToString & " j:" & j.ToString & " iValidNum:" & iValidNum.ToString).AppendLine()
680:        sb_errorInfo.Append("Error line: " & CStr(Err.Erl)).AppendLine()
690:        sb_errorInfo.Append(ex.ToString).AppendLine()
700:        clsLog.Eventlog(sb_errorInfo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 And handle > 0 Then
            Call DllMXcloseReadFile(handle)
        End If
        Return larr_ListMeasurementValues

    End Function

End Module
