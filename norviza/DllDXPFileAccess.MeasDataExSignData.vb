Imports System.Text
Imports yadv_basicfunctions

Partial Module DllDXPFileAccess
    '
    ' read measuring data from data file according to the type, channel and segment
    '
    Friend Function DXPGetMeasDataEx( _
                                             ByVal lhandle As Long, _
                                             ByVal sFileName As String, _
                                             ByRef sDate() As String, _
                                             ByRef sTime() As String, _
                                             ByRef sTimeEasy() As String, _
                                             ByRef sTimeMsec() As String, _
                                             Optional ByRef sIncludeChannel() As String = Nothing, _
                                             Optional ByRef sExcludeChannel() As String = Nothing, _
                                             Optional ByRef bDemoVersion As Boolean = True _
                                       ) As List(Of cls_ListMeasurementValues)
        ' Rows are returned channel by channel: every sample of the first selected channel, then
        ' every sample of the next, so the row count is selected channels times validNum. The
        ' caller's sDate, sTime, sTimeEasy and sTimeMsec arrays are resized and filled here.
        ' bDemoVersion defaults to True, so a caller that omits it gets masked samples.
        Dim iChanIndex As Integer
        Dim iHandle As Integer
        Dim lMathDataMin() As Integer
        Dim lMathDataMax() As Integer
        Dim index As Integer
        Dim idxCurrent As Integer
        Dim lStartTime As Integer
        '
        Dim myStrBuld As System.Text.StringBuilder
        Dim sHex As String
        Dim sLastHexDigit As String
        Dim myrow As cls_ListMeasurementValues
        Dim myReturn As List(Of cls_ListMeasurementValues)

        Dim totalNumTemp As Integer
        Dim lTime() As Integer          ' time (second)
        ' Sub-second part of each timestamp, counted in 125 ms steps; a value of 3 stands for 375
        ' ms.
        Dim ltime125ms() As Integer
        Dim lMeasValue() As Double      ' measur data 
        Dim lMathValue() As Double      ' math data 
        ' Measurement samples arrive as Short, while math samples are read into the Integer arrays
        ' lMathDataMin and lMathDataMax.
        Dim iMeasValue() As Short       ' measur data 
        Dim sFullText() As String       ' full text data 
        Dim bFlagData() As Byte         ' bit flag data 
        '
        Dim iChNum As Integer
        Dim liChArrayIndex As Integer
        Dim cc1_opt As Integer
        '
        Dim sChName As String
        Dim dRecordDate As Date
        Dim iMeasChannel As Integer
        Dim iMathChannel As Integer
        Dim iChannelNo As Integer
        Dim myList As List(Of String)
        ' Number of selected channels, which is the count of the outer loop that builds rows.
        Dim nValidSeg As Short
        '
        Dim sChannelIndex() As String
        Dim iChannelDecPoint() As Integer
        Dim iChannelType() As Integer
        ' Holds the number parsed from the channel name, while sChannelIndex holds the channel's
        ' position in the file.
        Dim iMeasDataChIndex() As Integer
        Dim strChannelNameIncludeUnit() As String
        Dim strChannelTAG() As String
        ' Filled with the same tag value as strChannelTAG and passed on as the tag comment.
        Dim sChannelTAGBlank() As String
        Dim sChannelUnit() As String

10:
        ' Collects a trace that reaches the event log only from the Catch block.
        myStrBuld = New System.Text.StringBuilder
20:
        myStrBuld.Append("DllDXPFileAccess.DXPGetMeasDataEx").AppendLine()
30:
        myStrBuld.Append(sFileName).AppendLine()
        '
40:
50:
60:
        '
        myReturn = New List(Of cls_ListMeasurementValues)
        '
70:
        '
        ' read data from data file 
80:
        Try
90:
100:
            ' A handle outside the Integer range raises an OverflowException here, which the Catch
            ' below logs. When lhandle is 0 this value is replaced by the handle from the open
            ' call.
            iHandle = CType(lhandle, Integer)
110:
            '
            ' open data file 
            If (lhandle = 0) Then
                ' A zero lhandle means the caller has not opened the file, so it is opened here
                ' and closed at the end. The call also sets fileType, which is tested below. An
                ' open failure throws, and the Catch returns an empty list.
                lError = DllDXPopenReadFile(sFileName, fileType, iHandle)
                If lError <> DllDXP_FRet_noError Then Throw New System.IO.IOException("DllDXPopenReadFile: " & CStr(lError))
            End If
            '
120:
            index = 9
130:
140:
150:
            Dim iReadValues As Integer
160:
            Dim bIsFormatFDXX As Boolean = False
170:
            ' get basic information 
            lError = DllDXPgetBasicInfo(iHandle, strSerialNo.Value, strHostName.Value, measChNum, mathChNum, validNum, preLastNo, thisLastNo, localLastNo, convertFlag, strComment.Value, timeChange, startFactor, endFactor, tagFlag, sampleRate, sampleRate125ms, triggerNo, triggerTime, triggerTime125ms, alarmLevels, alarmNum, messageNum, batFlag, userFlag, tmPVEventNum, ctrlModeNum, groupNum, chNumInGrp, loopNum, logDigit, circleTime, circleTime125ms, strModelName.Value, crcStatus, totalNum, fdMode)
180:
            ' The storage format follows from the last hex digit of fileType. Ending in A selects
            ' the two-series layout, where the even data index feeds ValueMin and the odd one
            ' feeds ValueMax. Ending in 9 or any other digit selects the single-series layout. For
            ' example, fileType &H1A ends in "A".
            sHex = Hex(fileType)
190:
            sLastHexDigit = Right(sHex, 1)
            Select Case sLastHexDigit
                Case "9"
                    bIsFormatFDXX = True
200:
                Case "A"
                    bIsFormatFDXX = False
210:
                Case Else
                    bIsFormatFDXX = True
220:
            End Select
            '
230:
            ' Sample count per channel, taken from the basic-info call. All sample and time arrays
            ' below are sized from it.
            iReadValues = validNum
            '
240:
            ' Each array starts with one element so that it exists even when no channel is
            ' accepted. Later ReDim Preserve calls resize it to exactly iChNum + 1.
            ReDim sChannelIndex(0)
250:
            ReDim iChannelDecPoint(0)
260:
            ReDim iChannelType(0)
270:
            '
            ' read name and index of each channel
            '
280:
            '
            ' read channel infomation
            '
290:
300:
            ReDim strChannelNameIncludeUnit(0)
310:
            ReDim strChannelTAG(0)
320:
            ReDim sChannelTAGBlank(0)
330:
            ReDim sChannelUnit(0)
340:
350:
360:
            ' Starts at -1 so the first accepted channel lands at position 0. After selection,
            ' iChNum + 1 is the number of channels chosen.
            iChNum = -1
370:
            iMeasChannel = measChNum
380:
            iMathChannel = mathChNum
390:
            ' Stays 0, so every selection loop covers channel positions 0 to measChNum + mathChNum
            ' - 1.
            liChArrayIndex = 0
400:
            '
410:
420:
430:
            ' With no filter, every channel is taken in file order. If both lists are given, both
            ' later branches run, and the exclude branch resets iChNum and overwrites the include
            ' selection.
            If IsNothing(sIncludeChannel) And IsNothing(sExcludeChannel) Then
440:
                For index = 0 To iMathChannel + iMeasChannel + liChArrayIndex - 1
450:
                    chIndex = index
460:
                    ' The channel-info call writes into module-level variables (chType, decPoint,
                    ' strChName and the others). Their values are copied into the arrays right
                    ' away because the next call overwrites them.
                    lError = DllDXPgetChDataInfo2(iHandle, chIndex, chType, dataType, strChName.Value, strTag.Value, strUnit.Value, decPoint, minVal, maxVal, Color, yAxis, linScl, logMin, logMax, cc1_opt)
470:
                    sChName = Trim(DllDXFileAccess.fkt_StrFilter(strChName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
480:
                    ' The channel number is the numeric value of the last two characters of the
                    ' filtered name; a name ending in "12" gives 12, and one ending in " 5" gives
                    ' 5.
                    iChannelNo = Val(Right(sChName, 2))
490:
                    iChNum = iChNum + 1
500:
                    ReDim Preserve sChannelIndex(iChNum)
510:
                    ReDim Preserve iChannelDecPoint(iChNum)
520:
                    ReDim Preserve iChannelType(iChNum)
530:
                    ReDim Preserve iMeasDataChIndex(iChNum)
540:
                    iMeasDataChIndex(iChNum) = iChannelNo
550:
                    sChannelIndex(iChNum) = CStr(chIndex)
560:
                    iChannelType(iChNum) = chType
570:
                    ' iChannelDecPoint holds the decimal places, not an index. It is the power-of-ten
                    ' divisor used when scaling values.
                    iChannelDecPoint(iChNum) = decPoint
580:
                    ReDim Preserve strChannelNameIncludeUnit(iChNum)
590:
                    strChannelNameIncludeUnit(iChNum) = sChName
600:
                    ReDim Preserve strChannelTAG(iChNum)
610:
                    strChannelTAG(iChNum) = strTag.Value
620:
                    ReDim Preserve sChannelTAGBlank(iChNum)
630:
                    sChannelTAGBlank(iChNum) = strTag.Value
640:
                    ReDim Preserve sChannelUnit(iChNum)
650:
                    sChannelUnit(iChNum) = strUnit.Value
660:
                Next index
670:
            End If
680:
            If Not IsNothing(sIncludeChannel) Then
690:
                iChNum = -1
700:
                ' Matching compares against iChannelNo.ToString, which has no leading zeros, so
                ' channel 5 is found only as "5".
                myList = clsConvert.ConvArray2ListObject(sIncludeChannel)
710:
                ' Counts from 1 with chIndex = index - 1, which covers the same positions as the
                ' unfiltered loop.
                For index = 1 To iMathChannel + iMeasChannel + liChArrayIndex
720:
                    chIndex = index - 1
730:
                    lError = DllDXPgetChDataInfo2(iHandle, chIndex, chType, dataType, strChName.Value, strTag.Value, strUnit.Value, decPoint, minVal, maxVal, Color, yAxis, linScl, logMin, logMax, cc1_opt)
740:
                    sChName = Trim(DllDXFileAccess.fkt_StrFilter(strChName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
750:
                    iChannelNo = Val(Right(sChName, 2))
760:
                    ' Accepted channels keep file order, not the order of the include list.
                    If myList.Contains(iChannelNo.ToString) Then
770:
                        iChNum = iChNum + 1
780:
                        ReDim Preserve sChannelIndex(iChNum)
790:
                        ReDim Preserve iChannelDecPoint(iChNum)
800:
                        ReDim Preserve iChannelType(iChNum)
810:
                        ReDim Preserve iMeasDataChIndex(iChNum)
820:
                        iMeasDataChIndex(iChNum) = iChannelNo
830:
                        sChannelIndex(iChNum) = CStr(chIndex)
840:
                        iChannelType(iChNum) = chType
850:
                        iChannelDecPoint(iChNum) = decPoint
860:
                        ReDim Preserve strChannelNameIncludeUnit(iChNum)
870:
                        strChannelNameIncludeUnit(iChNum) = sChName
880:
                        ReDim Preserve strChannelTAG(iChNum)
890:
                        strChannelTAG(iChNum) = strTag.Value
900:
                        ReDim Preserve sChannelTAGBlank(iChNum)
910:
                        sChannelTAGBlank(iChNum) = strTag.Value
920:
                        ReDim Preserve sChannelUnit(iChNum)
930:
                        sChannelUnit(iChNum) = strUnit.Value
940:
                    End If
950:
                Next index
960:
            End If
970:
            If Not IsNothing(sExcludeChannel) Then
980:
                iChNum = -1
990:
                ' Here every channel whose parsed number is not in the list is kept.
                myList = clsConvert.ConvArray2ListObject(sExcludeChannel)
1000:
                For index = 1 To iMathChannel + iMeasChannel + liChArrayIndex
1010:
                    chIndex = index - 1
1020:
                    lError = DllDXPgetChDataInfo2(iHandle, chIndex, chType, dataType, strChName.Value, strTag.Value, strUnit.Value, decPoint, minVal, maxVal, Color, yAxis, linScl, logMin, logMax, cc1_opt)
1030:
                    sChName = Trim(DllDXFileAccess.fkt_StrFilter(strChName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
1040:
                    iChannelNo = Val(Right(sChName, 2))
1050:
                    If myList.Contains(iChannelNo.ToString) = False Then
1060:
                        iChNum = iChNum + 1
1070:
                        ReDim Preserve sChannelIndex(iChNum)
1080:
                        ReDim Preserve iChannelDecPoint(iChNum)
1090:
                        ReDim Preserve iChannelType(iChNum)
1100:
                        ReDim Preserve iMeasDataChIndex(iChNum)
1110:
                        iMeasDataChIndex(iChNum) = iChannelNo
1120:
                        sChannelIndex(iChNum) = CStr(chIndex)
1130:
                        iChannelType(iChNum) = chType
1140:
                        iChannelDecPoint(iChNum) = decPoint
1150:
                        ReDim Preserve strChannelNameIncludeUnit(iChNum)
1160:
                        strChannelNameIncludeUnit(iChNum) = sChName
1170:
                        ReDim Preserve strChannelTAG(iChNum)
1180:
                        strChannelTAG(iChNum) = strTag.Value
1190:
                        ReDim Preserve sChannelTAGBlank(iChNum)
1200:
                        sChannelTAGBlank(iChNum) = strTag.Value
1210:
                        ReDim Preserve sChannelUnit(iChNum)
1220:
                        sChannelUnit(iChNum) = strUnit.Value
1230:
                    End If
1240:
                Next index
1250:
            End If
1260:
1270:
            totalNumTemp = iReadValues
1280:
1290:
            ' Zero when no channel was accepted; the channel loop then does not run and the list
            ' stays empty.
            nValidSeg = iChNum + 1
1300:
            ' ReDim takes an upper bound, so each array gets iReadValues + 1 elements, while the
            ' loops use only 0 to iReadValues - 1.
            ReDim lMeasValue(iReadValues)
1310:
            ReDim lMathValue(iReadValues)
1320:
            ReDim lMathDataMin(iReadValues)
1330:
            ReDim lMathDataMax(iReadValues)
1340:
            ReDim iMeasValue(iReadValues)
1350:
            ReDim lTime(iReadValues)
1360:
            ReDim ltime125ms(iReadValues)
1370:
            ReDim intData(iReadValues)
1380:
            ReDim sDate(iReadValues)
1390:
            ReDim sTime(iReadValues)
1400:
            ReDim sTimeEasy(iReadValues)
1410:
            ReDim sTimeMsec(iReadValues)
1420:
1430:
            ReDim sFullText(iReadValues)
1440:
1450:
            ReDim bFlagData(iReadValues)
1460:
            iChanIndex = Val(sChannelIndex(0))
1470:
            totalNumTemp = iReadValues
1480:
            ' Timestamps are read once, from record 0, and shared by all channels. Passing the
            ' first element lets the call write the series into the array from there. totalNumTemp
            ' goes in as the requested count, and later loops use it as the number of samples to
            ' scale.
            lError = DllDXPgetTimes(iHandle, 0, totalNumTemp, lTime(0), ltime125ms(0), totalNumTemp)
1490:
1500:
            For idxCurrent = 0 To iReadValues - 1
1510:
                ' The 125 ms count is turned into milliseconds (4 becomes 500) and, with
                ' timeChange from the basic info, converted into the date and time strings for the
                ' caller and into sFullText.
                DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(lTime(idxCurrent), ltime125ms(idxCurrent) * 125, dRecordDate, 0, timeChange, sDate(idxCurrent), sTime(idxCurrent), sTimeEasy(idxCurrent), sFullText(idxCurrent), sTimeMsec(idxCurrent), lTime(idxCurrent))
1520:
                ltime125ms(idxCurrent) = ltime125ms(idxCurrent)
1530:
            Next idxCurrent
            '
1540:
            For index = 0 To nValidSeg - 1
1550:
                iChanIndex = Val(sChannelIndex(index))
1560:
                ' File position becomes data index. The single-series format uses the position
                ' directly, while the two-series format reads the first series at 2n; for position
                ' 3 that is index 6, and the second series is at 7.
                iChannel = IIf(bIsFormatFDXX, iChanIndex, iChanIndex * 2 + 0)
1570:
                ' Positions up to 30 are read with the measurement call into Short values; higher
                ' positions use the math call into Integer values.
                If iChanIndex <= 30 Then
1580:
                    lError = DllDXPgetMeasData(iHandle, iChannel, 0, totalNumTemp, lStartTime, startTime125ms, iMeasValue(0), totalNumTemp)
1590:
                    For idxCurrent = 0 To totalNumTemp - 1
1600:
                        ' Raw value divided by 10 to the power decPoint, so 1234 with 2 decimals
                        ' becomes 12.34. lMeasValue is reused for every channel.
                        lMeasValue(idxCurrent) = iMeasValue(idxCurrent) / Math.Pow(10, iChannelDecPoint(index))
1610:
                    Next idxCurrent
1620:
                Else
1630:
                    lError = DllDXPgetMathData(iHandle, iChannel, 0, totalNumTemp, lStartTime, startTime125ms, lMathDataMin(0), totalNumTemp)
1640:
                    For idxCurrent = 0 To totalNumTemp - 1
1650:
                        lMeasValue(idxCurrent) = lMathDataMin(idxCurrent) / Math.Pow(10, iChannelDecPoint(index))
1660:
                    Next idxCurrent
1670:
                End If

1680:
                ' Only the two-series format fills lMathValue. For the other format it keeps its
                ' ReDim zeros, so ValueMax is 0.
                If Not bIsFormatFDXX Then
1690:
                    If iChanIndex <= 30 Then
1700:
                        lError = DllDXPgetMeasData(iHandle, (iChanIndex * 2) + 1, 0, totalNumTemp, lStartTime, startTime125ms, iMeasValue(0), totalNumTemp)
1710:
                        For idxCurrent = 0 To totalNumTemp - 1
1720:
                            lMathValue(idxCurrent) = iMeasValue(idxCurrent) / Math.Pow(10, iChannelDecPoint(index))
1730:
                        Next idxCurrent
1740:
                    Else
1750:
                        lError = DllDXPgetMathData(iHandle, (iChanIndex * 2) + 1, 0, totalNumTemp, lStartTime, startTime125ms, lMathDataMax(0), totalNumTemp)
1760:
                        For idxCurrent = 0 To totalNumTemp - 1
1770:
                            lMathValue(idxCurrent) = lMathDataMax(idxCurrent) / Math.Pow(10, iChannelDecPoint(index))
1780:
                        Next idxCurrent
1790:
                    End If
1800:
                End If
1810:
                For idxCurrent = 0 To iReadValues - 1
1820:
                    myrow = New cls_ListMeasurementValues
                    '
1830:
                    ' With bDemoVersion set, samples 0, 5, 10 and so on have their values set to 0
                    ' and their strings set to "DEMO". The arrays are shared by all channels and
                    ' are also the caller's outputs, so this masking carries into later channels
                    ' and into the returned arrays.
                    If (bDemoVersion) And (idxCurrent Mod 5 = 0) Then
1840:
                        lMeasValue(idxCurrent) = 0.0
1850:
                        lMathValue(idxCurrent) = 0.0
1860:
                        sDate(idxCurrent) = "DEMO"
1870:
                        sFullText(idxCurrent) = "DEMO"
1880:
                        sTime(idxCurrent) = "DEMO"
1890:
                        sTimeEasy(idxCurrent) = "DEMO"
1900:
                    End If
1910:
                    ' Adds one trace line per row, which reaches the log only if a later step
                    ' fails.
                    myStrBuld.Append("i:" & CStr(index) & "  j:" & CStr(idxCurrent)).AppendLine()
                    '
1920:
                    myrow.AlarmStatus = 0
1930:
                    ' Channel gets the number parsed from the name, and ChannelIndex gets the
                    ' position in the file.
                    myrow.Channel = iMeasDataChIndex(index)
1940:
                    myrow.ChannelIndex = iChanIndex
1950:
                    myrow.ValueMin = lMeasValue(idxCurrent)
1960:
                    myrow.ValueMax = lMathValue(idxCurrent)
1970:
                    myrow.DecPoint = iChannelDecPoint(index)
1980:
                    myrow.lTimeInSec = lTime(idxCurrent)
1990:
                    ' Receives the raw count of 125 ms steps, not milliseconds, because ltime125ms
                    ' itself is never multiplied.
                    myrow.lTimeInMSec = ltime125ms(idxCurrent)
2000:
                    myrow.sDate = sDate(idxCurrent)
2010:
                    myrow.sDateTime = sFullText(idxCurrent)
2020:
                    ' "DEMO" rows get the current time. Other rows parse sFullText with Date.Parse
                    ' under the current culture, and a text that cannot be parsed throws into the
                    ' Catch, which leaves only the rows added so far.
                    If sFullText(idxCurrent) = "DEMO" Then
2030:
                        myrow.dtDateTime = Now
2040:
                    Else
2050:
                        myrow.dtDateTime = Date.Parse(sFullText(idxCurrent))
2060:
                    End If
2070:
                    myrow.sTime = sTime(idxCurrent)
2080:
                    myrow.sTimeEasy = sTimeEasy(idxCurrent)
2090:
                    myrow.sTimeMsec = sTimeMsec(idxCurrent)
2100:
                    myrow.MeasurementIndex = idxCurrent
2110:
                    myrow.sChannelName = strChannelNameIncludeUnit(index)
2120:
                    myrow.sChannelTAG = strChannelTAG(index)
2130:
                    myrow.sChannelTAGComment = sChannelTAGBlank(index)
2140:
                    myrow.sChannelUnit = sChannelUnit(index)
2150:
                    myReturn.Add(myrow)
2160:
                Next idxCurrent
2170:
            Next index
2180:
            ' close data file 
            If lhandle = 0 Then
                ' Only a file opened here is closed; a handle supplied by the caller stays open.
                DllDXPcloseReadFile(iHandle)
            End If
2190:
        Catch ex As Exception
2200:
            ' Err.Erl gives the last numeric label passed before the failure, which is why the
            ' statements carry labels.
            myStrBuld.Append("Error line: " & CStr(Err.Erl)).AppendLine()
2210:
            myStrBuld.Append(ex.ToString).AppendLine()
2220:
            clsLog.Eventlog(myStrBuld, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            ' Closes the file only if it was opened here and the open call produced a nonzero
            ' handle; the list built so far is then returned.
            If lhandle = 0 And iHandle <> 0 Then
                DllDXPcloseReadFile(iHandle)
            End If
2230:
        End Try
        '
2240:
        ' Empty when the open failed or no channel was selected.
        Return myReturn
        '
    End Function
    '
    ' read signin and signin status
    '
    Friend Sub DXPGetSignData(ByVal lHandle As Integer, _
                        ByVal sFileName As String, _
                        ByRef lSignLevelNo As Integer, _
                        ByRef sSignUserName As String, _
                        ByRef sSignSts As String, _
                        ByRef sSignComment As String, _
                        ByRef sDate As String, _
                        ByRef sTime As String, _
                        ByRef sSignHard As String)
        ' Fills the ByRef outputs for sign-in level lSignLevelNo: status text, the filtered user
        ' name, comment and sSignHard text, plus date and time strings. On failure the error is
        ' logged and the outputs keep whatever was set before the failure.
        Dim iSigninNo As Integer
        Dim iHandle As Integer
        Dim sttime As Date
        '
10:
        Try
            '
20:
30:
40:
            '
            ' reading data from data file 
            ' open data file 
50:
            ' Uses the same handle rule as DXPGetMeasDataEx: a zero handle means the file is
            ' opened and later closed here.
            iHandle = lHandle
60:
            If lHandle = 0 Then
70:
                lError = DllDXPopenReadFile(sFileName, fileType, iHandle)
80:             If lError <> DllDXP_FRet_noError Then Throw New System.IO.IOException("DllDXPopenReadFile: " & CStr(lError))
            End If
            '
85:
            ' Sets fileType and timeChange among other module-level fields; timeChange is needed
            ' by the sign-time conversion at the end.
            lError = DllDXPgetCnctInfo(iHandle, strSerialNo.Value, startDataNo, endDataNo, startDataTime, startDataTime125ms, endDataTime, endDataTime125ms, fileType, timeChange, startFactor, endFactor, batSerial, dataSaveAbuNo, dataSaveRelaNo, convertFlag, saveType)
            '
            ' read the sign_in of chosen level(users)
90:
            lError = DllDXPgetSigninInf(iHandle, userNum, userIdFlag)
100:
            lError = DllDXPgetEachSigninInf(iHandle, iSigninNo, flag, Level, userName.Value, userId.Value, pwdStatus, password.Value)
            '
            '     read sign status  and revised comment
            '
110:
            lError = DllDXPgetSigninSts(iHandle, levelNum)
120:
130:
            ' Reads the status of the requested level into the module-level fields signSts,
            ' signUserName, signComment, signTime, signTime125 and signHard.
            lError = DllDXPgetEachSigninSts(iHandle, lSignLevelNo, signSts, signUserName.Value, signComment.Value, signTime, signTime125, signHard.Value)
            '
140:
            ' Any status other than the three known constants is reported as "unknown".
            Select Case signSts
                Case DllDXP_FSgSts_unsignin
                    sSignSts = "unsignin"
150:
                Case DllDXP_FSgSts_signinPass
                    sSignSts = "PASS"
160:
                Case DllDXP_FSgSts_signinFail
                    sSignSts = "FAIL"
170:
                Case Else
                    sSignSts = "unknown"
180:
            End Select
            '
190:
            ' Filtered against the same character set and trimmed, like the channel names.
            sSignUserName = Trim(DllDXFileAccess.fkt_StrFilter(signUserName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
200:
            sSignComment = Trim(DllDXFileAccess.fkt_StrFilter(signComment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
210:
            sSignHard = Trim(DllDXFileAccess.fkt_StrFilter(signHard.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
            '   
230:
            '  get signin time 
240:
            ' The sign time is converted the same way as the sample times, with signTime125 * 125
            ' as milliseconds. The literal arguments discard the other outputs, and sTime receives
            ' the value from the position that DXPGetMeasDataEx uses for sTimeEasy.
            DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(signTime, signTime125 * 125, sttime, 0, timeChange, sDate, "", sTime, "", "", 0)
            '
290:
            ' close data file 
            If lHandle = 0 Then
                DllDXPcloseReadFile(iHandle)
            End If
            '
300:
        Catch ex As Exception
310:
            ' Module-level error text that keeps the label of the failing step after this call
            ' returns.
            dy_sErrorMessage = "Error line: " & CStr(Err.Erl)
320:
            clsLog.Eventlog("AdvRptExcelV2.DllDXPFileAccess.DXPGetSignData", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            If lHandle = 0 And iHandle <> 0 Then
                DllDXPcloseReadFile(iHandle)
            End If
330:
        End Try

    End Sub
End Module
