' Reads the header of a GX recorder file through the DllGXFileAccess calls and returns each value
' through ByRef parameters, translating numeric codes and recorder timestamps into display
' strings. GXGetInfo opens the file itself only when no handle is passed and then owns closing it.
' Each DLL call writes into shared fields of DllGXFileAccess, and GXGetInfo copies each value out
' right after its call. ConvertSmartDacRecorderTimeInSecToDateTime reads
' DllGXFileAccess.gxTimeZone directly, so DllGXFAGetCommonInfo must have run for the current file
' before any conversion. Both routines catch every exception and write an event log entry built
' from the context text collected so far.
Partial Module DllGXFileAccessFkt

    ''' <summary>
    '''  liest die File-Info Daten aus dem GX-File Kopf aus
    ''' </summary>
    Friend Sub GXGetInfo(ByVal lHandle As Integer, ByVal sFileName As String, _
                         ByRef lCRCStatus As Integer, _
                         ByRef sFileType As String, _
                         ByRef sDeviceType As String, _
                         ByRef sSerialNo As String, ByRef sFileMessage As String, _
                         ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer, ByRef lExtChannelCount As Integer, ByRef lValidDataCount As Integer, _
                         ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String, _
                         ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, _
                         ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String, _
                         ByRef sStartedBy As String, ByRef sStoppedBy As String, _
                         ByRef sStartingCond As String, ByRef sDividingCond As String, _
                         ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, _
                         ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer, _
                         ByRef sStartDate As String, ByRef sStartTimeMsec As String, _
                         Optional ByRef sStartTimeEasy As String = "", _
                         Optional ByRef sEndTimeEasy As String = "", _
                         Optional ByRef sEndDate As String = "", _
                         Optional ByRef sEndTimeMsec As String = "", _
                         Optional ByRef lStartSerial As Integer = 0, _
                         Optional ByRef lEndSerial As Integer = 0, _
                         Optional ByRef lTimeZone As Integer = 0, _
                         Optional ByRef lLogDigit As Integer = 0, _
                         Optional ByRef lImageNum As Integer = 0, _
                         Optional ByRef lDayLightSettingFlag As Integer = 0, _
                         Optional ByRef lLogNum As Integer = 0, _
                         Optional ByRef lSignatureNum As Integer = 0, _
                         Optional ByRef sProcessType As String = "", _
                         Optional ByRef sCalibrationMode As String = "OFF", _
                         Optional ByRef sTriggerTimeMsec As String = "")

        ' Collects context for the event log entry, starting with the method name and file name;
        ' it is written out only from the Catch block.
        Dim sErrorMessage As System.Text.StringBuilder
        ' Handle used for every DLL call: either the caller's lHandle or the one returned by
        ' DllGXFAOpenFile when lHandle is 0.
        Dim l_File As Integer
        ' Group index passed to DllGXFAGetGroupInfo, running from 0 to groupNum - 1.
        Dim iCh As Integer
        ' Receives the element count from DllGXFAGetChannelCalibInfo; only the valid flag beside
        ' it is inspected.
        Dim iElemenNum As Integer
        ' Nonzero when a measurement channel reports calibration info, which switches
        ' sCalibrationMode to "ON".
        Dim iValidFlag As Integer

10:     sErrorMessage = New System.Text.StringBuilder
20:     sErrorMessage.Append("DLLGXFileAccessFkt.GXGetInfo").AppendLine()
30:     sErrorMessage.Append(sFileName).AppendLine()
70:
40:
        ' Any exception below skips the remaining steps. Outputs assigned before the failure keep
        ' their new values, and the rest keep whatever the caller passed in.
        Try
            ' Low part of the trigger time in seconds, handed to the time conversion.
            Dim l_iTimeSec As Integer
            ' Millisecond part of the trigger time, which only affects the millisecond text.
            Dim l_iTimeMsec As Integer
            ' Shared target for the three time conversions; it is overwritten each time and never
            ' returned.
            Dim l_dDateTime As Date

50:         'file
            'open
            'get common info
            'close

            'open
            '********************************
60:
80:
90:         l_File = lHandle
100:
            ' A handle of 0 means the file is opened here, so it is closed again at the end and in
            ' the Catch. A caller's nonzero handle is used as is and left open.
            If lHandle = 0 Then
                ' The open status is not checked here; a failed open shows up as the error status
                ' of the DllGXFAGetCommonInfo call that follows.
                dy_iErrStatus = DllGXFileAccess.DllGXFAOpenFile(sFileName, l_File)
            End If
            '********************************

            'Get common info
            '********************************
110:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetCommonInfo(l_File, _
                                                                 DllGXFileAccess.modeCode, _
                                                                 DllGXFileAccess.fileHeader, _
                                                                 DllGXFileAccess.dataNum, _
                                                                 DllGXFileAccess.scanInterval, _
                                                                 DllGXFileAccess.dstFlag, _
                                                                 DllGXFileAccess.gxTimeZone, _
                                                                 DllGXFileAccess.logDigit, _
                                                                 DllGXFileAccess.crcStatus, _
                                                                 DllGXFileAccess.trigIdx, _
                                                                 DllGXFileAccess.trigTimeSec, _
                                                                 DllGXFileAccess.trigTimeMsec)
            ' A file that could not be opened gives an error here; the shared fields then still
            ' hold the previous file, so nothing is read and the Catch logs the status.
            If dy_iErrStatus <> 0 Then Throw New IO.IOException("DllGXFAGetCommonInfo returned " & CStr(dy_iErrStatus))

            'Valid dataNum
120:        lValidDataCount = DllGXFileAccess.dataNum

            'TimeZone
130:        sTimeCorrect = DllGXFileAccess.gxTimeZone.ToString

140:        lTimeZone = DllGXFileAccess.gxTimeZone

            'Log scale
150:        lLogDigit = DllGXFileAccess.logDigit

            'Daylight setting
290:        gl_lDayLightSettingFlag = DllGXFileAccess.dstFlag

300:        lDayLightSettingFlag = DllGXFileAccess.dstFlag

            'File type
160:        sDeviceType = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.modeCode, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

170:        sFileMessage = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.fileHeader, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

            '********************************

            'send CRC
180:        lCRCStatus = DllGXFileAccess.crcStatus

            'Trigger info
            '********************************
190:
            'calculate trigger time
200:        l_iTimeSec = DllGXFileAccess.trigTimeSec.low
            ' Only the low part of trigTimeSec is passed on as seconds, together with this
            ' millisecond value.
            l_iTimeMsec = DllGXFileAccess.trigTimeMsec

            ' Arguments map by position: sTriggerDate gets the date, sTriggerTimeMsec the time
            ' with milliseconds, sTriggerTime the time, and sTriggerDateTime date plus time. A
            ' trigger second value below 10 makes the conversion return early, so these strings
            ' keep the caller's values.
            ConvertSmartDacRecorderTimeInSecToDateTime(l_iTimeSec, _
                                                        l_iTimeMsec, _
                                                        l_dDateTime, _
                                                        DllGXFileAccess.dstFlag, _
                                                        DllGXFileAccess.gxTimeZone, _
                                                        sTriggerDate, _
                                                        sTriggerTimeMsec, _
                                                        sTriggerTime, _
                                                        sTriggerDateTime)

            '********************************

            'Sampling rate
            '********************************
240:
            ' scanInterval is split so its last three digits follow gl_sDecSeparator. 1500 gives
            ' "1" & separator & "500", 250 gives "0" & separator & "250" and 50 gives "0" &
            ' separator & "050".
            If DllGXFileAccess.scanInterval > 999 Then
250:            sSampleRate = Left(Trim(Str(DllGXFileAccess.scanInterval)), Len(Trim(Str(DllGXFileAccess.scanInterval))) - 3) & gl_sDecSeparator & Right(Trim(Str(DllGXFileAccess.scanInterval)), 3)
260:
            Else
270:            sSampleRate = "0" & gl_sDecSeparator & DllGXFileAccess.scanInterval.ToString("000")
280:
            End If
            '********************************

            'trigger number
310:        lTriggerNo = DllGXFileAccess.trigIdx

            'Connect info
            '********************************
320:
            'Serial No
330:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetConnectInfo(l_File, _
                                                                  DllGXFileAccess.fileSerial, _
                                                                  DllGXFileAccess.fileType, _
                                                                  DllGXFileAccess.guid(0), _
                                                                  DllGXFileAccess.fileguid(0), _
                                                                  DllGXFileAccess.hardwareID, _
                                                                  DllGXFileAccess.timeChangeFlag, _
                                                                  DllGXFileAccess.startSerial, _
                                                                  DllGXFileAccess.endSerial, _
                                                                  DllGXFileAccess.startTimeSec, _
                                                                  DllGXFileAccess.startTimeMsec, _
                                                                  DllGXFileAccess.endTimeSec, _
                                                                  DllGXFileAccess.endTimeMsec, _
                                                                  DllGXFileAccess.startFactor, _
                                                                  DllGXFileAccess.endFactor)
340:        sSerialNo = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.hardwareID, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

            'Time correct
350:        sTimeCorrect = DllGXFileAccess.timeChangeFlag

            'start serial number
360:        lStartSerial = DllGXFileAccess.startSerial.low

            'end serial number
370:        lEndSerial = DllGXFileAccess.endSerial.low

            'File type
380:
            ' fileType 1 becomes "Display File" and 2 becomes "Event File"; any other code is
            ' shown with its number, so 3 gives "?:3".
            Select Case DllGXFileAccess.fileType
                Case 1
                    sFileType = "Display File"
390:
                Case 2
                    sFileType = "Event File"
400:
                Case Else
                    sFileType = "?:" & DllGXFileAccess.fileType.ToString
410:
            End Select

            'Starting condition
420:
            ' startFactor codes 1 to 6 and 20 get fixed labels. Any other code becomes "UNKNOWN"
            ' without its number, so 7 and 0 read the same.
            Select Case DllGXFileAccess.startFactor
                Case 1
                    sStartingCond = "Manual"
430:
                Case 2
                    sStartingCond = "Auto"
440:
                Case 3
                    ' Code 3 reads as a restart here, while the same code for the dividing
                    ' condition reads "Black Out".
                    sStartingCond = "Restart after Black Out"
450:
                Case 4
                    sStartingCond = "TRIGGER"
460:
                Case 5
                    sStartingCond = "INSAMPLE"
461:
                Case 6
                    sStartingCond = "FPGA"
470:
                Case 20
                    sStartingCond = "RESERVED"
480:
                Case Else
                    sStartingCond = "UNKNOWN"
490:
            End Select

            'Dividing condition
500:
            ' Uses the same code table as the starting condition. The only difference is code 3,
            ' which reads "Black Out".
            Select Case DllGXFileAccess.endFactor
                Case 1
                    sDividingCond = "Manual"
510:
                Case 2
                    sDividingCond = "Auto"
520:
                Case 3
                    sDividingCond = "Black Out"
530:
                Case 4
                    sDividingCond = "TRIGGER"
540:
                Case 5
                    sDividingCond = "INSAMPLE"
541:
                Case 6
                    sDividingCond = "FPGA"
550:
                Case 20
                    sDividingCond = "RESERVED"
560:
                Case Else
                    sDividingCond = "UNKNOWN"
570:
            End Select

            'End user and start user name
            '********************************
580:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetUserActionInfo(l_File, _
                                                                     DllGXFileAccess.startAction, _
                                                                     DllGXFileAccess.stopAction, _
                                                                     DllGXFileAccess.startUser, _
                                                                     DllGXFileAccess.stopUser)

            'start user
590:        sStartUser = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.startUser, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

600:
            ' Action codes 1 to 9 map to bracketed labels. Unmatched codes keep their number, so
            ' 12 gives "[UNKNOWN-12]".
            Select Case DllGXFileAccess.startAction
                Case 1 '#define ACTION_INVALID 1 // action is invalid
                    sStartedBy = "[INVALID]"
610:
                Case 2 '#define ACTION_KEY_IN 2 // key-in user action
                    sStartedBy = "[KEY IN]"
620:
                Case 3 '#define ACTION_REMOTE 3 // remote user action
                    sStartedBy = "[REMOTE]"
630:
                Case 4 '#define ACTION_COMMUNICATION 4 // communication action
                    sStartedBy = "[COMMUNICATION]"
640:
                Case 5 '#define ACTION_EVENT 5 // event action
                    sStartedBy = "[EVENT]"
650:
                Case 6 '#define ACTION_SYSTEM_IN 6 // system action
                    sStartedBy = "[SYSTEM IN]"
660:
                Case 7 '#define ACTION_SERIAL_IN 7 // IO unit action
                    sStartedBy = "[SERIAL IN]"
670:
                Case 8 '#define ACTION_VALID_USER_KEY_IN 8 // valid user IO action
                    sStartedBy = "[VALID USER KEY IN]"
680:
                Case 9 '#define ACTION_EXTERNAL_IO 9 // external I/O action
                    sStartedBy = "[EXTERNAL]"
683:
                Case Else
                    sStartedBy = "[UNKNOWN-" & CStr(DllGXFileAccess.startAction) & "]"
700:
            End Select

710:        sStopUser = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.stopUser, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

720:
            ' Same action table as for the start action, applied to the stop action.
            Select Case DllGXFileAccess.stopAction
                Case 1 '#define ACTION_INVALID 1 // action is invalid
                    sStoppedBy = "[INVALID]"
730:
                Case 2 '#define ACTION_KEY_IN 2 // key-in user action
                    sStoppedBy = "[KEY IN]"
740:
                Case 3 '#define ACTION_REMOTE 3 // remote user action
                    sStoppedBy = "[REMOTE]"
750:
                Case 4 '#define ACTION_COMMUNICATION 4 // communication action
                    sStoppedBy = "[COMMUNICATION]"
760:
                Case 5 '#define ACTION_EVENT 5 // event action
                    sStoppedBy = "[EVENT]"
770:
                Case 6 '#define ACTION_SYSTEM_IN 6 // system action
                    sStoppedBy = "[SYSTEM IN]"
780:
                Case 7 '#define ACTION_SERIAL_IN 7 // IO unit action
                    sStoppedBy = "[SERIAL IN]"
790:
                Case 8 '#define ACTION_VALID_USER_KEY_IN 8 // valid user IO action
                    sStoppedBy = "[VALID USER KEY IN]"
800:
                Case 9 '#define ACTION_EXTERNAL_IO 9 // external I/O action
                    sStoppedBy = "[EXTERNAL]"
803:
                Case Else
                    sStoppedBy = "[UNKNOWN-" & CStr(DllGXFileAccess.stopAction) & "]"
820:
            End Select

            'Start time
            '********************************
            If DllGXFileAccess.startTimeSec.low > 0 Then
                'calculate start time
830:            ConvertSmartDacRecorderTimeInSecToDateTime(DllGXFileAccess.startTimeSec.low, _
                                            DllGXFileAccess.startTimeMsec, _
                                            l_dDateTime, _
                                            DllGXFileAccess.dstFlag, _
                                            DllGXFileAccess.gxTimeZone, _
                                            sStartDate, _
                                            sStartTimeMsec, _
                                            sStartTimeEasy, _
                                            sStartTime)

            End If
            '********************************

            'End time
            '********************************
            If DllGXFileAccess.endTimeSec.low > 0 Then
                'calculate end time
880:            ConvertSmartDacRecorderTimeInSecToDateTime(DllGXFileAccess.endTimeSec.low, _
                                    DllGXFileAccess.endTimeMsec, _
                                    l_dDateTime, _
                                    DllGXFileAccess.dstFlag, _
                                    DllGXFileAccess.gxTimeZone, _
                                    sEndDate, _
                                    sEndTimeMsec, _
                                    sEndTimeEasy, _
                                    sEndTime)

            End If
            '********************************

            'alarm number
930:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetAlarmNum(l_File, _
                                                               DllGXFileAccess.alarmNum)
940:        lAlarmNum = DllGXFileAccess.alarmNum

            'image number
950:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetImageNum(l_File, _
                                                                 DllGXFileAccess.imageNum)

960:        lImageNum = DllGXFileAccess.imageNum

            'group number
            '********************************
970:        sGroupName = ""
980:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetGroupNum(l_File, _
                                                               DllGXFileAccess.groupNum)

990:
            ' Runs groupNum times, so a count of 0 leaves sGroupName empty. Each valid group
            ' appends its filtered name, its channel count in brackets and two spaces: "Temp" with
            ' 4 channels and "Press" with 2 give "Temp [4]  Press [2]  ". Trim removes the leading
            ' space that Str puts before a positive number.
            For iCh = 0 To DllGXFileAccess.groupNum - 1
1000:           dy_iErrStatus = DllGXFileAccess.DllGXFAGetGroupInfo(l_File, _
                                                                    iCh, _
                                                                    DllGXFileAccess.grpValidFlag, _
                                                                    DllGXFileAccess.grpNo, _
                                                                    DllGXFileAccess.chNumInGrp, _
                                                                    DllGXFileAccess.groupName)
1010:
                ' grpValidFlag is used as a Boolean, so any nonzero value counts as valid. Invalid
                ' groups are skipped and add nothing to the name list.
                If DllGXFileAccess.grpValidFlag Then
1020:               sGroupName = sGroupName & DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True) & " [" & Trim(Str(DllGXFileAccess.chNumInGrp)) & "]  "
1030:
                End If
1040:
            Next
            '********************************

            'message number
            '********************************
1050:       dy_iErrStatus = DllGXFileAccess.DllGXFAGetMessageNum(l_File, _
                                                                 DllGXFileAccess.messageNum)
1060:       lEventNum = DllGXFileAccess.messageNum
            '********************************


            ' measurment math external
            '********************************
1070:       dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelNumInfo(l_File, _
                                                                     DllGXFileAccess.measNum, _
                                                                     DllGXFileAccess.mathNum, _
                                                                     DllGXFileAccess.commNum)
1080:       lMeasChannelCount = DllGXFileAccess.measNum

1090:       lMathChannelCount = DllGXFileAccess.mathNum

1100:       lExtChannelCount = DllGXFileAccess.commNum
            '********************************


            'log number
            '********************************
1110:       dy_iErrStatus = DllGXFileAccess.DllGXFAGetLogNum(l_File, _
                                                             DllGXFileAccess.messageNum)
1120:       lLogNum = DllGXFileAccess.messageNum
            '********************************

            'signatures
1130:       dy_iErrStatus = DllGXFileAccess.DllGXFAGetSignatureNum(l_File, _
                                          DllGXFileAccess.messageNum)
1140:       lSignatureNum = DllGXFileAccess.messageNum

            'typ process
            '********************************
1150:       dy_iErrStatus = DllGXFileAccess.DllGXFAGetProcessType(l_File, _
                                                               DllGXFileAccess.messageNum)
1160:
            ' messageNum is also the receiver for the log count, signature count and process type,
            ' so each value is copied out right after its own call. Here 0, 1 and 2 map to labels.
            ' Any other code leaves sProcessType at the caller's value, which is "" when the
            ' argument is omitted.
            Select Case DllGXFileAccess.messageNum
                Case 0
                    sProcessType = "NONE"
1170:
                Case 1
                    sProcessType = "BATCH"
1180:
                Case 2
                    sProcessType = "CONTINUOS"
1190:
            End Select

            'calibration mode
            '********************************
1200:
1210:       sCalibrationMode = "OFF"
1220:
            ' Runs over the measurement channel count from DllGXFAGetChannelNumInfo, so it must
            ' come after that call. With no measurement channels sCalibrationMode stays "OFF".
            For i = 0 To lMeasChannelCount - 1
1230:           DllGXFileAccess.DllGXFAGetChannelCalibInfo(l_File, _
                                                           i, _
                                                           iValidFlag, _
                                                           iElemenNum)

1240:
                ' Any nonzero flag sets "ON". The loop does not exit early, so every channel is
                ' still queried after the first match.
                If iValidFlag Then
1250:               sCalibrationMode = "ON"
1260:
                End If
1270:
            Next
            '********************************

            'close file
1280:       If lHandle = 0 Then DllGXFileAccess.DllGXFACloseFile(l_File)

1290:
        Catch ex As Exception
            ' Closes the file only if it was opened here, so a caller's handle stays open even
            ' after an error.
            If lHandle = 0 Then DllGXFileAccess.DllGXFACloseFile(l_File)
1300:       sErrorMessage.Append("Error line: " & Err.Erl).AppendLine()
1310:       sErrorMessage.Append(ex.ToString).AppendLine()
1320:       clsLog.Eventlog(sErrorMessage, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1330:
        End Try

    End Sub

    ''' <summary>
    ''' Konvertiert die GX-Dateizeit in DateTime
    ''' </summary>
    ''' <param name="iGX_TimeSec_IN">GX_Datei Zeit in Unix time</param>
    ''' <param name="iGX_TimeMsec_IN">Unix Msec</param>
    ''' <param name="dFinal_DateTime">converted DateTime aus iTimeSec_IN</param>
    ''' <param name="sDate">GX-Zeit: 14.1.2011</param>
    ''' <param name="sTimeHHMMSSMM">GX-Zeit: 10.45.45.999</param>
    ''' <param name="sDateTimeHHMMSS">GX-Zeit: 14.1.2011 10.45.45</param>
    ''' <param name="iDateTimeToUnixTimestamp">Unix Zeit aus dFinal_DateTime</param>
    ''' <remarks>
    ''' http://www.codeproject.com/Tips/686473/Conversion-between-Unix-timestamp-and-DateTime-Cha
    ''' </remarks>
    Friend Function ConvertSmartDacRecorderTimeInSecToDateTime(ByVal iGX_TimeSec_IN As Integer, _
                                                               ByVal iGX_TimeMsec_IN As Integer, _
                                                               ByRef dFinal_DateTime As Date, _
                                                               ByRef lGX_DayLightSettingFlag As Integer, _
                                                               ByRef iGX_TimeZone As Integer, _
                                                               Optional ByRef sDate As String = "", _
                                                               Optional ByRef sTimeHHMMSSMM As String = "", _
                                                               Optional ByRef sTimeHHMMSS As String = "", _
                                                               Optional ByRef sDateTimeHHMMSS As String = "", _
                                                               Optional ByRef sMsec As String = "", _
                                                               Optional ByRef iDateTimeToUnixTimestamp As Integer = 0) As Integer
        ' convert GXfiletime to DateTime

        ' https://de.wikipedia.org/wiki/Mitteleurop%C3%A4ische_Sommerzeit

        ' Day Light info: GX File:
        ' DayLight_Setting_Flag: Enable=1; Disable=0
        ' Sommerzeit bzw. Winterzeit bezieht sich jeweils auf die Zeit vor der Umstellung, beginnt aber mit dieser:
        '       https://de.wikipedia.org/wiki/Winterzeit: Die Winterzeit endet beziehungsweise beginnt jeweils am letzten Sonntag im Oktober bzw. im März um 2:00 an der jeweiligen Ortszeit. 
        '       Die Sommereit beginnt beziehungsweise endet jeweils am letzten Sonntag im März bzw. Oktober  um 3:00 Uhr in der Mitteleuropäischen Zeit (MEZ).

10:     Dim sErrorMessage As New System.Text.StringBuilder
20:     sErrorMessage.Append("DLLGXFileAccessFkt.ConvertSmartDacRecorderTimeInSecToDateTime").AppendLine()
30:     sErrorMessage.Append("Input : iTimeSec_IN: " & iGX_TimeSec_IN.ToString).AppendLine()
40:     sErrorMessage.Append("Input : iTimeMsec_IN: " & iGX_TimeMsec_IN.ToString).AppendLine()
50:     sErrorMessage.Append("Input : lDayLightSettingFlag GX: " & lGX_DayLightSettingFlag.ToString).AppendLine()
60:     sErrorMessage.Append("Input : gxTimeZone: " & DllGXFileAccess.gxTimeZone.ToString).AppendLine()
70:     sErrorMessage.Append("-------------------------------------------------").AppendLine()
80:     sErrorMessage.Append("   ").AppendLine()
90:     Dim iReturn As Integer = 0
100:
110:
120:
130:
140:

        ' Returns 0 both on success and after a logged exception; only the early exit for small
        ' second values returns 1. Outputs assigned before an exception keep those values.
        Try
            ' Starts as the plain conversion of the Unix seconds and is later shifted by the
            ' file's time zone and daylight offset.
            Dim dGX_DateTime As System.DateTime
            ' gxTimeZone is treated as minutes with the opposite sign of the UTC offset: -60 gives
            ' 1 and the label " (UTC +1)". The division yields a Double that is rounded on
            ' assignment, so -330 gives 5.5 and then 6.
            Dim iGX_TimeZoneHour As Integer
            ' This label only appears in the log text.
            Dim sGX_TimeZoneHourUTC As String

150:
            ' Seconds below 10 return 1 before any output is assigned, so the caller's date and
            ' time strings stay as they were.
            If iGX_TimeSec_IN < 10 Then    '! kein Fehler, es können TestDaten sein
160:            Return 1
            End If

180:        ' UNIX to DateTime
            '********************************
190:        dGX_DateTime = cls_convert.UnixTimestampToDateTime(iGX_TimeSec_IN)
200:        sErrorMessage.Append("UNIX Converter GX Original Zeit : dGX_DateTime: " & dGX_DateTime.ToString).AppendLine()
            '********************************

            ' iGX_TimeZone : Das zeichen muss umkehrt werden bzw. wird von - nach + umgedreht bzw. + nach -
210:        iGX_TimeZoneHour = DllGXFileAccess.gxTimeZone * -1 / 60
220:        sGX_TimeZoneHourUTC = IIf(iGX_TimeZoneHour >= 0, " (UTC +" & iGX_TimeZoneHour.ToString & ")", " (UTC " & iGX_TimeZoneHour.ToString & ")") 'siehe oben iGX_TimeZone

230:        sErrorMessage.Append("Input : iGX_TimeZoneHour : " & iGX_TimeZoneHour).AppendLine()
240:        sErrorMessage.Append("sGX_TimeZoneHourUTC : " & sGX_TimeZoneHourUTC).AppendLine()
250:        sErrorMessage.Append("-------------------------------------------------").AppendLine()
260:        sErrorMessage.Append("   ").AppendLine()

270:        sErrorMessage.Append(" PC Zeitzonen berücksichtigen  ").AppendLine()

            ''''''  PC Zeitzonen berücksichtigen  '''''''''''''''''''''''''''''''''''''''''''''''''

280:        Dim iPC_DaylightDelta As Integer = 0
            ' The PC hour and label are only logged. The final time below is computed from the
            ' file's zone and daylight flag alone.
            Dim iPC_TimeZoneHour As Integer
            ' Built in the same format as the GX label, with the same sign rule.
            Dim sPC_TimeZoneHourUTC As String

            ' Compute the offset  
290:        Dim tzi As System.TimeZone = System.TimeZone.CurrentTimeZone
300:        Dim dy_LOCALDateTime As System.DateTime = tzi.ToLocalTime(System.DateTime.Now)
310:        Dim dy_UTCDateTime As System.DateTime = tzi.ToUniversalTime(System.DateTime.Now)

320:        Dim iPC_CurrentOffset As Integer = DateDiff("n", dy_LOCALDateTime, dy_UTCDateTime)  ' liefert Minuten

330:        sErrorMessage.Append("dy_iPCCurrentOffset: " & iPC_CurrentOffset.ToString).AppendLine()

            ' PC offset in minutes as UTC minus local time: UTC+1 gives -60. During daylight
            ' saving 60 is added to remove the summer hour, so a PC at UTC+2 in summer also logs
            ' -60.
            Dim iPC_TimeZone As Integer

340:
            ' Checks the PC clock's current moment, not the file timestamp, so the result depends
            ' on when the file is read.
            If tzi.IsDaylightSavingTime(System.DateTime.Now) Then  ' Sommerzeit
350:            sErrorMessage.Append(" PC SOMMERZEIT ").AppendLine()
360:            iPC_TimeZone = iPC_CurrentOffset + 60  '!
370:            iPC_DaylightDelta = -60
380:
            Else                    ' Winterzeit  
390:            sErrorMessage.Append(" PC WINTERZEIT ").AppendLine()
400:            iPC_TimeZone = iPC_CurrentOffset
410:            iPC_DaylightDelta = 0
420:
            End If

430:        sErrorMessage.Append("iPC_TimeZone: " & iPC_TimeZone.ToString).AppendLine()
440:        sErrorMessage.Append("dy_iPC_DaylightDelta: " & iPC_DaylightDelta.ToString).AppendLine()

450:
460:        iPC_TimeZoneHour = iPC_TimeZone * -1 / 60
470:        sPC_TimeZoneHourUTC = IIf(iPC_TimeZoneHour >= 0, " (UTC +" & iPC_TimeZoneHour.ToString & ")", " (UTC " & iPC_TimeZoneHour.ToString & ")") 'siehe oben iGX_TimeZone

480:        sErrorMessage.Append("iPC_TimeZoneHour : " & iPC_TimeZoneHour).AppendLine()
490:        sErrorMessage.Append("sPC_TimeZoneHourUTC : " & sPC_TimeZoneHourUTC).AppendLine()

            ''''''  End of PC Zeitzonen berücksichtigen  '''''''''''''''''''''''''''''''''''''''''''''''''
500:        sErrorMessage.Append("-------------------------------------------------").AppendLine()
510:        sErrorMessage.Append("   ").AppendLine()


            ''''''  GX Zeitzonen berücksichtigen  '''''''''''''''''''''''''''''''''''''''''''''''''

520:        sErrorMessage.Append(" GX Zeitzonen berücksichtigen  ").AppendLine()

            ' Wenn das Daylight-Flag gesetzt ist, wird geprüft, ob die GX-Zeit innerhalb der Sommerzeit liegt.

530:
540:
            ' Set to -60 when the file time lies in the PC zone's daylight period, otherwise 0.
            ' The minutes added to the time are -gxTimeZone - iGX_DaylightDelta: with gxTimeZone
            ' -60 in summer that is 60 + 60 = 120, so a raw 10:00 becomes 12:00.
            Dim iGX_DaylightDelta As Integer

550:
            ' Only the value 1 enables the summer time check; any other flag value is treated as
            ' disabled.
            If lGX_DayLightSettingFlag = 1 Then
560:            Dim pdy_zone As System.Globalization.DaylightTime = System.TimeZone.CurrentTimeZone.GetDaylightChanges(dGX_DateTime.Year)

570:
                ' The daylight period comes from the PC's current time zone for the file's year.
                ' It is compared against the time before the zone shift is applied.
                If mod_function.fkt_IsDateBetween(dGX_DateTime, pdy_zone.Start, pdy_zone.End, True) Then
580:                sErrorMessage.Append(" GX in Sommerzeit  ").AppendLine()
590:                iGX_DaylightDelta = -60
600:
                Else
610:                sErrorMessage.Append(" GX in Winterzeit ").AppendLine()
620:                iGX_DaylightDelta = 0
630:
                End If
640:
            Else
650:            sErrorMessage.Append(" GX hat keine SommerWinterzeit Umstellung ").AppendLine()
660:            iGX_DaylightDelta = 0
670:
            End If

680:        sErrorMessage.Append("dy_iGX_DaylightDelta: " & iGX_DaylightDelta.ToString).AppendLine()

690:        dGX_DateTime = dGX_DateTime.AddMinutes((DllGXFileAccess.gxTimeZone * -1) + (iGX_DaylightDelta * -1))

            ''''''  End of GX Zeitzonen berücksichtigen  '''''''''''''''''''''''''''''''''''''''''''''''''
700:        dFinal_DateTime = dGX_DateTime

710:        sErrorMessage.Append("##################################################################################").AppendLine()

720:        sErrorMessage.Append(" Finale Zeit in die einzelnen Formate: ").AppendLine()

            ' Die Berechnungen werden nun erst ausgegeben !
730:        sDate = dFinal_DateTime.ToShortDateString
740:        sTimeHHMMSS = dFinal_DateTime.ToLongTimeString

            ' Milliseconds are added only to this copy. dFinal_DateTime, sDate, sTimeHHMMSS,
            ' sDateTimeHHMMSS and the Unix timestamp keep whole seconds.
            Dim dFinal_DateTimeMsec As System.DateTime = dFinal_DateTime
            ' The culture's long time pattern gets ".fff" after its seconds, so 789 ms turns
            ' 12:34:56 into 12:34:56.789. A pattern without ":s" is left unchanged, and the text
            ' then shows no milliseconds.
            dFinal_DateTimeMsec = dFinal_DateTimeMsec.AddMilliseconds(iGX_TimeMsec_IN)

            ' Format string: after the seconds the milliseconds are added
            ' 12:34:56 becomes 12:34:56.789

750:        Dim sMsecFormat As String = System.Globalization.DateTimeFormatInfo.CurrentInfo.LongTimePattern
760:        sMsecFormat = System.Text.RegularExpressions.Regex.Replace(sMsecFormat, "(:ss|:s)", "$1.fff")
770:        sTimeHHMMSSMM = dFinal_DateTimeMsec.ToString(sMsecFormat)
780:        sDateTimeHHMMSS = sDate & " " & sTimeHHMMSS
790:        sErrorMessage.Append("Finish : sDateTimeHHMMSS: " & sDateTimeHHMMSS).AppendLine()

800:        iDateTimeToUnixTimestamp = cls_convert.DateTimeToUnixTimestamp(dFinal_DateTime)

810:        sErrorMessage.Append("    sDate: " & sDate).AppendLine()
820:        sErrorMessage.Append("    sTimeHHMMSS: " & sTimeHHMMSS).AppendLine()
830:        sErrorMessage.Append("    sDateTimeHHMMSS: " & sDateTimeHHMMSS).AppendLine()
840:        sErrorMessage.Append("    iDateTimeToUnixTimestamp: " & iDateTimeToUnixTimestamp.ToString).AppendLine()
860:
        Catch ex As Exception
870:        sErrorMessage.Append("Error line: " & Err.Erl).AppendLine()
880:        sErrorMessage.Append(ex.ToString).AppendLine()
890:        clsLog.Eventlog(sErrorMessage, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
900:
        End Try

910:    Return iReturn
    End Function


End Module
