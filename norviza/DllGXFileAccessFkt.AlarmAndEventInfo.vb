' Reads alarm and message records from a recorder data file through the DllGXFileAccess library
' and turns their numeric codes into the text and numbers the rest of the program uses. Each
' method works on the handle the caller passes, or, when that handle is 0, opens the file itself
' and closes it after its Try block, so a caller that passes a handle keeps ownership of it. The
' DLL calls write into names not declared in these methods (alarmNum, level, alarmType, dstFlag,
' gxTimeZone and others), and each method reads them right after the call that fills them, so call
' order matters. GXGetAlarmInfo and GXGetEventInfo return one record through ByRef parameters,
' while GXGetAlarmInfoEx collects every alarm into a list. Exceptions inside the Try blocks are
' logged with the method and file name and are not rethrown.
Partial Module DllGXFileAccessFkt

    ''' <summary>
    ''' Fills the ByRef outputs for the one alarm numbered alarmNo. Any output the code does not
    ''' reach keeps the caller's value, both on the early exit and when an exception stops the
    ''' block. lAlarmSerial is optional, so a caller that omits it does not receive the serial.
    ''' </summary>
    Friend Sub GXGetAlarmInfo(ByVal lhandle As Integer, ByVal sFileName As String, ByVal alarmNo As Integer,
                             ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef sAlarmAction As String, Optional ByRef lAlarmSerial As Integer = 0)

        Dim iFile As Integer
        Dim TimeConvert As DateTime

        ' Starts the log text with the method and file name, and this text is written out only in
        ' the Catch block.
        Dim strTemp As New Text.StringBuilder


        Dim intPos As Integer = 10

        intPos = 20
        strTemp.Append("DLLGXFileAccessFkt.GXGetAlarmInfo").AppendLine()
        intPos = 30
        strTemp.Append(sFileName).AppendLine()

        intPos = 40
        intPos = 50

        Try

            intPos = 60
            ' Defaults to the caller's handle, and a fresh handle replaces it only when lhandle is
            ' 0.
            iFile = lhandle

            intPos = 70
            If lhandle = 0 Then
                dy_iErrStatus = DllGXFileAccess.DllGXFAOpenFile(sFileName, iFile)
            End If

            intPos = 80
            ' dy_iErrStatus is overwritten by every DLL call, so after the method it holds only
            ' the status of the last one.
            dy_iErrStatus = DllGXFileAccess.DllGXFAGetAlarmNum(iFile, alarmNum)

            intPos = 90
            ' Leaving here keeps all ByRef outputs unchanged, so the caller sees whatever values
            ' it passed in; the close after End Try still runs.
            If alarmNo > alarmNum Then Exit Try

            ' Must run before the time conversion below, which takes dstFlag and gxTimeZone from
            ' this call.
            dy_iErrStatus = DllGXFileAccess.DllGXFAGetCommonInfo(iFile, modeCode, fileHeader, dataNum, scanInterval, dstFlag, gxTimeZone, logDigit, crcStatus, trigIdx, trigTimeSec, trigTimeMsec)

            intPos = 100
            dy_iErrStatus = DllGXFileAccess.DllGXFAGetAlarmInfo(iFile, _
                                                                alarmNo, alarmSerial, alarmChIdx, alarmStatus, _
                                                                level, alarmType, dataIndex, _
                                                                alarmTimeSec, alarmTimeMsec, mltBit)

            intPos = 110
            lAlarmSerial = alarmSerial

            intPos = 130
            ' The DLL's channel index is zero-based and the caller gets a one-based number, so
            ' alarmChIdx 0 gives channel 1.
            lAlarmChannelNo = alarmChIdx + 1


            intPos = 140
            ' level arrives as a single bit. Bits 1, 2, 4 and 8 become levels 1 to 4 (so 4 gives
            ' 3), 16 becomes 1234, and any other value, including a combination such as 3, becomes
            ' 0.
            Select Case level
                Case 1
                    lAlarmLevel = 1
                    intPos = 150
                Case 2
                    lAlarmLevel = 2
                    intPos = 160
                Case 4
                    lAlarmLevel = 3
                    intPos = 170
                Case 8
                    lAlarmLevel = 4
                    intPos = 180
                Case 16
                    lAlarmLevel = 1234
                    intPos = 190
                Case Else
                    lAlarmLevel = 0
                    intPos = 200
            End Select

            intPos = 210
            ' dataIndex is passed through unchanged as the scan number where the alarm starts.
            lAlarmStartNo = dataIndex


            'Datum und Zeit konvertieren
            intPos = 220
            intPos = 230
            ' Only the low part of alarmTimeSec is used. sAlarmStartTime takes the argument slot
            ' that GXGetAlarmInfoEx fills as sAlarmStartTimeWithMsec, and the remaining outputs
            ' are dropped by passing empty strings.
            ConvertSmartDacRecorderTimeInSecToDateTime(alarmTimeSec.low, alarmTimeMsec, TimeConvert, dstFlag, gxTimeZone, sAlarmStartDate, sAlarmStartTime, "", "", "", 0)

            intPos = 260
            ' Maps the type code to a long and a short label. An unmapped code keeps its number,
            ' so 12 gives "UNKNOWN:12" and "?12".
            Select Case alarmType
                Case 0
                    sAlarmType = "OFF"
                    sAlarmTypeShort = "OFF"
                    intPos = 270
                Case 1
                    sAlarmType = "High"
                    sAlarmTypeShort = "H"
                    intPos = 280
                Case 2
                    sAlarmType = "Low"
                    sAlarmTypeShort = "L"
                    intPos = 290
                Case 3
                    sAlarmType = "Rate of change High"
                    sAlarmTypeShort = "rH"
                    intPos = 300
                Case 4
                    sAlarmType = "Rate of change Low"
                    sAlarmTypeShort = "rL"
                    intPos = 310
                Case 5
                    sAlarmType = "Delay High"
                    sAlarmTypeShort = "tH"
                    intPos = 320
                Case 6
                    sAlarmType = "Delay Low"
                    sAlarmTypeShort = "tL"
                    intPos = 330
                Case 7
                    sAlarmType = "Difference High"
                    sAlarmTypeShort = "dH"
                    intPos = 340
                Case 8
                    sAlarmType = "Difference Low"
                    sAlarmTypeShort = "dL"
                    intPos = 350
                Case Else
                    sAlarmType = "UNKNOWN:" & alarmType.ToString
                    sAlarmTypeShort = "?" & alarmType.ToString
                    intPos = 360
            End Select


            intPos = 370
            ' Status codes 0, 1 and 2 map to ON, OFF and ACK, and any other code is reported as
            ' UNKNOWN with its number.
            Select Case alarmStatus
                Case 0
                    sAlarmAction = "ON"
                    intPos = 380
                Case 1
                    sAlarmAction = "OFF"
                    intPos = 390
                Case 2
                    sAlarmAction = "ACK"
                    intPos = 400
                Case Else
                    sAlarmAction = "UNKNOWN:" & alarmStatus.ToString
                    intPos = 410
            End Select

            intPos = 420

        Catch ex As Exception
            intPos = 430
            ' The exception is logged and not passed on, so the caller sees only the outputs
            ' filled before the failure.
            strTemp.Append("Error line: " & Err.Erl).AppendLine()
            intPos = 440
            strTemp.Append(ex.ToString).AppendLine()
            intPos = 450
            clsLog.Eventlog(strTemp, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            intPos = 460

        Finally
        End Try

        intPos = 470
        ' Closes only a handle this method opened, and a handle passed in by the caller stays open
        ' for later calls.
        If lhandle = 0 Then
            DllGXFileAccess.DllGXFACloseFile(iFile)
        End If

    End Sub

    ''' <summary>
    ''' Builds a new list with one entry per alarm in the file. The list is created before the Try
    ''' block, so after an exception the caller still gets the entries added so far. bDemoVersion
    ''' defaults to True, so callers that omit it get masked entries.
    ''' </summary>
    Friend Function GXGetAlarmInfoEx(ByVal lhandle As Integer, ByVal sFileName As String,
                                            Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)

        Dim strTemp As New Text.StringBuilder

        Dim clsAlarmList As cls_ListAlarmValues

        Dim listAlarmvalues As List(Of cls_ListAlarmValues)

        Dim iFile As Integer
        Dim intAlarmNum As Integer
        Dim TimeConvert As DateTime

        Dim strAlarmType As String
        Dim strAlarmTypeShort As String
        Dim strAlarmStatus As String

        Dim i As Integer

        Dim intPos As Integer = 10


        intPos = 20
        strTemp.Append("DLLGXFileAccessFkt.GXGetAlarmInfoEx").AppendLine()
        intPos = 30
        strTemp.Append(sFileName).AppendLine()

        intPos = 50
        intPos = 60
        listAlarmvalues = New List(Of cls_ListAlarmValues)

        intPos = 70

        intPos = 80

        intPos = 90

        intPos = 100

        intPos = 110

        intPos = 40

        Try

            intPos = 120
            iFile = lhandle

            intPos = 130
            If lhandle = 0 Then
                dy_iErrStatus = DllGXFileAccess.DllGXFAOpenFile(sFileName, iFile)
            End If

            ' Read before the loop because each alarm's time conversion uses dstFlag and
            ' gxTimeZone from this call.
            dy_iErrStatus = DllGXFileAccess.DllGXFAGetCommonInfo(iFile, modeCode, fileHeader, dataNum, scanInterval, dstFlag, gxTimeZone, logDigit, crcStatus, trigIdx, trigTimeSec, trigTimeMsec)

            intPos = 140
            dy_iErrStatus = DllGXFileAccess.DllGXFAGetAlarmNum(iFile, alarmNum)

            intPos = 150
            ' The loop bound is fixed here from the count, and a count of 0 skips the loop and
            ' returns an empty list.
            intAlarmNum = alarmNum
            intPos = 160
            listAlarmvalues.Clear()
            ' The count and the per-alarm status lines collect in strTemp but reach the log only
            ' if an exception occurs.
            strTemp.Append("alarmNum: " & alarmNum.ToString).AppendLine()

            intPos = 170
            ' Alarm indices passed to the DLL run from 0 to the count minus 1.
            For i = 0 To intAlarmNum - 1

                intPos = 180
                ' Each alarm gets its own object, so list entries stay separate while the shared
                ' fields are reused by the next DLL call.
                clsAlarmList = New cls_ListAlarmValues

                intPos = 190
                dy_iErrStatus = DllGXFileAccess.DllGXFAGetAlarmInfo(iFile, _
                                                                    i, alarmSerial, alarmChIdx, alarmStatus, _
                                                                    level, alarmType, dataIndex, _
                                                                    alarmTimeSec, alarmTimeMsec, mltBit)

                intPos = 200
                clsAlarmList.lAlarmSerial = alarmSerial

                intPos = 210
                ' Looks up the alarm's channel for its name, and the other channel values it
                ' returns are not used here.
                dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelInfo(iFile, _
                                                                        alarmChIdx, chType, dataType, deciPos, scaleFmt, _
                                                                        linearMin, linearMax, logMin, logMax, chColor, channelName, tagNo, tagComment, unit, low, high)
                intPos = 220
                ' Passes the channel name through fkt_StrFilter with the character set given.
                clsAlarmList.sAlarmChannelName = fkt_StrFilter(channelName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

                strTemp.Append("i: " & i.ToString & " dy_iErrStatus: " & dy_iErrStatus.ToString).AppendLine()

                intPos = 230
                ' Unlike GXGetAlarmInfo, the channel number comes from filtering the cleaned
                ' channel name with the digit set, not from alarmChIdx.
                clsAlarmList.lAlarmChannelNo = fkt_StrFilter(clsAlarmList.sAlarmChannelName, "0123456789", True)

                intPos = 240
                ' Uses the same bit-to-level mapping as GXGetAlarmInfo: 1, 2, 4 and 8 map to 1–4,
                ' 16 maps to 1234, and anything else maps to 0.
                Select Case level
                    Case 1
                        clsAlarmList.lAlarmLevel = 1
                        intPos = 250
                    Case 2
                        clsAlarmList.lAlarmLevel = 2
                        intPos = 260
                    Case 4
                        clsAlarmList.lAlarmLevel = 3
                        intPos = 270
                    Case 8
                        clsAlarmList.lAlarmLevel = 4
                        intPos = 280
                    Case 16
                        clsAlarmList.lAlarmLevel = 1234
                        intPos = 290
                    Case Else
                        clsAlarmList.lAlarmLevel = 0
                        intPos = 300
                End Select


                intPos = 310
                clsAlarmList.lAlarmStartNo = dataIndex

                intPos = 320
                ' Joins the seconds and the zero-padded milliseconds as text. For example, low
                ' 1700 and msec 5 give "1700" & "005" = "1700005", which equals seconds * 1000 +
                ' msec for any msec below 1000.
                clsAlarmList.lAlarmStartTimeInSec = (alarmTimeSec.low.ToString & alarmTimeMsec.ToString("000"))

                ' Fills three text outputs: the date, a time with milliseconds and a time without
                ' them. Only the low part of alarmTimeSec is passed.
                intPos = 330
                ' Date und Zeit convert
                ConvertSmartDacRecorderTimeInSecToDateTime(alarmTimeSec.low, alarmTimeMsec, TimeConvert, dstFlag, gxTimeZone, clsAlarmList.sAlarmStartDate, clsAlarmList.sAlarmStartTimeWithMsec, clsAlarmList.sAlarmStartTime, "", "", 0)

                intPos = 380
                ' Only one time is read per alarm, so the end fields copy the start fields. This
                ' copying must come after the conversion above, or the end fields would not carry
                ' the converted values.
                clsAlarmList.lAlarmEndTimeInSec = clsAlarmList.lAlarmStartTimeInSec

                intPos = 390
                clsAlarmList.sAlarmEndTime = clsAlarmList.sAlarmStartTime

                intPos = 400
                clsAlarmList.sAlarmEndDate = clsAlarmList.sAlarmStartDate

                intPos = 410
                ' Uses the same labels as GXGetAlarmInfo, except that an unknown short label has a
                ' colon, so code 12 gives "?:12".
                Select Case alarmType
                    Case 0
                        strAlarmType = "OFF"
                        strAlarmTypeShort = "OFF"
                        intPos = 420
                    Case 1
                        strAlarmType = "High"
                        strAlarmTypeShort = "H"
                        intPos = 430
                    Case 2
                        strAlarmType = "Low"
                        strAlarmTypeShort = "L"
                        intPos = 440
                    Case 3
                        strAlarmType = "Rate of change High"
                        strAlarmTypeShort = "rH"
                        intPos = 450
                    Case 4
                        strAlarmType = "Rate of change Low"
                        strAlarmTypeShort = "rL"
                        intPos = 460
                    Case 5
                        strAlarmType = "Delay High"
                        strAlarmTypeShort = "tH"
                        intPos = 470
                    Case 6
                        strAlarmType = "Delay Low"
                        strAlarmTypeShort = "tL"
                        intPos = 480
                    Case 7
                        strAlarmType = "Difference High"
                        strAlarmTypeShort = "dH"
                        intPos = 490
                    Case 8
                        strAlarmType = "Difference Low"
                        strAlarmTypeShort = "dL"
                        intPos = 500
                    Case Else
                        strAlarmType = "UNKNOWN:" & alarmType.ToString
                        strAlarmTypeShort = "?:" & alarmType.ToString
                        intPos = 510
                End Select

                intPos = 520
                clsAlarmList.sAlarmType = strAlarmType

                intPos = 530
                clsAlarmList.sAlarmTypeShort = strAlarmTypeShort


                intPos = 540
                ' Uses the same status mapping as GXGetAlarmInfo: 0, 1 and 2 map to ON, OFF and
                ' ACK, and anything else maps to UNKNOWN with the code.
                Select Case alarmStatus
                    Case 0
                        strAlarmStatus = "ON"
                        intPos = 550
                    Case 1
                        strAlarmStatus = "OFF"
                        intPos = 560
                    Case 2
                        strAlarmStatus = "ACK"
                        intPos = 570
                    Case Else
                        strAlarmStatus = "UNKNOWN:" & alarmStatus.ToString
                        intPos = 580
                End Select

                intPos = 590
                clsAlarmList.sAlarmAction = strAlarmStatus


                intPos = 600
                ' Str puts a leading space before a non-negative number, so Right(..., 1) is its
                ' last digit. For example, i = 15 gives " 15" and then "5". With bDemoVersion set,
                ' every index ending in 0 or 5 is masked, which is two in every ten alarms.
                If bDemoVersion And (Right(Str(i), 1) = "0" Or Right(Str(i), 1) = "5") Then
                    intPos = 610
                    ' Only text fields are masked. Serial, channel number, level, start scan, the
                    ' time-in-seconds values and sAlarmStartTimeWithMsec keep their real values.
                    clsAlarmList.sAlarmAction = "DEMO"
                    intPos = 620
                    clsAlarmList.sAlarmChannelName = "DEMO"
                    intPos = 630
                    clsAlarmList.sAlarmEndDate = "DEMO"
                    intPos = 640
                    clsAlarmList.sAlarmEndTime = "DEMO"
                    intPos = 650
                    clsAlarmList.sAlarmStartDate = "DEMO"
                    intPos = 660
                    clsAlarmList.sAlarmStartTime = "DEMO"
                    intPos = 670
                    clsAlarmList.sAlarmType = "DEMO"
                    intPos = 680
                    clsAlarmList.sAlarmTypeShort = "DEMO"
                    intPos = 690
                End If


                intPos = 700
                listAlarmvalues.Add(clsAlarmList)

                intPos = 710
            Next i

            intPos = 740
        Catch ex As Exception
            intPos = 750
            ' An exception ends the loop, and entries already added stay in the list that is
            ' returned.
            strTemp.Append("Error line: " & Err.Erl).AppendLine()
            intPos = 760
            strTemp.Append(ex.ToString).AppendLine()
            intPos = 770
            clsLog.Eventlog(strTemp, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

            intPos = 780
        Finally
        End Try

        intPos = 720
        ' Closes only a handle this method opened itself.
        If lhandle = 0 Then
            DllGXFileAccess.DllGXFACloseFile(iFile)
        End If

        intPos = 730
        ' Assigned after the close, so the caller gets the list whether or not an exception was
        ' logged.
        GXGetAlarmInfoEx = listAlarmvalues

    End Function

    ''' <summary>
    ''' Reads the message numbered EventNo into the ByRef outputs. No count check is made here, and
    ''' the number goes straight to DllGXFAGetMessageInfo.
    ''' </summary>
    Friend Sub GXGetEventInfo(ByVal lhandle As Integer, ByVal sFileName As String, ByVal EventNo As Integer,
                              ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, ByRef sEventStr As String, ByRef sEventUser As String, ByRef sEventActDate As String, ByRef sEventActTime As String, ByRef sEventActDataType As String, Optional ByRef lEventMsgSerial As Integer = 0)


        Dim iFile As Integer

        Dim strTemp As New Text.StringBuilder

        Dim intPos As Integer = 10

        intPos = 20
        strTemp.Append("DLLGXFileAccessFkt.GXGetEventInfo").AppendLine()
        intPos = 30
        strTemp.Append(sFileName).AppendLine()

        intPos = 40
        intPos = 50

        Try

            intPos = 60
            iFile = lhandle

            intPos = 70
            If lhandle = 0 Then
                dy_iErrStatus = DllGXFileAccess.DllGXFAOpenFile(sFileName, iFile)
            End If

            intPos = 80
            ' This call supplies both the data time and the action time that are converted below.
            dy_iErrStatus = DllGXFileAccess.DllGXFAGetMessageInfo(iFile, EventNo, msgNo, msgSerial, dataIndex, action, msgGroupID, actTimeSec, actTimeMsec, dataTimeSec, dataTimeMsec, messageUser, message, 0)

            intPos = 90
            lEventMsgSerial = msgSerial

            intPos = 100
            lEventScanNo = dataIndex

            intPos = 110
            ' msgNo is zero-based and is returned one-based, so 0 becomes 1.
            lEventMessageNo = msgNo + 1

            intPos = 120
            ' Keeps only the listed characters of the message and trims the result.
            sEventStr = Trim(fkt_StrFilter(message, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))

            intPos = 130
            ' Cleans the user name the same way as the message text.
            sEventUser = Trim(fkt_StrFilter(messageUser, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))

            intPos = 140
            ' The raw action code is returned in addition to its text form below.
            lEventUserInfo = action

            intPos = 150
            ' Codes 0 and 1 both map to "Key entry", and any code outside 0 to 4 gives "unknown".
            Select Case action
                Case 0
                    sEventDataType = "Key entry"
                    intPos = 160
                Case 1
                    sEventDataType = "Key entry"
                    intPos = 170
                Case 2
                    sEventDataType = "Remote entry"
                    intPos = 180
                Case 3
                    sEventDataType = "Communication entry"
                    intPos = 190
                Case 4
                    sEventDataType = "Event entry"
                    intPos = 200
                Case Else
                    sEventDataType = "unknown"
                    intPos = 210
            End Select
            ' The action data type is the same text, taken from the same action code.
            sEventActDataType = sEventDataType

            intPos = 220
            ' These times go through DisplayTimeDXA from DllDXADVFileAccess rather than the GX
            ' conversion and take no dstFlag or time zone, so this method needs no common-info
            ' call. dataTimeSec gives the event date and time.
            DllDXADVFileAccess.DisplayTimeDXA(dataTimeSec.low, dataTimeMsec, "", sEventDate, sEventTime, "", "")

            intPos = 240
            ' The action time fills the separate act date and act time outputs.
            DllDXADVFileAccess.DisplayTimeDXA(actTimeSec.low, actTimeMsec, "", sEventActDate, sEventActTime, "", "")


            intPos = 260
        Catch ex As Exception
            intPos = 270
            strTemp.Append("Error line: " & Err.Erl).AppendLine()
            intPos = 280
            strTemp.Append(ex.ToString).AppendLine()
            intPos = 290
            ' The exception is logged and not passed on, so outputs after the failing step keep
            ' the caller's values.
            clsLog.Eventlog(strTemp, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

            intPos = 300
        Finally
        End Try

        intPos = 310

        ' Closes only a handle this method opened, leaving a caller's handle open.
        If lhandle = 0 Then
            DllGXFileAccess.DllGXFACloseFile(iFile)
        End If

    End Sub

End Module
