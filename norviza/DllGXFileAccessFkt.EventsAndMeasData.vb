' Reads the events and the measured values stored in recorder data files through the DllGXFA
' library calls, and turns them into lists and arrays the caller can display. Both routines take
' an already open handle or zero. With zero they open the file by name themselves and close it
' again after their Try block, also when an error was caught. Each first calls
' DllGXFAGetCommonInfo, which fills module-level fields such as the scan interval, DST flag and
' time zone that later steps read. Exceptions are caught and written to the event log with the
' file name, so callers get whatever was filled before the failure instead of an exception.
Partial Module DllGXFileAccessFkt

    ''' <summary>
    ''' Builds one cls_ListEvents per message stored in the file. Each holds the message and user
    ''' text, the action type as text, the name of the group the message belongs to, and both the
    ''' data time and the action time converted to date and time strings. The returned list exists
    ''' even when reading fails; it then holds the events read up to that point.
    ''' </summary>
    Friend Function GXGetEventInfoEx(lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)

        '************************************************************************************
        'Beschreibung:  Ereignisse einer Datei einlesen
        '               
        'Parameter:     lhandle: Handle, wenn die Datei bereits geöffnet ist, sonst 0
        '               sFileName: Dateiname
        '               bDemoVersion: wird an GXGetGroupInfoEx weitergegeben
        'Rückgabewert:  Liste der Ereignisse
        '
        Dim xStep As Integer = 10
        ' Handle used for every library call. It equals lhandle when the caller passed one,
        ' otherwise it is the handle opened below.
        Dim lFileHandle As Integer
        ' Receives the converted date from each time conversion; only the string and millisecond
        ' outputs end up in the event.
        Dim mDate As DateTime

        xStep = 20
        Dim lstEventInfo As New List(Of cls_ListEvents)
        xStep = 30
        Dim sMemo As New System.Text.StringBuilder
        xStep = 40
        ' sMemo collects the context written to the event log if an exception occurs.
        sMemo.Append("DLLGXFileAccessFkt.GXGetEventInfoEx").AppendLine()
        xStep = 50
        sMemo.Append(sFileName).AppendLine()

        xStep = 60

        xStep = 70
        Try
            Dim oEvent As cls_ListEvents
            Dim iEventNum As Integer

            xStep = 80
            iEventNum = 0
            xStep = 90
            lFileHandle = lhandle
            xStep = 100
            ' Zero means no open file was passed, so the file is opened here and closed after the
            ' Try block.
            If lhandle = 0 Then
                dy_iErrStatus = DllGXFAOpenFile(sFileName, lFileHandle)
            End If
            xStep = 110
            ' Fills shared fields; dstFlag and gxTimeZone from this call are used for every time
            ' conversion in the loop below.
            dy_iErrStatus = DllGXFAGetCommonInfo(lFileHandle, modeCode, fileHeader, dataNum, scanInterval, dstFlag, gxTimeZone, logDigit,
                             crcStatus, trigIdx, trigTimeSec, trigTimeMsec)

            xStep = 120
            ' messageNum is the number of messages; the loop runs zero times when it is 0.
            dy_iErrStatus = DllGXFAGetMessageNum(lFileHandle, messageNum)
            xStep = 130
            iEventNum = messageNum
            xStep = 140

            'Die Groups auslesen
            Dim oEventGroup As cls_ListGroups

            xStep = 150
            Dim lstEventGroup As New List(Of cls_ListGroups)

            xStep = 160
            ' Passes the caller's handle and file name, so with a zero handle that routine works
            ' on the file by name itself. The list is searched for each event to turn its group ID
            ' into a name.
            lstEventGroup = GXGetGroupInfoEx(lhandle, sFileName, bDemoVersion)

            'Die Liste leeren
            xStep = 170
            lstEventInfo.Clear()
            xStep = 180
            ' index is zero-based and is passed to the library as the position of the message.
            For index As Integer = 0 To iEventNum - 1
                xStep = 190
                oEvent = New cls_ListEvents

                ' message and messageUser are shared fields, so they are cleared before each event
                ' is read. The buffers keep their size, because the library writes only up to
                ' their length.
                message = Space(64)
                messageUser = Space(32)
                'Und über Events zum GroupID suchen
                xStep = 200
                ' Fills the shared msg* and time fields for message index; the time values come
                ' back as structures whose low part is used below.
                dy_iErrStatus = DllGXFAGetMessageInfo(lFileHandle, index, msgNo, msgSerial, dataIndex, action, msgGroupID, actTimeSec,
                                actTimeMsec, dataTimeSec, dataTimeMsec, messageUser, message, 0)

                xStep = 210
                ' EventNo keeps the zero-based position, while lEventMessageNo adds one to the
                ' number the library reports; msgNo 0 is stored as 1.
                oEvent.EventNo = index
                xStep = 220
                oEvent.lEventMsgSerial = msgSerial
                xStep = 230
                oEvent.lEventScanNo = dataIndex
                xStep = 240
                oEvent.lEventMessageNo = msgNo + 1
                xStep = 250
                ' The text goes through fkt_StrFilter with a fixed set of letters, digits, umlauts
                ' and symbols. Trim$ then strips leading and trailing spaces, such as unused parts
                ' of the Space(64) buffer.
                oEvent.sEventStr = Trim$(fkt_StrFilter(message, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
                xStep = 260
                oEvent.sEventUser = Trim$(fkt_StrFilter(messageUser, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
                xStep = 270
                ' The raw action code is kept in lEventUserInfo next to its text label.
                oEvent.lEventUserInfo = action

                xStep = 280
                ' Maps the action code to a fixed English label. Code 0 and any code outside 1 to
                ' 8 both give "unknown"; for example, 9 gives "unknown".
                Select Case action
                    Case 0
                        oEvent.sEventActDataType = "unknown"
                        xStep = 290
                    Case 1
                        oEvent.sEventActDataType = "invalid"
                        xStep = 300
                    Case 2
                        oEvent.sEventActDataType = "Key entry"
                        xStep = 310
                    Case 3
                        oEvent.sEventActDataType = "Remote entry"
                        xStep = 320
                    Case 4
                        oEvent.sEventActDataType = "Communication entry"
                        xStep = 330
                    Case 5
                        oEvent.sEventActDataType = "Event entry"
                        xStep = 340
                    Case 6
                        oEvent.sEventActDataType = "System entry"
                        xStep = 350
                    Case 7
                        oEvent.sEventActDataType = "Serial entry"
                        xStep = 360
                    Case 8
                        oEvent.sEventActDataType = "Key  when  the  user  is  valid"
                        xStep = 370
                    Case Else
                        oEvent.sEventActDataType = "unknown"
                        xStep = 380
                End Select

                xStep = 410
                ' Only the low part of the group ID is used, both for the stored ID and for the
                ' lookup.
                oEvent.lEventGroupID = msgGroupID.low
                xStep = 420
                oEventGroup = lstEventGroup.Find(Function(item) item.lGroupID = msgGroupID.low)
                xStep = 430
                ' An ID with no matching group in the list from GXGetGroupInfoEx is labelled
                ' "ALL".
                If IsNothing(oEventGroup) = True Then
                    xStep = 440
                    oEvent.sEventGroupName = "ALL"
                    xStep = 450
                Else
                    xStep = 460
                    oEvent.sEventGroupName = oEventGroup.sGroupName
                    xStep = 470
                End If
                xStep = 480
                'Zeit für Event X
                xStep = 500
                ' Converts the data time (seconds plus milliseconds) with the file's DST flag and
                ' time zone into the event's date, time and millisecond fields. The two empty
                ' strings are passed as arguments whose output is not kept.
                Call DllGXFileAccessFkt.ConvertSmartDacRecorderTimeInSecToDateTime(dataTimeSec.low, dataTimeMsec, mDate, dstFlag, gxTimeZone,
                              oEvent.sEventDate, oEvent.sEventTimeWithMsec, oEvent.sEventTime, "", "", oEvent.lTimeInMSec)
                xStep = 510
                ' Same conversion for the time the action happened, filling the separate Act
                ' fields of the event.
                Call DllGXFileAccessFkt.ConvertSmartDacRecorderTimeInSecToDateTime(actTimeSec.low, actTimeMsec, mDate, dstFlag, gxTimeZone,
                              oEvent.sEventActDate, oEvent.sEventActTimeWithMsec, oEvent.sEventActTime, "", "", oEvent.lActTimeInMSec)
                xStep = 520
                lstEventInfo.Add(oEvent)
                xStep = 530
            Next index
            xStep = 540
        Catch ex As Exception
            xStep = 550
            sMemo.Append("Error line: " & Err.Erl).AppendLine()
            xStep = 560
            sMemo.Append(ex.ToString).AppendLine()
            xStep = 570
            clsLog.Eventlog(sMemo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            xStep = 580
        End Try

        xStep = 590
        ' Closes only a file opened here; a handle supplied by the caller stays open for further
        ' calls.
        If lhandle = 0 Then
            Call DllGXFACloseFile(lFileHandle)
        End If
        xStep = 600
        GXGetEventInfoEx = lstEventInfo
    End Function

    ''' <summary>
    ''' Fills caller-supplied arrays with each row's minimum and maximum per channel plus alarm
    ''' text, and builds a timestamp for each row from the file's start time and scan interval. Row
    ''' 0 of dDatamin and dDatamax holds the channel index and data rows start at 1, while the time
    ''' arrays start at index 0. The arrays must already be large enough: the data rows need an
    ''' upper bound of at least iValidNum, the time arrays at least iValidNum - 1.
    ''' </summary>
    Friend Sub GXGetMeasData( _
        ByVal lhandle As Integer, _
        ByVal sFileName As String, _
        ByRef sChIndex() As String, _
        ByRef iValidNum As Integer, _
        ByRef iDecPoint() As Integer, _
        ByRef sDate() As String, _
        ByRef sTime() As String, _
        ByRef sTimeEasy() As String, _
        ByRef sTimeMsec() As String, _
        ByRef dDatamin(,) As Double, _
        ByRef dDatamax(,) As Double, _
        ByRef lChannelDataType() As Integer, _
        ByRef sDataAlarmStatus(,) As String, _
        ByRef lArrayLinearScaleFlag() As Integer, _
        Optional ByRef bEventFile As Boolean = True)

        Dim xStep As Integer = 10
        Dim sMemo As New System.Text.StringBuilder

        Dim lFileHandle As Integer
        ' Receives the start milliseconds from DllGXFAGetConnectInfo as a plain integer; the start
        ' seconds come in a structure whose low part is used.
        Dim iStartTimeMsec As Integer

        xStep = 20
        sMemo.Append("DLLGXFileAccessFkt.GXGetMeasData").AppendLine()
        xStep = 30
        sMemo.Append(sFileName).AppendLine()
        xStep = 40
        lFileHandle = 0

        xStep = 50
        Try

            Dim sec As Long
            Dim min As Long

            xStep = 60

            xStep = 70

            xStep = 80

            xStep = 90
            ' Reads element 0 of the caller's time arrays before it is overwritten further down,
            ' so these arrays need at least one element.
            Dim sTimeData As String = sTimeEasy(0)

            xStep = 100
            ' Val gives 0 for an empty or unset element 0 of the time arrays, so fresh arrays are
            ' filled as well.
            min = Val(Replace(sTimeMsec(0), gl_sDecSeparator, ""))

            xStep = 110
            sec = Val(sTime(0))
            xStep = 120
            xStep = 130

            Dim row As Integer
            Dim col As Integer

            xStep = 140

            xStep = 150

            xStep = 160

            xStep = 170
            Dim e As Long
            Dim j As Integer
            Dim ch As Integer

            xStep = 180

            Dim iRowCount As Integer

            xStep = 440
            lFileHandle = lhandle
            xStep = 450
            ' With a zero handle the file is opened by name and closed again after the Try block.
            If lhandle = 0 Then ' ..es wurde keine Fileinfo Ubergeben
                dy_iErrStatus = DllGXFAOpenFile(sFileName, lFileHandle)
            End If
            ' Fills the shared scanInterval used as the row step below, plus the DST flag and time
            ' zone.
            dy_iErrStatus = DllGXFAGetCommonInfo(lFileHandle, modeCode, fileHeader, dataNum, scanInterval, dstFlag, gxTimeZone,
                             logDigit, crcStatus, trigIdx, trigTimeSec, trigTimeMsec)

            xStep = 190
            xStep = 200

            xStep = 210

            xStep = 220
            ' Supplies fileType and the start time of the recording, which becomes the timestamp
            ' of row 0.
            dy_iErrStatus = DllGXFAGetConnectInfo(lFileHandle, fileSerial, fileType, guid(0), fileguid(0), hardwareID, timeChangeFlag, startSerial,
                   endSerial, startTimeSec, iStartTimeMsec, endTimeSec, endTimeMsec, startFactor, endFactor)

            xStep = 230

            'Set bEventFile according to filetype
            Select Case fileType
                ' Type 1 is read as min/max pairs per row, type 2 as one value per row. Any other
                ' type leaves the caller's bEventFile as it was; the value is handed back ByRef.
                Case 1
                    bEventFile = False
                    xStep = 240
                Case 2
                    bEventFile = True
                    xStep = 250
            End Select

            xStep = 260
            ' e is added to a millisecond total for each row below, so the scan interval is taken
            ' as milliseconds.
            e = scanInterval

            Dim MemInfoInFile As MemInfo
            xStep = 270
            MemInfoInFile.tsTime_Sec = startTimeSec.low

            xStep = 280
            MemInfoInFile.tsTime_Msec = iStartTimeMsec

            xStep = 290
            ' Upper bound of the channel loop is UBound(sChIndex) - 1; an array declared to 9
            ' gives channels 1 to 8, and element 0 is not used as a channel.
            MemInfoInFile.tsPntr_CurrentScan = CShort((UBound(sChIndex) - 1))

            xStep = 300
            ' iRowCount is the number of rows requested from the library for every channel.
            iRowCount = iValidNum

            xStep = 310

            xStep = 320

            xStep = 330
            'Vereinbart Array zur Übergabe an dlldxfileaccess.
            Dim adStatusDyn() As Integer
            'Array zur Entgegennahme der Messdaten
            Dim adDatenX() As Long 'dimensionieren

            xStep = 340
            xStep = 350
            xStep = 360
            xStep = 370
            ReDim adDatenX(iValidNum)
            xStep = 380
            xStep = 390
            ' adDatenX has indices 0 to iRowCount and holds one millisecond timestamp per row.
            ReDim adDatenX(iRowCount)
            xStep = 400
            xStep = 410
            xStep = 420
            xStep = 430
            ' adStatusDyn receives the status values per row and is refilled for each channel.
            ReDim adStatusDyn(iRowCount)

            xStep = 460
            xStep = 470
            xStep = 480
            xStep = 490
            xStep = 500

            For ch = 1 To MemInfoInFile.tsPntr_CurrentScan

                xStep = 510
                ' The first empty entry or an entry of -1 ends the channel loop, so channels after
                ' it are skipped even if set.
                If IsNothing(sChIndex(ch)) = True OrElse sChIndex(ch) = -1 Then
                    xStep = 520
                    Exit For
                End If

                xStep = 540
                ' sChIndex holds the channel's index in the file as text; CInt converts it for the
                ' library calls.
                chIdxInFile = CInt(sChIndex(ch))
                xStep = 550

                ' Event files give one value per row, stored as both min and max; display files
                ' give two values per row.
                If bEventFile = True Then
                    xStep = 560
                    ' Type 1 is boolean data stored as 0 or 1 without scaling. Type 2 (short) and
                    ' any other type (long) are divided by 10 to the power of iDecPoint(ch).
                    If (lChannelDataType(ch) = 1) Then

                        'DT_BOOL: iRowCount ist es die Zeile, die eingelsen wird
                        xStep = 570

                        Dim oValueS As Array = DllGXFAGetBoolDataEx(lFileHandle, chIdxInFile, 0, iRowCount, realNum, bEventFile)
                        xStep = 580

                        For row = 0 To iValidNum - 1
                            xStep = 590
                            dDatamin(row + 1, ch) = Convert.ToInt32(oValueS.GetValue(row))
                            xStep = 600
                            dDatamax(row + 1, ch) = dDatamin(row + 1, ch)
                            xStep = 610
                        Next
                        xStep = 620
                    ElseIf (lChannelDataType(ch) = 2) Then
                        xStep = 630
                        Dim oValueS As Array = DllGXFAGetShortDataEx(lFileHandle, chIdxInFile, 0, iRowCount, realNum, bEventFile)
                        xStep = 640
                        For row = 0 To iValidNum - 1
                            xStep = 650
                            ' Raw integer to scaled value: raw 1234 with iDecPoint 2 gives 1234 /
                            ' 100 = 12.34.
                            dDatamin(row + 1, ch) = Convert.ToInt32(oValueS.GetValue(row)) / [Math].Pow(10, iDecPoint(ch))
                            xStep = 660
                            dDatamax(row + 1, ch) = dDatamin(row + 1, ch)
                            xStep = 670
                        Next
                        xStep = 680
                    Else
                        xStep = 690

                        Dim oValueS As Array = DllGXFAGetLongDataEx(lFileHandle, chIdxInFile, 0, iRowCount, realNum, bEventFile)
                        xStep = 700
                        For row = 0 To iValidNum - 1
                            xStep = 710
                            ' Long data also goes through Convert.ToInt32, so each raw value must
                            ' fit in Int32.
                            dDatamin(row + 1, ch) = Convert.ToInt32(oValueS.GetValue(row)) / [Math].Pow(10, iDecPoint(ch))
                            xStep = 720
                            dDatamax(row + 1, ch) = dDatamin(row + 1, ch)
                            xStep = 730
                        Next
                        xStep = 740
                    End If
                    xStep = 750
                Else

                    xStep = 760
                    ' col is the position in the interleaved array returned for display files.
                    col = 0
                    xStep = 770
                    If (lChannelDataType(ch) = 1) Then

                        xStep = 780
                        Dim oValueS As Array = DllGXFAGetBoolDataEx(lFileHandle, chIdxInFile, 0, iRowCount, realNum, bEventFile)
                        xStep = 790
                        For row = 0 To iValidNum - 1
                            xStep = 800
                            ' Min and max alternate in the returned array. Row 3 reads its min
                            ' from element 6 and its max from element 7, so the array holds 2 *
                            ' iValidNum values.
                            col = row * 2
                            xStep = 810
                            dDatamin(row + 1, ch) = Convert.ToInt32(oValueS.GetValue(col))
                            xStep = 820
                            dDatamax(row + 1, ch) = Convert.ToInt32(oValueS.GetValue(col + 1))
                            xStep = 830
                        Next
                        xStep = 840
                    ElseIf (lChannelDataType(ch) = 2) Then
                        xStep = 850
                        Dim oValueS As Array = DllGXFAGetShortDataEx(lFileHandle, chIdxInFile, 0, iRowCount, realNum, bEventFile)
                        xStep = 860
                        For row = 0 To iValidNum - 1
                            xStep = 870
                            col = row * 2
                            xStep = 880
                            dDatamin(row + 1, ch) = Convert.ToInt32(oValueS.GetValue(col)) / [Math].Pow(10, iDecPoint(ch))
                            xStep = 890
                            dDatamax(row + 1, ch) = Convert.ToInt32(oValueS.GetValue(col + 1)) / [Math].Pow(10, iDecPoint(ch))
                            xStep = 900
                        Next
                        xStep = 910
                    Else
                        xStep = 920
                        Dim oValueS As Array = DllGXFAGetLongDataEx(lFileHandle, chIdxInFile, 0, iRowCount, realNum, bEventFile)
                        xStep = 930
                        For row = 0 To iValidNum - 1
                            xStep = 940
                            col = row * 2
                            xStep = 950
                            dDatamin(row + 1, ch) = Convert.ToInt32(oValueS.GetValue(col)) / [Math].Pow(10, iDecPoint(ch))
                            xStep = 960
                            dDatamax(row + 1, ch) = Convert.ToInt32(oValueS.GetValue(col + 1)) / [Math].Pow(10, iDecPoint(ch))
                            xStep = 970
                        Next
                        xStep = 980
                    End If
                    xStep = 990
                End If
                xStep = 1000
                xStep = 1010
                Dim oAlarmS As Array
                ' Alarm data is read with one entry per row, for display files as well, and stored
                ' as text.
                oAlarmS = DllGXFAGetAlarmDataEx(lFileHandle, chIdxInFile, 0, iRowCount, realNum, bEventFile)
                xStep = 1020
                For row = 0 To iValidNum - 1
                    xStep = 1030
                    sDataAlarmStatus(row + 1, ch) = Convert.ToString(oAlarmS.GetValue(row))
                    xStep = 1040
                Next
                xStep = 1050

                xStep = 1060
                ' Status values land in adStatusDyn, which is refilled for each channel and not
                ' handed back to the caller.
                Dim oStatusS As Array = DllGXFAGetStatusEx(lFileHandle, chIdxInFile, 0, iRowCount, realNum, bEventFile)
                xStep = 1070
                For row = 0 To iValidNum - 1
                    xStep = 1080
                    adStatusDyn(row) = Convert.ToInt32(oStatusS.GetValue(row))
                    xStep = 1090
                Next
                xStep = 1100
                ' Row 0 of both result arrays carries the numeric channel index, for example "5"
                ' gives 5, which is why data rows begin at 1.
                dDatamin(0, ch) = Val(sChIndex(ch))

                xStep = 1110
                dDatamax(0, ch) = Val(sChIndex(ch))
                xStep = 1120
            Next

            xStep = 1160
            Dim lTimeSec As Long
            xStep = 1170
            Dim lTimeMsec As Long
            Dim dtMeasTime As DateTime

            xStep = 1180
            ' Joins the seconds with the three-digit milliseconds into one millisecond count. 1000
            ' s and 5 ms give "1000" & "005" = 1000005, which equals seconds * 1000 + ms.
            adDatenX(0) = CLng((MemInfoInFile.tsTime_Sec.ToString) + (MemInfoInFile.tsTime_Msec.ToString("000")))

            xStep = 1200
            lTimeSec = MemInfoInFile.tsTime_Sec
            xStep = 1210
            lTimeMsec = MemInfoInFile.tsTime_Msec

            xStep = 1220
            ' DisplayTimeMX in DllMXFileAccess turns the seconds and milliseconds into a DateTime;
            ' the string arguments are passed as empty strings.
            dtMeasTime = DllMXFileAccess.DisplayTimeMX(CInt(lTimeSec), CInt(lTimeMsec), "", "", "", "", "")
            xStep = 1230
            ' Short date and long time use the formats of the current culture.
            sDate(0) = dtMeasTime.ToShortDateString

            xStep = 1240
            sTimeEasy(0) = dtMeasTime.ToLongTimeString

            xStep = 1250
            sTimeMsec(0) = lTimeMsec.ToString("000")
            xStep = 1260
            sTime(0) = sTimeEasy(0) & "." & sTimeMsec(0)

            xStep = 1270
            ' Rows after the first are not read from the file; each adds the scan interval to the
            ' previous total. With 1000005 and e = 500, row 1 gets 1000505, split into 1000 s and
            ' 505 ms. The loop runs zero times when iValidNum is 1 or less.
            For j = 1 To (iValidNum - 1)
                xStep = 1280
                adDatenX(j) = adDatenX(j - 1) + e
                xStep = 1290
                ' The split takes the last three digits as milliseconds, so the total must have
                ' more than three digits.
                lTimeSec = CLng(Microsoft.VisualBasic.Left(adDatenX(j).ToString, (adDatenX(j).ToString.Length - 3)))
                xStep = 1300
                lTimeMsec = CLng(Microsoft.VisualBasic.Right(adDatenX(j).ToString, 3))

                xStep = 1310
                dtMeasTime = DllMXFileAccess.DisplayTimeMX(CInt(lTimeSec), CInt(lTimeMsec), "", "", "", "", "")
                xStep = 1320
                sDate(j) = dtMeasTime.ToShortDateString
                xStep = 1330
                sTimeEasy(j) = dtMeasTime.ToLongTimeString
                xStep = 1340
                sTimeMsec(j) = lTimeMsec.ToString("000")

                xStep = 1350
                ' Built the same way as row 0: the long time, a dot, then the milliseconds padded
                ' to three digits, for example ending in ".505".
                sTime(j) = sTimeEasy(j) & "." & (lTimeMsec.ToString("000"))

                xStep = 1370
            Next

            xStep = 1380

        Catch ex As Exception
            ' Any failure, such as an array too small for the rows or channels, is logged, and the
            ' arrays keep what was written so far.
            xStep = 1390
            sMemo.Append("Error line: " & Err.Erl).AppendLine()
            xStep = 1400
            sMemo.Append(ex.ToString).AppendLine()
            xStep = 1410
            clsLog.Eventlog(sMemo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            xStep = 1420
        End Try

        xStep = 1430
        ' Closes only a file opened here; a handle supplied by the caller stays open.
        If lhandle = 0 Then
            Call DllGXFACloseFile(lFileHandle)
        End If
    End Sub


End Module
