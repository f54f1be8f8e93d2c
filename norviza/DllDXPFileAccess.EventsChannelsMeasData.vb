' Reads recorder data files through an external DXP file library and turns its raw results into
' event lists, channel settings and data arrays. Each routine takes an open read handle or, when
' the handle is 0, opens the file by name with the module's fileType and closes it before
' returning. Library results land first in module-level fields and shared fixed-length string
' buffers, then get copied into the caller's objects or ByRef parameters. Exceptions are caught
' and written to the event log with Err.Erl, the last line label reached, so callers get partial
' results instead of an exception.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Text

Partial Module DllDXPFileAccess

#Region "Deklarationen Dll"

#End Region

    ''' <summary>
    ''' Returns one cls_ListEvents per stored message, in library index order. If the open or a
    ''' later step throws, the list holds only the events built before the failure, so it is empty
    ''' when the file cannot be opened or has no messages.
    ''' </summary>
    Friend Function DXPGetEventInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)

        Dim oListEvents As cls_ListEvents
        Dim lReadHandle As Integer
        Dim i As Integer
        ' Set from messageNum. Each event gets EventNo equal to its index and lEventMessageNo
        ' equal to msgNo plus one. Message and user strings go through fkt_StrFilter with the same
        ' character list and are then trimmed. Serial 0, group ID 0 and group name "ALL" are the
        ' same for every event.
        Dim lMaxIndex As Integer
10:
20:     Dim oEventList As New List(Of cls_ListEvents)
30:     Dim oSb As New StringBuilder
40:     oSb.Append("DLLDXPFileAccess.DXPGetEventInfoEx").AppendLine()
50:     oSb.Append(sFileName).AppendLine()

60:

70:

        Try
80:         lMaxIndex = 0
90:         lReadHandle = lhandle
100:        If lhandle = 0 Then
                lError = DllDXPopenReadFile(sFileName, fileType, lReadHandle)
                If lError <> DllDXP_FRet_noError Then Throw New System.IO.IOException("DllDXPopenReadFile: " & CStr(lError))
            End If

110:        Dim sSerialNo As String = strSerialNo.Value
            Dim sHostName As String = strHostName.Value
            Dim sComment As String = strComment.Value
            Dim sModelName As String = strModelName.Value
            ' The loop below uses only two values from this call: messageNum bounds the message
            ' loop, and timeChange goes into the date conversion.
            DllDXPgetBasicInfo(lReadHandle, sSerialNo, sHostName, measChNum, mathChNum, validNum, preLastNo, thisLastNo, localLastNo, convertFlag, sComment, timeChange, startFactor, endFactor, tagFlag, sampleRate, sampleRate125ms, triggerNo, triggerTime, triggerTime125ms, alarmLevels, alarmNum, messageNum, batFlag, userFlag, tmPVEventNum, ctrlModeNum, groupNum, chNumInGrp, loopNum, logDigit, circleTime, circleTime125ms, sModelName, crcStatus, totalNum, fdMode)
            ' The locals were passed to the call, so storing them back leaves the shared buffers
            ' holding whatever the call put in them.
            strModelName.Value = sModelName
            strComment.Value = sComment
            strHostName.Value = sHostName
            strSerialNo.Value = sSerialNo

120:        lMaxIndex = messageNum

130:        oEventList.Clear()
140:        For i = 0 To lMaxIndex - 1

150:            oListEvents = New cls_ListEvents
160:            strMessage.Value = ""
170:            strUserName.Value = ""
180:            lError = DllDXPgetMessageInfo(lReadHandle, i, dataNo, messageTime, messageTime125ms, strMessage.Value, msgGrpNo, msgNo, inputType, strUserName.Value)
                ' The library counts the part below the second in 125 ms units (0 to 7).
                messageTime125ms = messageTime125ms * 125

190:            oListEvents.EventNo = i

200:            oListEvents.lEventMsgSerial = 0

210:            oListEvents.lEventScanNo = dataNo

220:            oListEvents.lEventMessageNo = msgNo + 1

230:            oListEvents.sEventStr = Trim(fkt_StrFilter(strMessage.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))

240:            oListEvents.sEventUser = Trim(fkt_StrFilter(strUserName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))

250:            oListEvents.lEventUserInfo = inputType
260:            Select Case inputType

                    ' The raw code is also kept in lEventUserInfo. Codes 0 and 1 both give "Key
                    ' entry". Negative codes and codes above 4 fall through to "unknown".
                    Case 0
                        oListEvents.sEventActDataType = "Key entry"
270:

                    Case 1
                        oListEvents.sEventActDataType = "Key entry"
280:

                    Case 2
                        oListEvents.sEventActDataType = "Remote entry"
290:

                    Case 3
                        oListEvents.sEventActDataType = "Communication entry"
300:

                    Case 4
                        oListEvents.sEventActDataType = "Event entry"
310:

                    Case Else
                        oListEvents.sEventActDataType = "unknown"
320:

                End Select
330:

340:            Dim dStartDate As Date
                ' Below, lTimeInSec gets the seconds, and lTimeInMSec joins the seconds with the
                ' milliseconds padded to three digits. For example, 1000 s and count 5 give 1000
                ' and "1000625".
                Call ConvertRecorderTimeInSecToDateTime(messageTime, messageTime125ms, dStartDate, 0, timeChange, oListEvents.sEventDate, oListEvents.sEventTimeWithMsec, oListEvents.sEventTime, "", "", 0)
380:            oListEvents.lTimeInSec = messageTime

390:            oListEvents.lTimeInMSec = messageTime.ToString & messageTime125ms.ToString("000")

400:            Call DisplayTimeDXA(messageTime, messageTime125ms, "", oListEvents.sEventActDate, oListEvents.sEventActTime, "", "")

410:            oListEvents.sEventActTime &= "." & messageTime125ms.ToString("000")

420:            oListEvents.lEventGroupID = 0

430:            oListEvents.sEventGroupName = "ALL"

440:            oEventList.Add(oListEvents)
450:

            Next i
460:

        Catch ex As Exception

470:        oSb.Append("Error line: " & Err.Erl).AppendLine()
480:        oSb.Append(ex.ToString).AppendLine()
490:        clsLog.Eventlog(oSb, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
500:

        End Try

510:    If lhandle = 0 Then
            ' This runs after the Try/Catch, so a file opened here is closed on both paths. A
            ' handle passed in by the caller stays open for further reads.
            DllDXPcloseReadFile(lReadHandle)
        End If
520:    Return oEventList

    End Function

    ''' <summary>
    ''' Fills the ByRef outputs for one channel index with two library calls. The first gives type,
    ''' name, tag, unit and decimal places; the second gives range, colour, axis and scale settings.
    ''' Outputs are assigned one by one, so after an exception the outputs set before it keep their
    ''' new values and the rest keep the caller's.
    ''' </summary>
    Friend Sub DXPGetChDataInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal chIndex As Integer,
                              ByRef iChannelNo As Int16, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer,
                              ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMinVal As Double, ByRef dChannelMaxVal As Double,
                              ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer)

        Dim lReadHandle As Integer
        Dim cc1_opt As Integer
10:

        Try

20:

30:         lReadHandle = lHandle
40:         If lHandle = 0 Then
50:             lError = DllDXPopenReadFile(sFileName, fileType, lReadHandle)
60:             If lError <> DllDXP_FRet_noError Then Throw New System.IO.IOException("DllDXPopenReadFile: " & CStr(lError))
            End If

70:         Dim sChName As String = strChName.Value
            Dim sTag As String = strTag.Value
            Dim sUnit As String = strUnit.Value
            ' This uses the same copy-in, call and copy-back pattern as the basic-info read, so
            ' the shared buffers then hold this channel's name, tag and unit.
            lError = DllDXPgetChDataInfo(lReadHandle, chIndex, chType, dataType, sChName, sTag, sUnit, decPoint)
            strUnit.Value = sUnit
            strTag.Value = sTag
            ' iChannelNo is Val of the last two characters of the filtered, trimmed name. A name
            ' ending in "12" gives 12, and one ending in "h5" gives 0 because Val stops at the
            ' first non-digit. The tag and unit are filtered but not trimmed.
            strChName.Value = sChName

80:         lChannelType = chType

90:         sChannelName = Trim(fkt_StrFilter(strChName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))

100:        iChannelNo = Val(Right(sChannelName, 2))

110:        sChannelTag = fkt_StrFilter(strTag.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

120:        sChannelUnit = fkt_StrFilter(strUnit.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

130:        lChannelDecPoint = decPoint

140:
150:        lError = DllDXPgetChDataInfo2(lReadHandle, chIndex, chType, dataType, strChName.Value, strTag.Value, strUnit.Value, decPoint, minVal, maxVal, Color, yAxis, linScl, logMin, logMax, cc1_opt)
160:        dChannelMinVal = minVal
170:        dChannelMaxVal = maxVal

180:        lChannelColor = Color

190:        lChannelyAxis = yAxis

200:        lChannellinScl = linScl

210:        lChannellogMin = logMin

220:        lChannellogMax = logMax

230:        If lHandle = 0 Then
                ' A file opened here is closed inside the Try on success. The Catch closes it only
                ' when the open produced a nonzero handle.
                DllDXPcloseReadFile(lReadHandle)
            End If

240:

        Catch ex As Exception

250:        dy_sErrorMessage = "Error line: " & Err.Erl
260:        clsLog.Eventlog("AdvRptExcelV2.DllDXPFileAccess.DXPGetChDataInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            If lHandle = 0 And lReadHandle <> 0 Then
                DllDXPcloseReadFile(lReadHandle)
            End If

270:

        End Try

    End Sub

    ''' <summary>
    ''' Fills dDatamin and dDatamax for the channels named in sChIndex(1) to sChIndex(UBound - 1),
    ''' and fills sDate, sTime, sTimeEasy and sTimeMsec with sample timestamps. Row 0 of each data
    ''' array holds the channel number, and the samples start at row 1. The time loop runs i from 0
    ''' to iValidNum, and the decimal pass writes row i + 1. The string arrays therefore need index
    ''' iValidNum, and with decimal places the data arrays need row iValidNum + 1.
    ''' </summary>
    Friend Sub DXPGetMeasData(ByVal lHandle As Integer, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, Optional ByRef bEventFile As Boolean = False)

        Dim lReadHandle, i, j As Integer
        ' Each buffer is dimensioned 0 to iValidNum, one element more than the num samples
        ' requested. Each library call receives element 0 as the start of the buffer.
        Dim iarrInt() As Integer
        Dim iarrInt2() As Integer
        ' Channel numbers up to 30 are read as 16-bit measurement data into iarrShort. Higher
        ' numbers are read as 32-bit math data through a separate call. Both kinds end up in the
        ' same Double arrays.
        Dim iarrShort() As Short
        ' These arrays receive each sample's time as whole seconds plus a count of 125 ms steps,
        ' and the time loop multiplies that count by 125.
        Dim iarrStart() As Integer
        Dim iarrStart2() As Integer
        ' In an event file, channel n maps to library index n - 1. Otherwise each channel has a
        ' min series at (n - 1) * 2 and a max series at (n - 1) * 2 + 1, so channel 3 uses indexes
        ' 4 and 5. dDatamax is filled from the library only for non-event files.
        Dim iChNo As Short
        ' When a channel has decimal places, each raw integer becomes text with a separator. The
        ' sign is split off, the digits are padded with leading zeros so short values still have
        ' enough digits, and the last iDecPoint digits go after gl_sDecSeparator. For -1234 with 2
        ' places the result is sign "-" and "...00012" & separator & "34". That text then passes
        ' through fkt_TrimNull, gets its sign back, and is converted back to Double on assignment.
        Dim sSign As String

        Dim dStartDate As Date

10:

        Try

20:

30:

40:         iChannelCount = UBound(sChIndex) - 1

50:         num = iValidNum

60:

70:         ReDim iarrInt(num)

80:

90:         ReDim iarrInt2(num)

100:

110:        ReDim iarrShort(num)

120:

130:        ReDim iarrStart(num)

140:

150:        ReDim iarrStart2(num)

160:

170:        lReadHandle = lHandle

180:        If lHandle = 0 Then
190:            lError = DllDXPopenReadFile(sFileName, fileType, lReadHandle)
200:            If lError <> DllDXP_FRet_noError Then Throw New System.IO.IOException("DllDXPopenReadFile: " & CStr(lError))
            End If

            ' This call sets module-level fields, among them timeChange, which the time conversion
            ' below needs.
            lError = DllDXPgetCnctInfo(lReadHandle, strSerialNo.Value, startDataNo, endDataNo, startDataTime, startDataTime125ms, endDataTime, endDataTime125ms, fileType, timeChange, startFactor, endFactor, batSerial, dataSaveAbuNo, dataSaveRelaNo, convertFlag, saveType)

210:        maxnum = iValidNum

220:        For j = 1 To iChannelCount

230:            iChNo = Val(sChIndex(j))

240:            iChannel = IIf(bEventFile, iChNo - 1, (iChNo - 1) * 2 + 0)

250:            If iChNo <= 30 Then

260:                lError = DllDXPgetMeasData(lReadHandle, iChannel, 0, num, startTime, startTime125ms, iarrShort(0), maxnum)

270:                For i = 0 To maxnum - 1

280:                    dDatamin(i + 1, j) = iarrShort(i)

290:
                    Next i

300:

                Else

310:                lError = DllDXPgetMathData(lReadHandle, iChannel, 0, num, startTime, startTime125ms, iarrInt(0), maxnum)

320:                For i = 0 To maxnum - 1

330:                    dDatamin(i + 1, j) = iarrInt(i)

340:
                    Next i

350:

                End If

360:            If bEventFile = False Then

370:                If iChNo <= 30 Then

380:                    lError = DllDXPgetMeasData(lReadHandle, (iChNo - 1) * 2 + 1, 0, num, startTime, startTime125ms, iarrShort(0), maxnum)

390:                    For i = 0 To maxnum - 1

400:                        dDatamax(i + 1, j) = iarrShort(i)

410:
                        Next i

420:

                    Else

430:                    lError = DllDXPgetMathData(lReadHandle, (iChNo - 1) * 2 + 1, 0, num, startTime, startTime125ms, iarrInt2(0), maxnum)

440:                    For i = 0 To maxnum - 1

450:                        dDatamax(i + 1, j) = iarrInt2(i)

460:
                        Next i

470:

                    End If

480:

                End If

490:            dDatamin(0, j) = Val(sChIndex(j))

500:            dDatamax(0, j) = Val(sChIndex(j))

510:
            Next j

520:        maxnum = iValidNum

530:        lError = DllDXPgetTimes(lReadHandle, 0, num, iarrStart(0), iarrStart2(0), maxnum)

540:

550:        maxnum = iValidNum

560:

570:        For i = 0 To maxnum

580:            Call ConvertRecorderTimeInSecToDateTime(iarrStart(i), iarrStart2(i) * 125, dStartDate, 0, timeChange, sDate(i), sTimeMsec(i), sTimeEasy(i), sTime(i), "", 0)

630:            For j = 1 To iChannelCount

640:                If iDecPoint(j) > 0 Then

650:                    If Left(dDatamin(i + 1, j), 1) = "-" Then
660:                        sSign = "-"

670:                        dy_data = "000000000000000000000000000" & Trim(Right(Str(dDatamin(i + 1, j)), Len(Str(dDatamin(i + 1, j))) - 1))

680:
                        Else
690:                        sSign = ""

700:                        dy_data = "000000000000000000000000000" & Trim(Str(dDatamin(i + 1, j)))

710:
                        End If

720:                    dy_data = Left(dy_data, Len(dy_data) - iDecPoint(j)) & gl_sDecSeparator & Right(dy_data, iDecPoint(j))

730:                    dy_data = fkt_TrimNull(dy_data)

740:                    dDatamin(i + 1, j) = sSign & dy_data

750:                    If Left(dDatamax(i + 1, j), 1) = "-" Then

760:                        sSign = "-"

770:                        dy_data = "000000000000000000000000000" & Trim(Right(Str(dDatamax(i + 1, j)), Len(Str(dDatamax(i + 1, j))) - 1))

780:
                        Else
790:                        sSign = ""

800:                        dy_data = "000000000000000000000000000" & Trim(Str(dDatamax(i + 1, j)))

810:
                        End If

820:                    dy_data = Left(dy_data, Len(dy_data) - iDecPoint(j)) & gl_sDecSeparator & Right(dy_data, iDecPoint(j))

830:                    dy_data = fkt_TrimNull(dy_data)

840:                    dDatamax(i + 1, j) = sSign & dy_data

850:
                    End If
860:
                Next j

870:
            Next i

880:        If lHandle = 0 Then
                ' Reached only inside the Try block; after an exception the Catch closes a file
                ' opened here.
                DllDXPcloseReadFile(lReadHandle)
            End If

890:

        Catch ex As Exception

900:        dy_sErrorMessage = "Error line: " & Err.Erl
910:        clsLog.Eventlog("AdvRptExcelV2.DllDXPFileAccess.DXPGetMeasData", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            ' The failure path also closes a handle opened here, but only a nonzero one. A
            ' caller's handle is left open.
            If lHandle = 0 And lReadHandle <> 0 Then
                DllDXPcloseReadFile(lReadHandle)
            End If

920:

        End Try

    End Sub

End Module
