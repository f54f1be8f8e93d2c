' Reads alarm records and operator message records from recorder data files through the native
' DllDXADVFileAccess library and turns them into list objects for the rest of the program. Each
' reader uses a handle the caller already holds, or opens and closes the file itself when given a
' zero handle. It then queries connection info, whose timeChangeCnt feeds every time conversion,
' then a record count, and then loops over the records by zero-based index. Native results are
' written ByRef into fields shared across the module, so two readers running at once would
' overwrite each other's values. Exceptions are caught and logged with the last checkpoint
' reached, and whatever was gathered is returned.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Runtime.InteropServices
Imports System.Text

Partial Module DllDXADVFileAccess

#Region "DLLImport"


    ''' <summary>
    ''' Opens Filename for reading and writes the native handle into Handle. The readers below call
    ''' this only when they were given a zero handle, and they then own that handle and close it
    ''' with DllDXADVCloseFile.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVOpenReadFile", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVOpenReadFile( _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Filename As String, _
    ByRef Handle As Integer) _
    As Integer
    End Function

    ''' <summary>
    ''' Releases a handle from DllDXADVOpenReadFile. Readers call it on both the normal and the
    ''' exception path, but only for handles they opened themselves; a handle passed in by a caller
    ''' stays open.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVCloseFile", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Friend Sub DllDXADVCloseFile( _
         ByRef Handle As Integer)
    End Sub

    ''' <summary>
    ''' Fills file-level connection data through ByRef arguments. Of these, the readers in this file
    ''' go on to use only timeChangeCnt, which they pass into every recorder time conversion. guid
    ''' receives the first byte of the caller's byte buffer by reference.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetCnctInfo", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetCnctInfo( _
       ByVal Handle As Integer, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef serialNo As String, _
       ByRef startDataNo As DXADVInt64, _
       ByRef endDataNo As DXADVInt64, _
       ByRef startTime As Integer, _
       ByRef startmsec As Integer, _
       ByRef endTime As Integer, _
       ByRef endmsec As Integer, _
       ByRef fileType As Integer, _
       ByRef timeChangeCnt As Integer, _
       ByRef startFactor As Integer, _
       ByRef endFactor As Integer, _
       ByRef guid As Byte, _
       ByRef fileNo As Integer) _
       As Integer
    End Function

    ''' <summary>
    ''' Returns sampling metadata for the open file. alarmEventNum sets how many alarm records
    ''' DXADVGetAlarmInfoEx reads; the other outputs are stored in module fields.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetSampleDataInfo", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetSampleDataInfo( _
        ByVal Handle As Integer, _
        ByRef trigIdx As Integer, _
        ByRef trigTime As Integer, _
        ByRef trig_msec As Integer, _
        ByRef interval As Integer, _
        ByRef dataNum As Integer, _
        ByRef channelNum As Integer, _
        ByRef alarmEventNum As Integer, _
        ByRef alarmLevelNum As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' Writes the count of stored messages into messageNum, which bounds the loop in
    ''' DXADVGetEventInfoEx.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetMessageNum", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetMessageNum( _
        ByVal Handle As Integer, _
        ByRef messageNum As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' Reads the message at zero-based Index. userName and msgStr are marshalled as VBByRefStr, so
    ''' the native side writes text back into the passed strings. msgTime/msgmsec and
    ''' actTime/actmsec come back as seconds plus milliseconds.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetMessage", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetMessage(ByVal Handle As Integer, _
        ByVal Index As Integer, _
        ByRef dataIdx As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef userName As String, _
        ByRef msgNo As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef msgStr As String, _
        ByRef action As Integer, _
        ByRef writeGroup As DXADVInt64, _
        ByRef msgTime As Integer, _
        ByRef msgmsec As Integer, _
        ByRef actTime As Integer, _
        ByRef actmsec As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' Returns display settings for one channel. Here it is called with the channel index from the
    ''' current alarm record, only to get the channel name.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetChannelInfo", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetChannelInfo( _
        ByVal Handle As Integer, _
        ByVal chIdx As Integer, _
        ByRef chType As Integer, _
        ByRef dataType As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef name As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef tag As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef unit As String, _
        ByRef decPnt As Integer, _
        ByRef min As Double, _
        ByRef max As Double, _
        ByRef color As Integer, _
        ByRef yAxis As Integer, _
        ByRef linScl As Integer, _
        ByRef logMin As Integer, _
        ByRef logMax As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' Reads alarm record Index, from 0 to alarmEventNum - 1. level, alarmtype and action are
    ''' numeric codes that the Select Case blocks in DXADVGetAlarmInfoEx turn into levels and text.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetAlarmEventData", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetAlarmEventData( _
        ByVal Handle As Integer, _
        ByVal Index As Integer, _
        ByRef channelNo As Integer, _
        ByRef scanDataNo As Integer, _
        ByRef alarmTime As Integer, _
        ByRef alarmmsec As Integer, _
        ByRef level As Integer, _
        ByRef alarmtype As Integer, _
        ByRef action As Integer) _
        As Integer
    End Function
#End Region

#Region "Dimension"

    ''' <summary>
    ''' These fields are filled ByRef by the native calls and keep the values of the most recent
    ''' call until the next one overwrites them.
    ''' </summary>
    Private dataNum As Integer           'Number of data stored
    Private trig_msec As Integer         'Trigger time (global variable)
    Private trigIdx As Integer           'First data trigger index
    Private trigTime As Integer          'First data trigger time
    Private interval As Integer

    Private channelNum As Integer        ' Number of channels
    Private alarmEventNum As Integer     ' Number of event alarms
    Private alarmLevelNum As Integer     ' Number of alarm levels

    ''' <summary>
    ''' Set by DllDXADVGetMessageNum and copied into the loop bound in DXADVGetEventInfoEx.
    ''' </summary>
    Private messageNum As Integer
    Private actTime As Integer   'Date set (UTC time)
    Private msgTime As Integer   'Date set (UTC time)
    Private msgNo As Integer            '  Message number
    Private dataIdx As Integer           '  Write/Operating data number
    Private action As Integer           '  Operating information
    Private msgmsec As Integer
    Private actmsec As Integer
    Private writeGroup As DXADVInt64
    Private alarmType As Integer
    Private alarmmsec As Integer
    Private scanDataNo As Integer      'Input signal ON scan data number
    Private alarmTime As Integer
    Private Level As Integer          'Alarm Level
    ''' <summary>
    ''' Receives the action output of DllDXADVGetAlarmEventData and is kept apart from action, which
    ''' receives the action output of DllDXADVGetMessage.
    ''' </summary>
    Private alarmaction As Integer


#End Region

#Region "subs and functions"

    ''' <summary>
    ''' Builds one cls_ListAlarmValues per stored alarm record, with channel name and number, mapped
    ''' level, start and end times, type text and action text. A nonzero lhandle is used as is and
    ''' left open. Zero makes the function open and close sFileName itself.
    ''' </summary>
    Friend Function DXADVGetAlarmInfoEx(ByVal lhandle As Long, _
                                     ByVal sFileName As String, _
                                     Optional ByRef bDemoVersion As Boolean = True _
                                     ) As List(Of cls_ListAlarmValues)
        ' x is a progress marker. It is set before each step so the catch block can log how far
        ' execution got.
        Dim x As Integer = 10
        ' Collects the method name, file name and, on failure, the checkpoint and exception text.
        ' It is written to the event log only from the catch block.
        Dim sb As New Text.StringBuilder

        Dim sAlarmType As String
        Dim sAlarmTypeShort As String
        Dim sAlarmAction As String
        Dim lHandleFile As Integer
        Dim dAlarmDate As Date

        x = 20
        sb.Append("DllDXADVFileAccess.DXADVGetAlarmInfoEx").AppendLine()
        x = 30
        sb.Append(sFileName).AppendLine()
        x = 40


        x = 50
        Dim cAlarmInfoVals As cls_ListAlarmValues
        Dim listAlarmInfoVals As New List(Of cls_ListAlarmValues)
        x = 110
        x = 60

        Dim AlarmCnt As Integer
        Try
            x = 70
            x = 80


            x = 90
            x = 100
            '********************/
            '   Open Read file     */
            '********************/
            x = 120
            ' The local handle starts as the caller's handle, so the code below works the same
            ' whether or not the file was opened here.
            lHandleFile = lhandle
            x = 130
            If lhandle = 0 Then
                DllDXADVOpenReadFile(sFileName, lHandleFile)
            End If

            '*******************************/
            '   Get Connection Information */
            '******************************/
            x = 140
            ' Connection info is read first because timeChangeCnt is needed when each alarm time
            ' is converted further down.
            DllDXADVGetCnctInfo(lHandleFile, serialNo.Value, startDataNo, endDataNo, startTime, startmsec,
                                       endTime, endmsec, fileType, timeChangeCnt, startFactor,
                                       endFactor, GUID(0), FileNo)

            '*******************************/
            '    Get Sample data info      */
            '********************************/
            x = 150
            ' Refreshes alarmEventNum and the other sample fields for this file before they are
            ' used as the loop bound.
            DllDXADVGetSampleDataInfo(lHandleFile, trigIdx, trigTime, trig_msec, interval, dataNum,
                                             channelNum, alarmEventNum, alarmLevelNum)

            '*******************************/
            '     Get AlarmEvent Data      */
            '********************************/
            x = 160
            ' When the file reports zero alarm records the loop body never runs and an empty list
            ' is returned.
            Dim iMaxCnt As Integer = alarmEventNum
            x = 170
            listAlarmInfoVals.Clear()

            x = 180
            For AlarmCnt = 0 To iMaxCnt - 1
                x = 190
                ' A new object is created on every pass so each list entry holds its own values
                ' instead of sharing one instance.
                cAlarmInfoVals = New cls_ListAlarmValues
                x = 200
                ' Writes the alarm's channel index into chIndex and its scan number, time, level,
                ' type and action codes into the shared fields.
                DllDXADVGetAlarmEventData(lHandleFile, AlarmCnt, chIndex, scanDataNo, alarmTime, alarmmsec, Level,
                                                 alarmType, alarmaction)

                '*******************************/
                '    Get Channel Information   */
                '********************************/
                x = 210
                ' Looks up the channel named by the alarm's chIndex. Only chname is used
                ' afterwards, but every output slot has to be supplied.
                DllDXADVGetChannelInfo(lHandleFile, chIndex, chType, dataType, chname.Value, tag.Value,
                                              Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
                x = 220
                ' The raw channel name buffer is passed through fkt_StrFilter with a fixed set of
                ' letters, umlauts, digits and punctuation before it is stored.
                cAlarmInfoVals.sAlarmChannelName = fkt_StrFilter(chname.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                x = 230
                ' The channel number is the Val of the filtered name after a second filter against
                ' the digit set. The digits are taken from wherever they occur in the name.
                cAlarmInfoVals.lAlarmChannelNo = Val(fkt_StrFilter(cAlarmInfoVals.sAlarmChannelName, "0123456789", True))
                x = 240
                ' The native level arrives as a single-bit value and is turned into a level
                ' number. For example, 4 gives level 3, 8 gives level 4, and 16 gives 1234, which
                ' lies outside the 1–4 range. Any other value, including combined bits such as 3,
                ' gives 0.
                Select Case Level
                    Case 1
                        cAlarmInfoVals.lAlarmLevel = 1
                        x = 250

                    Case 2
                        cAlarmInfoVals.lAlarmLevel = 2
                        x = 260
                    Case 4
                        cAlarmInfoVals.lAlarmLevel = 3
                        x = 270
                    Case 8
                        cAlarmInfoVals.lAlarmLevel = 4
                        x = 280
                    Case 16
                        cAlarmInfoVals.lAlarmLevel = 1234    'Message
                        x = 290

                    Case Else
                        cAlarmInfoVals.lAlarmLevel = 0
                        x = 300

                End Select

                x = 310
                ' The scan data number at which the alarm input went on is stored as the start
                ' number unchanged.
                cAlarmInfoVals.lAlarmStartNo = scanDataNo
                x = 320
                x = 330
                x = 340
                ' Converts the recorder seconds and milliseconds into date, time-with-milliseconds
                ' and time strings on the record and returns the seconds value. timeChangeCnt from
                ' the connection info is passed through.
                cAlarmInfoVals.lAlarmStartTimeInSec = ConvertRecorderTimeInSecToDateTime(alarmTime,
                                                                                         alarmmsec,
                                                                                         dAlarmDate,
                                                                                         0,
                                                                                         timeChangeCnt,
                                                                                         cAlarmInfoVals.sAlarmStartDate,
                                                                                         cAlarmInfoVals.sAlarmStartTimeWithMsec,
                                                                                         cAlarmInfoVals.sAlarmStartTime,
                                                                                         "",
                                                                                         "",
                                                                                         0)
                x = 350
                ' The end fields are produced from the same alarmTime and alarmmsec as the start
                ' fields, so for each record they carry the same values as the start.
                cAlarmInfoVals.lAlarmEndTimeInSec = ConvertRecorderTimeInSecToDateTime(alarmTime,
                                                                                       alarmmsec,
                                                                                       dAlarmDate, 0,
                                                                                       timeChangeCnt,
                                                                                       cAlarmInfoVals.sAlarmEndDate,
                                                                                       cAlarmInfoVals.sAlarmEndTimeWithMsec,
                                                                                       cAlarmInfoVals.sAlarmEndTime,
                                                                                       "",
                                                                                       "",
                                                                                       0)
                x = 360
                ' Type codes 0 to 8 map to a long label and a short code, for example 3 gives
                ' "Difference High" and "dH". Any other code leaves both strings empty rather than
                ' keeping the previous record's text.
                Select Case alarmType
                    Case 0
                        sAlarmType = "OFF"
                        sAlarmTypeShort = "O"
                        x = 370
                    Case 1
                        sAlarmType = "Absolute value High"
                        sAlarmTypeShort = "H"
                        x = 380
                    Case 2
                        sAlarmType = "Absolute value Low"
                        sAlarmTypeShort = "L"
                        x = 390
                    Case 3
                        sAlarmType = "Difference High"
                        sAlarmTypeShort = "dH"
                        x = 400
                    Case 4
                        sAlarmType = "Difference Low"
                        sAlarmTypeShort = "dL"
                        x = 410
                    Case 5
                        sAlarmType = "Rate of change High"
                        sAlarmTypeShort = "rH"
                        x = 420
                    Case 6
                        sAlarmType = "Rate of change Low"
                        sAlarmTypeShort = "rL"
                        x = 430
                    Case 7
                        sAlarmType = "Delay High"
                        sAlarmTypeShort = "tH"
                        x = 440
                    Case 8
                        sAlarmType = "Delay Low"
                        sAlarmTypeShort = "tL"
                        x = 450
                    Case Else
                        sAlarmType = ""
                        sAlarmTypeShort = ""
                        x = 460
                End Select
                x = 470
                cAlarmInfoVals.sAlarmType = sAlarmType
                x = 480
                cAlarmInfoVals.sAlarmTypeShort = sAlarmTypeShort
                x = 490
                ' Action codes 1, 2 and 3 give "ON", "OFF" and "ACK"; any other value is stored as
                ' "UNKNOWN".
                Select Case alarmaction
                    Case 1
                        sAlarmAction = "ON"
                        x = 500
                    Case 2
                        sAlarmAction = "OFF"
                        x = 510
                    Case 3
                        sAlarmAction = "ACK"
                        x = 520
                    Case Else
                        sAlarmAction = "UNKNOWN"
                        x = 530
                End Select
                x = 540
                cAlarmInfoVals.sAlarmAction = sAlarmAction
                x = 550
                'Demo version
                If bDemoVersion = True And (Right(Str(AlarmCnt), 1) = "0" Or Right(Str(AlarmCnt), 1) = "5") Then
                    x = 560
                    cAlarmInfoVals.sAlarmAction = "DEMO"
                    x = 570
                    cAlarmInfoVals.sAlarmChannelName = "DEMO"
                    x = 580
                    cAlarmInfoVals.sAlarmEndDate = "DEMO"
                    x = 590
                    cAlarmInfoVals.sAlarmEndTime = "DEMO"
                    x = 600
                    cAlarmInfoVals.sAlarmStartDate = "DEMO"
                    x = 610
                    cAlarmInfoVals.sAlarmStartTime = "DEMO"
                    x = 620
                    cAlarmInfoVals.sAlarmType = "DEMO"
                    x = 630
                    cAlarmInfoVals.sAlarmTypeShort = "DEMO"
                    x = 640
                End If

                x = 650
                ' Records are appended in native index order, so list position equals AlarmCnt.
                listAlarmInfoVals.Add(cAlarmInfoVals)
                x = 660
            Next

            x = 670
            ' Only a handle opened by this call is closed; a caller's handle stays open for
            ' further reads.
            If lhandle = 0 Then
                DllDXADVCloseFile(lHandleFile)
            End If
            x = 680
        Catch ex As Exception
            ' On failure the self-opened file is still closed before logging, so an exception in
            ' the loop does not leave the handle open.
            If lhandle = 0 Then
                DllDXADVCloseFile(lHandleFile)
            End If
            ' The checkpoint is appended before x moves on. An exception inside the channel
            ' lookup, for example, is logged as "Error line: 210".
            sb.Append("Error line: " & x).AppendLine()
            x = 690
            x = 700
            sb.Append(ex.ToString).AppendLine()
            x = 710
            clsLog.Eventlog(sb, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            x = 720
        End Try
        x = 730
        ' After an error this returns the records completed before the failing step, which may be
        ' an empty list.
        Return listAlarmInfoVals
    End Function

    ''' <summary>
    ''' Reads the single message at zero-based index EventNo and returns its fields through the
    ''' ByRef parameters rather than as a list entry. Handle ownership follows the same zero-handle
    ''' rule as the other readers.
    ''' </summary>
    Friend Sub DXADVGetEventInfo(ByVal lhandle As Long, _
                                         ByVal sFileName As String, _
                                         ByVal EventNo As Integer, _
                                         ByRef lEventScanNo As Integer, _
                                         ByRef sEventDate As String, _
                                         ByRef sEventTime As String, _
                                         ByRef sEventDataType As String, _
                                         ByRef lEventMessageNo As Integer, _
                                         ByRef lEventUserInfo As Integer, _
                                         ByRef sEventStr As String, _
                                         ByRef sEventUser As String, _
                                         ByRef sEventActDate As String, _
                                         ByRef sEventActTime As String, _
                                         ByRef sEventActDataType As String _
                                         )
        Dim x As Integer = 10
        Dim sb As New Text.StringBuilder

        Dim lHandleFile As Integer
        Dim dEventDate As Date
        Dim sEventTimeWithMsec As String
        Dim sEventTimeEasy As String
        Dim sEventActTimeWithMsec As String
        Dim sEventActTimeEasy As String


        x = 20
        sb.Append("DllDXADVFileAccess.DXADVGetEventInfo").AppendLine()
        x = 30
        sb.Append(sFileName).AppendLine()
        x = 50


        x = 40

        Try
            x = 60
            ' Both message string values are cleared before the native call fills them.
            msgStr.Value = ""
            x = 70
            userName.Value = ""

            x = 80
            lHandleFile = lhandle
            x = 90
            If lhandle = 0 Then
                DllDXADVOpenReadFile(sFileName, lHandleFile)
            End If
            '*******************************/
            '   Get Connection Information */
            '******************************/
            x = 100
            DllDXADVGetCnctInfo(lHandleFile,
                                serialNo.Value, startDataNo, endDataNo, startTime, startmsec,
                                   endTime, endmsec, fileType, timeChangeCnt, startFactor,
                                   endFactor, GUID(0), FileNo)

            '*******************************/
            '     Get AlarmEvent Data      */
            '********************************/
            x = 110
            ' Fills dataIdx, userName, msgNo, msgStr, action, writeGroup and both time pairs in
            ' the shared fields from message EventNo.
            DllDXADVGetMessage(lHandleFile,
                                    EventNo, dataIdx, userName.Value, msgNo, msgStr.Value,
                                    action, writeGroup, msgTime, msgmsec, actTime, actmsec)
            x = 120
            lEventScanNo = dataIdx
            x = 130
            ' The native message number is shifted by one, so a raw 0 is reported as message 1.
            lEventMessageNo = msgNo + 1
            x = 140
            ' The message text and user name go through the same character filter as channel names
            ' and are then trimmed, so padding at either end is removed.
            sEventStr = Trim(fkt_StrFilter(msgStr.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
            x = 150
            sEventUser = Trim(fkt_StrFilter(userName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
            x = 160
            ' The raw action code is returned unchanged, and its text label is returned separately
            ' in sEventDataType.
            lEventUserInfo = action
            x = 170
            ' Codes 0 and 1 both give "Key entry". 2, 3 and 4 give remote, communication and event
            ' entry, and anything else gives "unknown".
            Select Case action
                Case 0
                    sEventDataType = "Key entry"
                    x = 180
                Case 1
                    sEventDataType = "Key entry"
                    x = 190
                Case 2
                    sEventDataType = "Remote entry"
                    x = 200
                Case 3
                    sEventDataType = "Communication entry"
                    x = 210
                Case 4
                    sEventDataType = "Event entry"
                    x = 220
                Case Else
                    sEventDataType = "unknown"
                    x = 230
            End Select
            x = 240
            x = 250

            x = 260
            ' Here the caller's sEventTime is passed in the ninth argument slot, and the two local
            ' time strings take the seventh and eighth slots.
            ConvertRecorderTimeInSecToDateTime(msgTime, msgmsec, dEventDate, 0, timeChangeCnt, sEventDate, sEventTimeWithMsec, sEventTimeEasy, sEventTime, "", 0)

            x = 270
            x = 280
            ' The action time pair is converted the same way into sEventActDate and sEventActTime.
            ' dEventDate is reused as scratch output.
            ConvertRecorderTimeInSecToDateTime(actTime, actmsec, dEventDate, 0, timeChangeCnt, sEventActDate, sEventActTimeWithMsec, sEventActTimeEasy, sEventActTime, "", 0)

            x = 290
            If lhandle = 0 Then
                DllDXADVCloseFile(lHandleFile)
            End If
            x = 300
        Catch ex As Exception
            If lhandle = 0 Then
                DllDXADVCloseFile(lHandleFile)
            End If
            x = 310
            sb.Append("Error line: " & x).AppendLine()
            x = 320
            sb.Append(ex.ToString).AppendLine()
            x = 330
            clsLog.Eventlog(sb, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            x = 340
        End Try
    End Sub ' end of sub DXADVGetEventInfo

    ''' <summary>
    ''' Builds a cls_ListEvents for every stored message, from index 0 to messageNum - 1, with text,
    ''' user, action label, times and a fixed group of 0/"ALL". A nonzero lhandle is used as is;
    ''' zero makes the function open and close sFileName itself.
    ''' </summary>
    Friend Function DXADVGetEventInfoEx(ByVal lhandle As Integer, _
                                         ByVal sFileName As String, _
                                         Optional ByRef bDemoVersion As Boolean = True _
                                         ) As List(Of cls_ListEvents)
        Dim x As Integer = 10
        x = 20

        Dim cEventVals As cls_ListEvents
        Dim listEventVals As New List(Of cls_ListEvents)
        Dim lHandleFile As Integer
        Dim dEventDate As Date

        x = 30
        Dim sb As New Text.StringBuilder

        x = 40
        sb.Append("DllDXADVFileAccess.DXADVGetEventInfoEx").AppendLine()
        x = 50
        sb.Append(sFileName).AppendLine()
        x = 60

        Dim EventCnt As Integer
        x = 70
        Try
            x = 80
            Dim iMaxCnt As Integer = 0
            x = 90
            msgStr.Value = ""
            x = 100
            userName.Value = ""
            x = 110
            lHandleFile = lhandle
            x = 120
            If lhandle = 0 Then
                DllDXADVOpenReadFile(sFileName, lHandleFile)
            End If
            '*******************************/
            '   Get Connection Information */
            '******************************/
            x = 130
            DllDXADVGetCnctInfo(lHandleFile,
                                     serialNo.Value, startDataNo, endDataNo, startTime, startmsec,
                                        endTime, endmsec, fileType, timeChangeCnt, startFactor,
                                        endFactor, GUID(0), FileNo)

            '*******************************/
            '     Get AlarmEvent Data      */
            '********************************/
            x = 140
            ' The message count drives the loop, so a file with zero messages returns an empty
            ' list.
            DllDXADVGetMessageNum(lHandleFile, messageNum)
            x = 150
            iMaxCnt = messageNum
            x = 160
            listEventVals.Clear()

            x = 170
            For EventCnt = 0 To iMaxCnt - 1
                x = 180
                cEventVals = New cls_ListEvents
                ' Each record starts with cleared string values before the native call fills them.
                userName.Value = ""
                msgStr.Value = ""
                x = 190
                DllDXADVGetMessage(lHandleFile,
                                        EventCnt, dataIdx, userName.Value, msgNo, msgStr.Value,
                                        action, writeGroup, msgTime, msgmsec, actTime, actmsec)
                x = 200
                ' EventNo keeps the zero-based native index, while lEventMessageNo below is the
                ' one-based message number.
                cEventVals.EventNo = EventCnt
                x = 210
                cEventVals.lEventScanNo = dataIdx
                x = 220
                cEventVals.lEventMessageNo = msgNo + 1
                x = 230
                ' The text and user name are filtered against the same character set and trimmed,
                ' the same as in DXADVGetEventInfo.
                cEventVals.sEventStr = Trim(fkt_StrFilter(msgStr.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
                x = 240
                cEventVals.sEventUser = Trim(fkt_StrFilter(userName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
                x = 250
                cEventVals.lEventUserInfo = action
                x = 260
                ' The action code is stored raw in lEventUserInfo and as a label here, with the
                ' same mapping as DXADVGetEventInfo.
                Select Case action
                    Case 0
                        cEventVals.sEventActDataType = "Key entry"
                        x = 270
                    Case 1
                        cEventVals.sEventActDataType = "Key entry"
                        x = 280
                    Case 2
                        cEventVals.sEventActDataType = "Remote entry"
                        x = 290
                    Case 3
                        cEventVals.sEventActDataType = "Communication entry"
                        x = 300
                    Case 4
                        cEventVals.sEventActDataType = "Event entry"
                        x = 310
                    Case Else
                        cEventVals.sEventActDataType = "unknown"
                        x = 320
                End Select
                x = 330
                x = 340

                ' Fills the record's date, time-with-milliseconds and time strings from the
                ' message time, using timeChangeCnt from the connection info read above.
                ConvertRecorderTimeInSecToDateTime(msgTime, msgmsec, dEventDate, 0, timeChangeCnt,
                                                   cEventVals.sEventDate, cEventVals.sEventTimeWithMsec, cEventVals.sEventTime, "", "", 0)
                x = 350
                ' The raw recorder seconds are kept so records can be compared or sorted
                ' numerically.
                cEventVals.lTimeInSec = msgTime
                x = 360
                ' For the milliseconds field the seconds are followed by the milliseconds padded to
                ' three digits, which equals seconds * 1000 + milliseconds. For example, 1000 s and
                ' 7 ms give "1000" & "007", which is 1000007.
                cEventVals.lTimeInMSec = CLng(msgTime.ToString & msgmsec.ToString("000"))
                x = 370
                ' For the action time only the date and time strings are kept; the other string
                ' slots receive empty literals.
                ConvertRecorderTimeInSecToDateTime(actTime, actmsec, dEventDate, 0, timeChangeCnt,
                                                   cEventVals.sEventActDate, cEventVals.sEventActTime, "", "", "", 0)
                x = 380
                ' Every record is given group 0 named "ALL"; the writeGroup value read from the
                ' file is not copied into it.
                cEventVals.lEventGroupID = 0
                x = 390
                cEventVals.sEventGroupName = "ALL"

                x = 400
                listEventVals.Add(cEventVals)
                x = 410
            Next
            ' Unlike the other readers, this function closes the file after End Try, so the
            ' self-opened handle is released exactly once on both the normal and the error path.
            x = 420
        Catch ex As Exception
            x = 430
            sb.Append("Error line: " & x).AppendLine()
            x = 440
            sb.Append(ex.ToString).AppendLine()
            x = 450
            ' The log entry holds the method name, the file name, the checkpoint text and the full
            ' exception text.
            clsLog.Eventlog(sb, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            x = 460
        End Try
        x = 470
        If lhandle = 0 Then
            DllDXADVCloseFile(lHandleFile)
        End If
        x = 480
        ' After an error the list holds the records completed before the failing message.
        Return listEventVals

    End Function

#End Region

End Module
