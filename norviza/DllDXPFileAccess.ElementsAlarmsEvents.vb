' Reads recorder data files through the DllDXP library and turns their header, group, batch, alarm
' and message records into strings. Each of the three procedures works either on a handle the
' caller already holds (lHandle nonzero) or, when lHandle is 0, opens sFileName itself and closes
' it again, also from its Catch block after a failure. They read and write shared module-level
' fields such as lError, fileType, timeChange and the string buffers, so two calls running at once
' would overwrite each other's values. The alarm and event readers call DllDXPgetCnctInfo before
' converting times, because that call sets timeChange, which
' DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime takes. Failures are logged with the
' numeric step label from Err().Erl and are not rethrown.
Partial Module DllDXPFileAccess
#Region "File functions"
    ''' <summary>
    ''' Builds the label table for one file. Basic info gives the comment (ti_F), connection info
    ''' the start time, the model and serial give ti_R and ti_S, and group indexes 0 to 5 give ti_1
    ''' to ti_6. Batch info gives the lot and comment fields, but only when batFlag &gt; 0: batNo 7
    ''' gives ti_L "7", ti_LL "07", ti_LLL "007" and ti_LLLL "0007", and with no batch these become
    ''' "", "00", "000" and "0000". strbatComment is cleared before each comment read so that an
    ''' empty comment does not inherit the previous one.
    ''' </summary>
    Friend Function DXPGetFileElements(ByVal lHandle As Integer, ByVal sFileName As String) As Array
        ' Holds two columns per row, the label name in column 0 and its text in column 1. The
        ' normal path gives 56 rows and the error path only ti_O and ti_B. ti_O, ti_C and ti_7 to
        ' ti_36 are not assigned in this function, so they carry whatever the module fields
        ' already hold. On the error path ti_B may likewise come from this call or from an earlier
        ' one.
        Dim ti_Labels(,) As String
        ' Only the last two digits of the year are kept in ti_YY, and ti_YYYY rebuilds the century
        ' from them: 70 to 99 become 19xx and 00 to 69 become 20xx. So 2023 gives "23" and "2023",
        ' and 1998 gives "98" and "1998", but 2071 would come back as "1971".
        Dim TmpYear As Integer
        Dim TmpMonth As Integer
        ' DllDXPtoDateTime fills TmpMonth with the month, TmpDay with the day and TmpHour with the
        ' hour, as their later use in ti_MM, ti_DD and ti_HH shows.
        Dim TmpDay As Integer
        Dim TmpHour As Integer
        ' TmpMinute and TmpSecond end in ti__mm and ti_SS, padded to two digits by the "00"
        ' format, so 5 becomes "05".
        Dim TmpMinute As Integer
        Dim TmpSecond As Integer
10:
20:
        ' The numeric labels give Err().Erl a step to report in the event log. Only the open is
        ' tested: a file that cannot be opened ends in the Catch. The later calls' lError is not
        ' tested, so a call that fails without throwing leaves its fields empty or holding earlier
        ' values.
        Try
30:         Call DllDXFileAccess.sub_clearFormatTags()

40:         handle = lHandle

50:         If lHandle = 0 Then
60:             lError = DllDXPopenReadFile(sFileName, fileType, handle)
70:             If lError <> DllDXP_FRet_noError Then Throw New System.IO.IOException("DllDXPopenReadFile: " & CStr(lError))
            End If

80:         lError = DllDXPgetBasicInfo(handle, strSerialNo.Value, strHostName.Value, measChNum, mathChNum, _
                                    validNum, preLastNo, thisLastNo, localLastNo, convertFlag, strComment.Value, _
                                   timeChange, startFactor, endFactor, tagFlag, sampleRate, sampleRate125ms, _
                               triggerNo, triggerTime, triggerTime125ms, alarmLevels, alarmNum, messageNum, _
                                  batFlag, userFlag, tmPVEventNum, ctrlModeNum, groupNum, chNumInGrp, loopNum, _
                                          logDigit, circleTime, circleTime125ms, strModelName.Value, crcStatus, totalNum, fdMode)

90:         ti_F = Trim(DllDXFileAccess.fkt_StrFilter(strComment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True))

100:        lError = DllDXPgetCnctInfo(handle, strSerialNo.Value, startDataNo, endDataNo, startDataTime, startDataTime125ms, _
                                           endDataTime, endDataTime125ms, fileType, timeChange, startFactor, _
                                           endFactor, batSerial, dataSaveAbuNo, dataSaveRelaNo, convertFlag, _
                                             saveType)

110:        ti_R = DllDXFileAccess.fkt_StrFilter(strModelName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

120:        ti_S = Trim(DllDXFileAccess.fkt_StrFilter(strSerialNo.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True))

130:        lError = DllDXPgetGroupInfo(handle, 0, groupName.Value, chnum)

140:        ti_1 = DllDXFileAccess.fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)

150:        lError = DllDXPgetGroupInfo(handle, 1, groupName.Value, chnum)

160:        ti_2 = DllDXFileAccess.fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)

170:        lError = DllDXPgetGroupInfo(handle, 2, groupName.Value, chnum)

180:        ti_3 = DllDXFileAccess.fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)

190:        lError = DllDXPgetGroupInfo(handle, 3, groupName.Value, chnum)

200:        ti_4 = DllDXFileAccess.fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)

210:        lError = DllDXPgetGroupInfo(handle, 4, groupName.Value, chnum)

220:        ti_5 = DllDXFileAccess.fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)

230:        lError = DllDXPgetGroupInfo(handle, 5, groupName.Value, chnum)

240:        ti_6 = DllDXFileAccess.fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)

250:
260:
270:
280:
290:
300:
310:        Call DllDXPtoDateTime(startDataTime, TmpYear, TmpMonth, TmpDay, TmpHour, TmpMinute, TmpSecond)

320:        ti_DD = TmpDay.ToString("00")

330:        ti_MM = TmpMonth.ToString("00")

340:        ti_YY = Right(TmpYear.ToString("00"), 2)

350:        ti_HH = TmpHour.ToString("00")

360:        ti__mm = TmpMinute.ToString("00")

370:        ti_SS = TmpSecond.ToString("00")

380:        ti_YYYY = IIf(Val(ti_YY) >= 70, "19" & ti_YY, "20" & ti_YY)

390:        lError = DllDXPgetBatchInfo(handle, startFlag, strStartUser.Value, endFlag, strEndUser.Value, _
                                                batFlag, strLevel1.Value, strLevel2.Value, strLevel3.Value, _
                                           strBatName.Value, batNo, commentNum)

400:        If batFlag > 0 Then
410:            ti_B = DllDXFileAccess.fkt_StrFilter(strBatName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)

420:            ti_L = Trim(Str(batNo))

430:            ti_LL = batNo.ToString("00")

440:            ti_LLL = batNo.ToString("000")

450:            ti_LLLL = batNo.ToString("0000")

460:            strbatComment.Value = ""

470:            lError = DllDXPgetBatchComment(handle, 0, strUser.Value, timeComment, _
                                                     timeComment125ms, strbatComment.Value)

480:            ti_C1 = Trim(DllDXFileAccess.fkt_StrFilter(strbatComment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))

490:            strbatComment.Value = ""

500:            lError = DllDXPgetBatchComment(handle, 1, strUser.Value, timeComment, _
                                                     timeComment125ms, strbatComment.Value)

510:            ti_C2 = Trim(DllDXFileAccess.fkt_StrFilter(strbatComment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))

520:            strbatComment.Value = ""

530:            lError = DllDXPgetBatchComment(handle, 2, strUser.Value, timeComment, _
                                                     timeComment125ms, strbatComment.Value)

540:            ti_C3 = Trim(DllDXFileAccess.fkt_StrFilter(strbatComment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))

550:
            Else
560:            ti_B = ""

570:            ti_L = ""

580:            ti_LL = "00"

590:            ti_LLL = "000"

600:            ti_LLLL = "0000"

610:            ti_C1 = ""

620:            ti_C2 = ""

630:            ti_C3 = ""

640:
            End If

650:        If lHandle = 0 Then
                ' The file is closed only when this function opened it; a handle passed in by the
                ' caller stays open. The close can come before the table is built because that
                ' step only reads module fields. Unlike the alarm and event readers, this function
                ' works through the module field handle, so after it returns that field still
                ' holds the last handle value.
                Call DllDXPcloseReadFile(handle)
            End If

660:        ti_Labels = New String(,) {{"ti_O", ti_O}, _
                                       {"ti_B", ti_B}, _
                                       {"ti_C", ti_C}, _
                                       {"ti_C1", ti_C1}, _
                                       {"ti_C2", ti_C2}, _
                                       {"ti_C3", ti_C3}, _
                                       {"ti_L", ti_L}, _
                                       {"ti_LL", ti_LL}, _
                                       {"ti_LLL", ti_LLL}, _
                                       {"ti_LLLL", ti_LLLL}, _
                                       {"ti_F", ti_F}, _
                                       {"ti_DD", ti_DD}, _
                                       {"ti_MM", ti_MM}, _
                                       {"ti_YY", ti_YY}, _
                                       {"ti_YYYY", ti_YYYY}, _
                                       {"ti_HH", ti_HH}, _
                                       {"ti__mm", ti__mm}, _
                                       {"ti_SS", ti_SS}, _
                                       {"ti_S", ti_S}, _
                                       {"ti_1", ti_1}, _
                                       {"ti_2", ti_2}, _
                                       {"ti_3", ti_3}, _
                                       {"ti_4", ti_4}, _
                                       {"ti_5", ti_5}, _
                                       {"ti_6", ti_6}, _
                                       {"ti_7", ti_7}, _
                                       {"ti_8", ti_8}, _
                                       {"ti_9", ti_9}, _
                                       {"ti_10", ti_10}, _
                                       {"ti_11", ti_11}, _
                                       {"ti_12", ti_12}, _
                                       {"ti_13", ti_13}, _
                                       {"ti_14", ti_14}, _
                                       {"ti_15", ti_15}, _
                                       {"ti_16", ti_16}, _
                                       {"ti_17", ti_17}, _
                                       {"ti_18", ti_18}, _
                                       {"ti_19", ti_19}, _
                                       {"ti_20", ti_20}, _
                                       {"ti_21", ti_21}, _
                                       {"ti_22", ti_22}, _
                                       {"ti_23", ti_23}, _
                                       {"ti_24", ti_24}, _
                                       {"ti_25", ti_25}, _
                                       {"ti_26", ti_26}, _
                                       {"ti_27", ti_27}, _
                                       {"ti_28", ti_28}, _
                                       {"ti_29", ti_29}, _
                                       {"ti_30", ti_30}, _
                                       {"ti_31", ti_31}, _
                                       {"ti_32", ti_32}, _
                                       {"ti_33", ti_33}, _
                                       {"ti_34", ti_34}, _
                                       {"ti_35", ti_35}, _
                                       {"ti_36", ti_36}, _
                                       {"ti_R", ti_R}}

670:
        Catch ex As Exception
680:        dy_sErrorMessage = "Error line: " & Err().Erl
690:        Call clsLog.Eventlog("AdvRptExcelV2.DllDXPFileAccess.DXPGetFileElements", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            ' After a failure the file is closed only if this function opened it, and handle <> 0
            ' skips the close when no handle was obtained.
            If lHandle = 0 And handle <> 0 Then
                Call DllDXPcloseReadFile(handle)
            End If

700:        ti_Labels = New String(,) {{"ti_O", ti_O}, _
                                       {"ti_B", ti_B}}
710:
        End Try

720:    DXPGetFileElements = ti_Labels
    End Function
    ''' <summary>
    ''' Reads alarm number alarmNo and returns its fields through the ByRef parameters. Channel and
    ''' level come back one-based, so chIndex 0 gives channel 1, and negative data numbers are
    ''' clamped to 0. Each of the start, end and acknowledge times is converted from seconds plus a
    ''' count of 125 ms steps, with the steps multiplied by 125, so 3 steps pass 375. On failure the
    ''' parameters keep whatever was written before the exception, so the type strings, which are
    ''' set last, may be stale.
    ''' </summary>
    Friend Sub DXPGetAlarmInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef lAlarmEndNo As Integer, ByRef sAlarmEndDate As String, ByRef sAlarmEndTime As String, ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef lAlarmAckNo As Integer, ByRef sAlarmAckDate As String, ByRef sAlarmAckTime As String, ByRef lAlarmAckUserFlag As Integer, ByRef sAlarmAckUser As String)

        ' A local copy of the handle, so this routine leaves the module field handle untouched.
        Dim tmpHandle As Integer
        ' TmpDate and strDate1 to strTime3 only take converter outputs that the caller does not
        ' receive.
        Dim TmpDate As Date
        Dim strDate1 As String
        Dim strTime1 As String
        Dim strDate2 As String
        Dim strTime2 As String
        Dim strDate3 As String
        Dim strTime3 As String
10:
        Try
20:
30:
40:         tmpHandle = lHandle

50:         If lHandle = 0 Then
60:             lError = DllDXPopenReadFile(sFileName, fileType, tmpHandle)
70:             If lError <> DllDXP_FRet_noError Then Throw New System.IO.IOException("DllDXPopenReadFile: " & CStr(lError))
            End If
            ' Called for its timeChange output, which all three time conversions below take. Its
            ' lError is overwritten by the next call without being checked.
            lError = DllDXPgetCnctInfo(tmpHandle, strSerialNo.Value, startDataNo, endDataNo, startDataTime, startDataTime125ms, _
                                               endDataTime, endDataTime125ms, fileType, timeChange, startFactor, _
                                               endFactor, batSerial, dataSaveAbuNo, dataSaveRelaNo, convertFlag, _
                                               saveType)

80:         lError = DllDXPgetAlarmInfo(tmpHandle, alarmNo, chIndex, Level, alrmtype, startNo, startTime, startTime125ms, endNo, _
                                               endTime, endTime125ms, ackEffect, ackDataNo, ackName.Value, ackUserFlag, ackTime, ackTime125ms)

90:         If lHandle = 0 Then
                ' The file is closed as soon as the alarm record is read, because every later step
                ' works on values already copied into module fields.
                Call DllDXPcloseReadFile(tmpHandle)
                ' Resetting tmpHandle makes the Catch skip a second close if a later conversion
                ' throws.
                tmpHandle = 0
            End If
100:        lAlarmChannelNo = chIndex + 1

110:        lAlarmLevel = Level + 1

120:        lAlarmStartNo = IIf(startNo < 0, 0, startNo)

130:
140:
150:        Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(startTime, startTime125ms * 125, TmpDate, 0, timeChange, sAlarmStartDate, sAlarmStartTime, _
                                            strDate1, strTime1, "", 0)

200:        lAlarmEndNo = IIf(endNo < 0, 0, endNo)

210:
220:        Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(endTime, endTime125ms * 125, TmpDate, 0, timeChange, sAlarmEndDate, sAlarmEndTime, _
                                            strDate2, strTime2, "", 0)

270:        lAlarmAckNo = IIf(ackDataNo < 0, 0, ackDataNo)

280:
290:        Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(ackTime, ackTime125ms * 125, TmpDate, 0, timeChange, sAlarmAckDate, sAlarmAckTime, _
                                            strDate3, strTime3, "", 0)

340:        sAlarmAckUser = DllDXFileAccess.fkt_StrFilter(ackName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

350:
360:        Select Case alrmtype
                ' Maps the library's alarm type constant to a long description and a short code.
                Case DllDXP_FData_alarmOff
                    sAlarmType = "OFF"
                    sAlarmTypeShort = "OFF"
370:
                Case DllDXP_FData_alarmHigh
                    sAlarmType = "Absolute value High"
                    sAlarmTypeShort = "H"
380:
                Case DllDXP_FData_alarmLow
                    sAlarmType = "Absolute value Low"
                    sAlarmTypeShort = "L"
390:
                Case DllDXP_FData_alarmDeltaHigh
                    sAlarmType = "Difference High"
                    sAlarmTypeShort = "dH"
400:
                Case DllDXP_FData_alarmDeltaLow
                    sAlarmType = "Difference Low"
                    sAlarmTypeShort = "dL"
410:
                Case DllDXP_FData_alarmRateHigh
                    sAlarmType = "Rate of change High"
                    sAlarmTypeShort = "rH"
420:
                Case DllDXP_FData_alarmRateLow
                    sAlarmType = "Rate of change Low"
                    sAlarmTypeShort = "rL"
430:
                Case DllDXP_FData_alarmDelayHigh
                    sAlarmType = "Delay High"
                    sAlarmTypeShort = "tH"
440:
                Case DllDXP_FData_alarmDelayLow
                    sAlarmType = "Delay Low"
                    sAlarmTypeShort = "tL"
450:
                ' An unknown type blanks only sAlarmType; sAlarmTypeShort keeps the value the
                ' caller passed in.
                Case Else
                    sAlarmType = ""
460:
            End Select

470:
        Catch ex As Exception
480:        dy_sErrorMessage = "Error line: " & Err().Erl
490:        Call clsLog.Eventlog("AdvRptExcelV2.DllDXPFileAccess.DXPGetAlarmInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            ' Closes only a file opened here and not yet closed, since tmpHandle is 0 once the
            ' normal close has run.
            If lHandle = 0 And tmpHandle <> 0 Then
                Call DllDXPcloseReadFile(tmpHandle)
            End If
500:
        End Try

    End Sub
    ''' <summary>
    ''' Reads message number EventNo and returns its data number, time, one-based message number
    ''' (msgNo 0 gives 1), text, user and entry type. strMessage and strUserName are cleared first,
    ''' so a record without text or user yields empty strings and not the previous event's values.
    ''' The raw inputType goes to lEventUserInfo and its description to sEventDataType. The date
    ''' comes from the same converter output position as the alarm start date. The time comes from
    ''' the position that DXPGetAlarmInfo discards into strTime1.
    ''' </summary>
    Friend Sub DXPGetEventInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, ByRef sEventStr As String, ByRef sEventUser As String)
        ' A copy of inputType, used only to choose the description.
        Dim caseIndex As Integer
        Dim tmpHandle As Integer

        Dim strDate As String
        Dim strTime As String
        ' CDateTmp, strDate and strTime take converter outputs that are not returned.
        Dim CDateTmp As Date
10:
        Try
20:
30:
40:         tmpHandle = lHandle

50:         If lHandle = 0 Then
60:             lError = DllDXPopenReadFile(sFileName, fileType, tmpHandle)
70:             If lError <> DllDXP_FRet_noError Then Throw New System.IO.IOException("DllDXPopenReadFile: " & CStr(lError))
            End If

            ' Sets timeChange for the message time conversion further down; like the other library
            ' calls here, its lError is not checked.
            lError = DllDXPgetCnctInfo(tmpHandle, strSerialNo.Value, startDataNo, endDataNo, startDataTime, startDataTime125ms, _
                                               endDataTime, endDataTime125ms, fileType, timeChange, startFactor, _
                                               endFactor, batSerial, dataSaveAbuNo, dataSaveRelaNo, convertFlag, _
                                               saveType)

80:         strMessage.Value = ""

90:         strUserName.Value = ""

100:        lError = DllDXPgetMessageInfo(tmpHandle, EventNo, dataNo, messageTime, messageTime125ms, strMessage.Value, _
                                                 msgGrpNo, msgNo, inputType, strUserName.Value)

110:        lEventScanNo = dataNo

120:        lEventMessageNo = msgNo + 1

130:        sEventStr = Trim(DllDXFileAccess.fkt_StrFilter(strMessage.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))

140:        sEventUser = Trim(DllDXFileAccess.fkt_StrFilter(strUserName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))

150:        lEventUserInfo = inputType

160:        caseIndex = inputType
            Select Case caseIndex
                ' Values 0 and 1 both map to "Key entry".
                Case 0
                    sEventDataType = "Key entry"
170:
                Case 1
                    sEventDataType = "Key entry"
180:
                Case 2
                    sEventDataType = "Remote entry"
190:
                Case 3
                    sEventDataType = "Communication entry"
200:
                Case 4
                    sEventDataType = "Event entry"
210:
                ' Any value outside 0 to 4, negatives included, gives "unknown", while
                ' lEventUserInfo still holds the raw value.
                Case Else
                    sEventDataType = "unknown"
220:
            End Select

230:
240:
250:        Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(messageTime, messageTime125ms * 125, CDateTmp, 0, timeChange, sEventDate, strTime, _
                                            strDate, sEventTime, "", 0)

300:        If lHandle = 0 Then
                ' The file is closed only after the time conversion, the last step; a
                ' caller-supplied handle stays open.
                Call DllDXPcloseReadFile(tmpHandle)
            End If
310:
        Catch ex As Exception
320:        dy_sErrorMessage = "Error line: " & Err().Erl
330:        Call clsLog.Eventlog("AdvRptExcelV2.DllDXPFileAccess.DXPGetEventInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            ' Closes the file only when it was opened here and a handle was obtained.
            If lHandle = 0 And tmpHandle <> 0 Then
                Call DllDXPcloseReadFile(tmpHandle)
            End If
340:
        End Try
    End Sub
#End Region
End Module
