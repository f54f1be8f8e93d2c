' Reads the signature records and the calibration-curve points of recorder data files through
' DllGXFileAccess and turns them into lists of cls_ListSign and cls_ListCC1Data. Each function
' accepts an open handle, or 0 to open the named file itself and close it again before returning.
' Each first reads file-wide header values into shared DllGXFileAccess fields and then reads
' per-item values that depend on them, so the header calls must come first. An exception is logged
' with the Erl label and the file name, and the list built up to that point is still returned.
Partial Friend Module DllGXFileAccessFkt

    ''' <summary>
    ''' Returns one cls_ListSign per signature stored in the file, in file order, with SignNo
    ''' counting from 1. A file with no signatures, or a failure before the loop, gives an empty
    ''' list rather than Nothing.
    ''' </summary>
    Friend Function GXGetSignEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListSign)

        Dim iSignatureIdx As Integer
        Dim lSignatureNum As Integer
        Dim lSignatureStatus As Integer
        Dim SignatureUser As String
        Dim SignatureKommentar As String
        Dim SignatureGroup As String
        ' Only the low part of this time value is used, both for the date conversion and for the
        ' numeric time fields.
        Dim lSignatureTimeSec As DllGXFileAccess.GXFATime64
        Dim lSignatureTimeMsec As Integer
        Dim dSignatureDateTime As Date

        Dim ls_SignInfo As cls_ListSign

        Dim lstSignInfo As List(Of cls_ListSign)
        ' Holds the function and file name from the start, so the log entry written by the Catch
        ' identifies the source even when the failure happens early.
        Dim sError As System.Text.StringBuilder
        Dim lFileHandle As Integer

10:
20:     lstSignInfo = New List(Of cls_ListSign)
30:
40:     SignatureUser = ""
50:     SignatureKommentar = ""
60:     SignatureGroup = ""
70:
80:
90:
100:    sError = New System.Text.StringBuilder
110:    sError.Append("DLLGXFileAccessFkt.GXGetSignEx").AppendLine()
120:    sError.Append(sFileName).AppendLine()
130:
140:
        Try
150:        lFileHandle = lhandle
160:        If lhandle = 0 Then
                ' lFileHandle starts as 0 here, and the later calls use whatever handle the open
                ' call leaves in it; the matching close after the Try runs only in this same case.
                DllGXFileAccess.DllGXFAOpenFile(sFileName, lFileHandle)
            Else
            End If

            ' Needed before the signature loop because the conversion call reads
            ' DllGXFileAccess.dstFlag and gxTimeZone from here. All outputs go into shared fields,
            ' which replaces any header values read earlier for another file.
            dy_iErrStatus = DllGXFileAccess.DllGXFAGetCommonInfo(lFileHandle, DllGXFileAccess.modeCode, DllGXFileAccess.fileHeader, DllGXFileAccess.dataNum, DllGXFileAccess.scanInterval, DllGXFileAccess.dstFlag, DllGXFileAccess.gxTimeZone, DllGXFileAccess.logDigit, DllGXFileAccess.crcStatus, DllGXFileAccess.trigIdx, DllGXFileAccess.trigTimeSec, DllGXFileAccess.trigTimeMsec)
170:        DllGXFileAccess.DllGXFAGetSignatureNum(lFileHandle, lSignatureNum)
180:        lstSignInfo.Clear()
190:        If lSignatureNum > 0 Then
200:            For iSignatureIdx = 0 To lSignatureNum - 1
210:                Call DllGXFileAccess.DllGXFAGetSignatureInfo(lFileHandle, iSignatureIdx, lSignatureStatus, SignatureUser, SignatureGroup, SignatureKommentar, lSignatureTimeSec, lSignatureTimeMsec)
220:                ls_SignInfo = New cls_ListSign()
230:                ls_SignInfo.SignNo = iSignatureIdx + 1
240:                ls_SignInfo.lSignStatus = lSignatureStatus
250:                Select Case lSignatureStatus
                        ' Status codes map as -1 unsigned, 1 pass, 2 fail. Any other value, 0
                        ' included, becomes "unknown", while lSignStatus keeps the raw number.
                        Case -1
                            ls_SignInfo.sSignStatus = "Unsigned"
260:
                        Case 1
                            ls_SignInfo.sSignStatus = "Pass"
270:
                        Case 2
                            ls_SignInfo.sSignStatus = "Fail"
280:
                        Case Else
                            ls_SignInfo.sSignStatus = "unknown"
290:
                    End Select
300:                ls_SignInfo.sSignComment = SignatureKommentar
310:                ls_SignInfo.sSignUser = SignatureUser
320:
330:                Call ConvertSmartDacRecorderTimeInSecToDateTime(lSignatureTimeSec.low, lSignatureTimeMsec, dSignatureDateTime, DllGXFileAccess.dstFlag, DllGXFileAccess.gxTimeZone, ls_SignInfo.sSignDate, ls_SignInfo.sSignTimeWithMsec, ls_SignInfo.sSignTime, "", "", 0)

370:
                    ' lSignatureTimeMsec holds the milliseconds, lSignatureTimeSec.low the
                    ' seconds. The time in ms is the seconds followed by the milliseconds padded to
                    ' three digits, so 1700000000 s and 42 ms give 1700000000042. A negative
                    ' millisecond value gives text that is no number; then both fields fall back
                    ' to 0.
                    Try
380:                    ls_SignInfo.lTimeInSec = lSignatureTimeSec.low
390:                    ls_SignInfo.lTimeInMSec = CLng(lSignatureTimeSec.low.ToString & lSignatureTimeMsec.ToString("000"))
400:
                    Catch ex As Exception
410:                    ls_SignInfo.lTimeInSec = 0
420:                    ls_SignInfo.lTimeInMSec = 0
430:
                    End Try
440:                lstSignInfo.Add(ls_SignInfo)
450:
                Next iSignatureIdx
460:
            End If
470:
        Catch ex As Exception
480:        sError.Append("Error line: " & Err.Erl).AppendLine()
490:        sError.Append(ex.ToString()).AppendLine()
500:        clsLog.Eventlog(sError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
510:
        End Try

520:    If lhandle = 0 Then
            ' Placed after the Try, so a file opened here is closed even when reading failed
            ' partway. A handle supplied by the caller stays open.
            DllGXFileAccess.DllGXFACloseFile(lFileHandle)
        Else
        End If

530:    Return lstSignInfo

    End Function

    ''' <summary>
    ''' Returns one cls_ListCC1Data per calibration point of each selected channel. Records are
    ''' ordered by channel selection and then by point index, SETCount counts from 0, and both
    ''' values are scaled by AddDecimal with the channel's deciPos. Channels are selected by a
    ''' derived channel number. With no lists, the first measNum channels are taken; an include list
    ''' keeps only listed numbers; an exclude list keeps all other numbers.
    ''' </summary>
    Public Function GXGetCC1Data(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListCC1Data)

        Dim cc1_ListRecord As cls_ListCC1Data
        Dim lFileHandle As Integer
        Dim lcount As Integer
        Dim sError As System.Text.StringBuilder
        Dim lstCC1Data As List(Of cls_ListCC1Data)
        Dim chIdx As Integer
        Dim chIdx2 As Integer
        Dim chCount As Integer
        Dim lValidFlag As Integer
        Dim lAllCahnnelAnalogNum As Integer
        Dim lcalibFactorCnt As Integer
        Dim lStartMSec As Integer
        Dim lTrueValue As Integer
        Dim lMeasValue As Integer
        ' Has no size until the first ReDim Preserve in a selection loop. When no channel is
        ' selected, it stays unallocated, but chCount is then 0, so the calibration loop never
        ' reads it.
        Dim ChannelNo() As Integer

10:
20:     lstCC1Data = New List(Of cls_ListCC1Data)
30:
40:
50:
60:     sError = New System.Text.StringBuilder
70:     sError.Append("DLLGXFileAccessFkt.DXADVGetCC1Data").AppendLine()
80:     sError.Append(sFileName).AppendLine()
90:     chIdx = 0
100:    chIdx2 = 0
110:
120:
130:
        Try
140:        lFileHandle = lhandle
150:        If lhandle = 0 Then
                ' As in GXGetSignEx, opening happens only for a 0 handle, and the close after the
                ' Try mirrors that test.
                dy_iErrStatus = DllGXFileAccess.DllGXFAOpenFile(sFileName, lFileHandle)
            Else
            End If

160:
170:
180:
190:
200:
210:
220:
230:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetConnectInfo(lFileHandle, DllGXFileAccess.fileSerial, DllGXFileAccess.fileType, DllGXFileAccess.guid(0), DllGXFileAccess.fileguid(0), DllGXFileAccess.hardwareID, DllGXFileAccess.timeChangeFlag, DllGXFileAccess.startSerial, DllGXFileAccess.endSerial, DllGXFileAccess.startTimeSec, lStartMSec, DllGXFileAccess.endTimeSec, DllGXFileAccess.endTimeMsec, DllGXFileAccess.startFactor, DllGXFileAccess.endFactor)
240:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetCommonInfo(lFileHandle, DllGXFileAccess.modeCode, DllGXFileAccess.fileHeader, DllGXFileAccess.dataNum, DllGXFileAccess.scanInterval, DllGXFileAccess.dstFlag, DllGXFileAccess.gxTimeZone, DllGXFileAccess.logDigit, DllGXFileAccess.crcStatus, DllGXFileAccess.trigIdx, DllGXFileAccess.trigTimeSec, DllGXFileAccess.trigTimeMsec)

250:        Select Case DllGXFileAccess.fileType
                Case 1
260:
                Case 2
270:
            End Select
280:
290:
300:

310:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelNumInfo(lFileHandle, DllGXFileAccess.measNum, DllGXFileAccess.mathNum, DllGXFileAccess.commNum)

320:
            Dim MeasCount As Integer = DllGXFileAccess.measNum
330:
            Dim MathCount As Integer = DllGXFileAccess.mathNum
340:
            ' Only the communication count is clamped, so a negative commNum counts as 0 in the
            ' include and exclude loop bounds. For example, meas 10, math 4, comm -1 gives loops
            ' over 14 channels.
            Dim CommCount As Integer = IIf(DllGXFileAccess.commNum >= 0, DllGXFileAccess.commNum, 0)
350:
360:        lAllCahnnelAnalogNum = DllGXFileAccess.measNum + DllGXFileAccess.mathNum + DllGXFileAccess.commNum
370:
            ' ChannelIndexes holds each channel's 0-based index in the file as text, and the
            ' calibration loop reads it back with Val for the DLL calls. These arrays start with
            ' one slot and index starts at -1, so the first accepted channel lands in slot 0 and
            ' ReDim Preserve only grows them after that.
            Dim ChannelIndexes(0) As String
380:
            Dim ChannelAccuracy(0) As Integer
390:
            Dim ChannelDataType(0) As Integer
400:
            Dim ChannelType(0) As Integer
410:
            Dim ChannelValue(0) As Object
420:
            Dim ChannelTrueValue(0) As Object
430:
440:
            ' Last filled slot of the parallel channel arrays. Each selection branch resets it to
            ' -1 and then fills slot 0, 1, 2 and so on, so ChannelIndexes, ChannelNo,
            ' ChannelAccuracy and ChannelDataType always have the same length.
            Dim index As Integer
450:        index = -1
460:
            'Alle anzeigen
470:
            'für die NULL Geschichte
480:        If IsNothing(sIncludeChannel) And IsNothing(sExcludeChannel) Then
490:            For chIdx = 0 To MeasCount - 1
500:                chIdx2 = chIdx
510:                dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelInfo(lFileHandle, chIdx2, DllGXFileAccess.chType, DllGXFileAccess.dataType, DllGXFileAccess.deciPos, DllGXFileAccess.scaleFmt, DllGXFileAccess.linearMin, DllGXFileAccess.linearMax, DllGXFileAccess.logMin, DllGXFileAccess.logMax, DllGXFileAccess.chColor, DllGXFileAccess.channelName, DllGXFileAccess.tagNo, DllGXFileAccess.tagComment, DllGXFileAccess.unit, DllGXFileAccess.low, DllGXFileAccess.high)
520:
                    ' This branch covers only the first MeasCount channels, and each one is
                    ' accepted. The channel number comes from the filtered name. Names starting
                    ' with "CHA" get 1000 plus the digits that fkt_StrFilter leaves, "CHC" gets
                    ' 2000 plus them, and any other name gets the digits alone. For example, with
                    ' digits "05", "CHC05" gives 2005. A name with no digits gives Val("") = 0.
                    Dim s_help As String
                    s_help = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.channelName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                    Dim lChannelno As Integer
530:                If s_help.StartsWith("CHA") Then
540:                    lChannelno = 1000 + Val(DllDXFileAccess.fkt_StrFilter(s_help, "0123456789", True))
550:
                    ElseIf s_help.StartsWith("CHC") Then
560:                    lChannelno = 2000 + Val(DllDXFileAccess.fkt_StrFilter(s_help, "0123456789", True))
570:
                    Else
580:                    lChannelno = Val(DllDXFileAccess.fkt_StrFilter(s_help, "0123456789", True))
590:
                    End If

600:                index = index + 1
610:                ReDim Preserve ChannelIndexes(index)
620:                ReDim Preserve ChannelAccuracy(index)
630:                ReDim Preserve ChannelDataType(index)
640:                ReDim Preserve ChannelNo(index)
650:                ChannelNo(index) = lChannelno
660:                ChannelIndexes(index) = chIdx2
670:                ChannelDataType(index) = DllGXFileAccess.dataType
680:                ChannelAccuracy(index) = DllGXFileAccess.deciPos
690:                ReDim Preserve ChannelType(index)
700:                ChannelType(index) = DllGXFileAccess.chType
710:                ReDim Preserve ChannelValue(index)
720:                ReDim Preserve ChannelTrueValue(index)
730:
                Next chIdx
740:
            End If

750:        If Not IsNothing(sIncludeChannel) Then
760:            index = -1
770:
                ' Channels are matched by comparing the derived number as text with the list
                ' entries. "1012" matches only the exact entry "1012", not "01012" or " 1012".
                ' This loop spans measurement, math and communication channels, using the clamped
                ' communication count.
                Dim s_include As List(Of String) = clsConvert.ConvArray2ListObject(sIncludeChannel)
780:            For chIdx = 1 To MathCount + MeasCount + CommCount
790:                chIdx2 = chIdx - 1
800:                dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelInfo(lFileHandle, chIdx2, DllGXFileAccess.chType, DllGXFileAccess.dataType, DllGXFileAccess.deciPos, DllGXFileAccess.scaleFmt, DllGXFileAccess.linearMin, DllGXFileAccess.linearMax, DllGXFileAccess.logMin, DllGXFileAccess.logMax, DllGXFileAccess.chColor, DllGXFileAccess.channelName, DllGXFileAccess.tagNo, DllGXFileAccess.tagComment, DllGXFileAccess.unit, DllGXFileAccess.low, DllGXFileAccess.high)
810:
                    ' Same number derivation as the unfiltered branch, so both branches use one
                    ' numbering for the same channel.
                    Dim s_help As String
                    s_help = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.channelName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                    Dim lChannelno As Integer
820:                If s_help.StartsWith("CHA") Then
830:                    lChannelno = 1000 + Val(DllDXFileAccess.fkt_StrFilter(s_help, "0123456789", True))
840:
                    ElseIf s_help.StartsWith("CHC") Then
850:                    lChannelno = 2000 + Val(DllDXFileAccess.fkt_StrFilter(s_help, "0123456789", True))
860:
                    Else
870:                    lChannelno = Val(DllDXFileAccess.fkt_StrFilter(s_help, "0123456789", True))
880:
                    End If
890:                If s_include.Contains(lChannelno.ToString) Then
900:                    index = index + 1
910:                    ReDim Preserve ChannelIndexes(index)
920:                    ReDim Preserve ChannelAccuracy(index)
930:                    ReDim Preserve ChannelDataType(index)
940:                    ReDim Preserve ChannelNo(index)
950:                    ChannelNo(index) = lChannelno
960:                    ChannelIndexes(index) = chIdx2
970:                    ChannelDataType(index) = DllGXFileAccess.dataType
980:                    ChannelAccuracy(index) = DllGXFileAccess.deciPos
990:                    ReDim Preserve ChannelType(index)
1000:                   ChannelType(index) = DllGXFileAccess.chType
1010:
                    End If
1020:
                Next chIdx
1030:
            End If

1040:       If Not IsNothing(sExcludeChannel) Then
1050:           index = -1
1060:
                ' Runs after the include branch and resets index to -1. When both lists are given,
                ' its selection replaces the include result, and any channel whose number is not
                ' excluded is taken. For example, excluding "1012" still keeps every other
                ' channel, even ones missing from the include list.
                Dim s_exclude As List(Of String) = clsConvert.ConvArray2ListObject(sExcludeChannel)
1070:           For chIdx = 1 To MathCount + MeasCount + CommCount
1080:               chIdx2 = chIdx - 1
1090:               dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelInfo(lFileHandle, chIdx2, DllGXFileAccess.chType, DllGXFileAccess.dataType, DllGXFileAccess.deciPos, DllGXFileAccess.scaleFmt, DllGXFileAccess.linearMin, DllGXFileAccess.linearMax, DllGXFileAccess.logMin, DllGXFileAccess.logMax, DllGXFileAccess.chColor, DllGXFileAccess.channelName, DllGXFileAccess.tagNo, DllGXFileAccess.tagComment, DllGXFileAccess.unit, DllGXFileAccess.low, DllGXFileAccess.high)
1100:
                    ' Same derivation again, so a number in the exclude list refers to the same
                    ' channel as in the other branches.
                    Dim s_help As String
                    s_help = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.channelName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                    Dim lChannelno As Integer
1110:               If s_help.StartsWith("CHA") Then
1120:                   lChannelno = 1000 + Val(DllDXFileAccess.fkt_StrFilter(s_help, "0123456789", True))
1130:
                    ElseIf s_help.StartsWith("CHC") Then
1140:                   lChannelno = 2000 + Val(DllDXFileAccess.fkt_StrFilter(s_help, "0123456789", True))
1150:
                    Else
1160:                   lChannelno = Val(DllDXFileAccess.fkt_StrFilter(s_help, "0123456789", True))
1170:
                    End If
1180:               If Not s_exclude.Contains(lChannelno.ToString) Then
1190:                   index = index + 1
1200:                   ReDim Preserve ChannelIndexes(index)
1210:                   ReDim Preserve ChannelAccuracy(index)
1220:                   ReDim Preserve ChannelDataType(index)
1230:                   ReDim Preserve ChannelNo(index)
1240:                   ChannelNo(index) = lChannelno
1250:                   ChannelIndexes(index) = chIdx2
1260:                   ChannelDataType(index) = DllGXFileAccess.dataType
1270:                   ChannelAccuracy(index) = DllGXFileAccess.deciPos
1280:                   ReDim Preserve ChannelType(index)
1290:                   ChannelType(index) = DllGXFileAccess.chType
1300:
                    End If
1310:
                Next chIdx
1320:
            End If

1330:       lstCC1Data.Clear()

            ' index is the last slot filled; with no channel chosen it stays -1 and nothing is read.
1340:       chCount = index + 1
1350:
1360:
            'für jeden Wert noch kalibkurve checken
1370:       For chIdx = 0 To chCount - 1
1380:           DllGXFileAccess.chIdxInFile = CInt(Val(ChannelIndexes(chIdx)))
1390:           DllGXFileAccess.DllGXFAGetChannelCalibInfo(lFileHandle, DllGXFileAccess.chIdxInFile, lValidFlag, lcalibFactorCnt)
1400:           For lcount = 0 To lcalibFactorCnt - 1
1410:               cc1_ListRecord = New cls_ListCC1Data()
1420:               DllGXFileAccess.DllGXFAGetChannelCalibValue(lFileHandle, DllGXFileAccess.chIdxInFile, lcount, lTrueValue, lMeasValue)
1430:               cc1_ListRecord.ChannelNo = ChannelNo(chIdx)
1440:               cc1_ListRecord.SETCount = lcount
1450:               cc1_ListRecord.MeasuredValue = AddDecimal(lMeasValue, ChannelAccuracy(chIdx))
1460:               cc1_ListRecord.TrueValue = AddDecimal(lTrueValue, ChannelAccuracy(chIdx))
1470:               lstCC1Data.Add(cc1_ListRecord)
1480:
                Next
1490:
            Next chIdx
1500:
        Catch ex As Exception
1510:       sError.Append("Error line: " & Err.Erl).AppendLine()
1520:       sError.Append(ex.ToString()).AppendLine()
1530:       clsLog.Eventlog(sError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1540:
        End Try

1550:   If lhandle = 0 Then
            ' Runs after the Try, so a file opened by this function is closed even after a logged
            ' error, and the calibration points read up to that point are returned. A handle from
            ' the caller stays open for further reads.
            DllGXFileAccess.DllGXFACloseFile(lFileHandle)
        Else
        End If

1560:   Return lstCC1Data
    End Function

End Module
