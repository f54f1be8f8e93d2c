#Region "Imports"

Imports System.Text

#End Region


Partial Module DllGXFileAccessFkt


    '################################################################################
    '    GXGetMeasDataEx
    '################################################################################
    Friend Function GXGetMeasDataEx(ByVal lhandle As Integer, ByVal sFileName As String, _
                                ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, _
                                Optional ByRef sIncludeChannel() As String = Nothing, _
                                Optional ByRef sExcludeChannel() As String = Nothing, _
                                Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
10:     Dim slog As New StringBuilder

20:     slog.Append("DLLGXFileAccessFkt.GXGetMeasDataEx").AppendLine()
30:     slog.Append(sFileName).AppendLine()

40:     Dim iFileHandle As Integer = 0

        'ziel datentabelle
50:
60:     Dim gxMeasDatas As New List(Of cls_ListMeasurementValues)

70:     Dim gxMeasData As New cls_ListMeasurementValues

        'geamte MessungsInfos
80:     Dim gxMeasInfo As cls_ListMeasurementChannelInfo
90:     Dim gxMeasInfos As New List(Of cls_ListMeasurementChannelInfo) 'mit allen Messmöglichkeiten

100:    Dim i As Integer = 0
110:    Dim j As Integer = 0
120:    Dim k As Integer = 0
130:    Dim channelindex As Integer

140:
        ' The header reads must come first: GetConnectInfo fills startSerial and startTimeSec,
        ' GetCommonInfo fills fileType, dataNum and scanInterval, and everything after depends on
        ' them. Each call stores its status in dy_iErrStatus, overwriting the previous one. Any
        ' exception up to the end of the channel loop is caught below, logged with Err.Erl,
        ' chIdxInFile, realNum, i, j and k, and not rethrown, so the returned list holds every
        ' record added before the failure. The ByRef date and time arrays are only replaced after
        ' the channel list is built, so an earlier failure leaves the caller's arrays as passed.
        Try
            ' '' ''----------------------------------------------------------------------------
            ' '' ''GXFileアクセス処理 (GXtoX.Excel で実装された流用ルーチン）
            ' '' ''------------------------------------------------------------------------------
            ' '' ''●●OpenFile    ファイルを開く┳●GetConnectInfo      接続情報の取得
            ' '' ''                          　　　┣●GetCommonInfo　共通情報の取得
            ' '' ''                          　　　┗●GetChannelNumInfo　チャネル数の取得　
            ' '' ''--------------------------------------------------------------------------------
150:        iFileHandle = lhandle
160:        If lhandle = 0 Then
                ' The handle is opened only in this case. The close at the end uses the same test,
                ' so a handle passed in by the caller is never closed here.
                dy_iErrStatus = DllGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
            End If

            ' Receive variables
170:
180:        Dim iStartTimeMsec As Integer
190:
200:        Dim scaninterval As Long = 0
210:        Dim startTimeISec As Long = 0
220:        Dim startTimeIMsec As Long = 0
            ' SmartDAC Recoder
230:        Dim bEventFile As Boolean = False

            'Common
            'GetConnectInfo
240:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetConnectInfo(iFileHandle, DllGXFileAccess.fileSerial, DllGXFileAccess.fileType, DllGXFileAccess.guid(0), DllGXFileAccess.fileguid(0), DllGXFileAccess.hardwareID, DllGXFileAccess.timeChangeFlag, DllGXFileAccess.startSerial, DllGXFileAccess.endSerial, DllGXFileAccess.startTimeSec, iStartTimeMsec, DllGXFileAccess.endTimeSec, DllGXFileAccess.endTimeMsec, DllGXFileAccess.startFactor, DllGXFileAccess.endFactor)
            'GetCommonInfo
250:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetCommonInfo(iFileHandle, DllGXFileAccess.modeCode, DllGXFileAccess.fileHeader, DllGXFileAccess.dataNum, DllGXFileAccess.scanInterval, DllGXFileAccess.dstFlag, DllGXFileAccess.gxTimeZone, DllGXFileAccess.logDigit, DllGXFileAccess.crcStatus, DllGXFileAccess.trigIdx, DllGXFileAccess.trigTimeSec, DllGXFileAccess.trigTimeMsec)

            ' Each sample takes the first event whose lEventStartIndex equals startSerial.low + j.
            ' List.Find stops at the first match, so further events on the same serial are not
            ' used. In demo mode the event fields are overwritten with 0 and "DEMO" for every
            ' sample, matched or not.
            Dim tmpEventList As cls_ListEvents
            ' Filled once from GXGetEventInfoEx before the channel loop and searched again for
            ' every sample of every channel.
            Dim tmpEventLists As List(Of cls_ListEvents)

            ' Reused for boolean channel data, then alarm data, then status data of the same
            ' channel. Each read replaces the previous array, so its contents must be copied into
            ' the per-sample arrays before the next call.
            Dim getcollected As Array
            ' Holds the result of DllGXFAGetShortDataEx for channel type 2. Each raw value is
            ' divided by dDecPoint = 10 ^ deciPos. For example, raw 12345 with deciPos 2 gives
            ' 123.45.
            Dim gliData As Array
            ' Holds the result of DllGXFAGetLongDataEx for all channel types other than 1 and 2,
            ' scaled by dDecPoint in the same way.
            Dim glData As Array

            'Wenn Smart DAC Recoder dann Abfragen
260:        Select Case DllGXFileAccess.fileType

                ' With fileType 1 the reading loops run to dataNum - 1. Boolean channels and
                ' non-linear channels (ilinScale other than 1) are then read as pairs: min at
                ' index 2j, max at 2j + 1. For example, sample 3 reads elements 6 and 7. Linear
                ' channels read the min of each pair (index 2j), and min and max are set equal.
                Case 1
                    ' The flag set here is passed to every data, alarm and status read in the
                    ' channel loop. It picks between the paired min/max branch (False) and the
                    ' one-value-per-sample branch (True). The event read takes bDemoVersion
                    ' instead. In both branches the alarm and status arrays are read at index j,
                    ' not 2j, for j from 0 to dataNum - 1. False is also the initial value, so
                    ' this assignment keeps the paired layout for fileType 1.
                    bEventFile = False
270:
                ' With fileType 2 every channel type gives one value per sample, and min equals
                ' max. The boolean and non-linear loops stop at realNum - 1, while the linear
                ' loops still run to dataNum - 1.
                Case 2
                    ' Any fileType other than 1 or 2 leaves this flag at its initial False, so
                    ' such files are read like fileType 1.
                    bEventFile = True
280:
            End Select

290:        scaninterval = DllGXFileAccess.scanInterval

300:        startTimeISec = DllGXFileAccess.startTimeSec.low

310:        startTimeIMsec = iStartTimeMsec

            'GetChannelNumInfo
320:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelNumInfo(iFileHandle, DllGXFileAccess.measNum, DllGXFileAccess.mathNum, DllGXFileAccess.commNum)

330:        Dim measNum As Integer = DllGXFileAccess.measNum

340:        Dim mathNum As Integer = DllGXFileAccess.mathNum

350:        Dim commNum As Integer = IIf(DllGXFileAccess.commNum >= 0, DllGXFileAccess.commNum, 0)

360:        Dim dataNum As Integer = DllGXFileAccess.dataNum

370:        Dim gxChNumI As Integer = DllGXFileAccess.measNum + _
                                        DllGXFileAccess.mathNum + _
                                        DllGXFileAccess.commNum

380:
390:
400:
410:
            ' The channel name is first reduced to the characters in the filter list. This
            ' filtered name is what is stored in sChannelName.
            Dim chnlName As String
            ' Channel number derived from the filtered name. Names starting with "CHA" get 1000
            ' plus their digits, names starting with "CHC" get 2000 plus their digits, and all
            ' others get their digits alone. For example, "CHA05" gives 1005, "CHC12" gives 2012
            ' and "012" gives 12. A name with no digits gives 0, or 1000 or 2000 with those
            ' prefixes. The include and exclude lists are compared with chnli.ToString, so entries
            ' must be written in this form, such as "1005" or "12", not "CHA05" or "012". If both
            ' lists are given, both passes run and append to the same list. A channel that is
            ' included and not excluded is then added twice.
            Dim chnli As Integer

            'erste Arbeitsschritt Kanäle ermitteln
            'alle oder gefilterte
420:        If IsNothing(sIncludeChannel) And IsNothing(sExcludeChannel) Then
                ' alle Analogen messkanäle einsammeln
430:            For i = 0 To (mathNum + measNum + commNum) - 1  'Die Arraystruktur in VB beginnt mit ‚0‘
440:                channelindex = i

450:                dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelInfo(iFileHandle, channelindex, DllGXFileAccess.chType, DllGXFileAccess.dataType, DllGXFileAccess.deciPos, DllGXFileAccess.scaleFmt, DllGXFileAccess.linearMin, DllGXFileAccess.linearMax, DllGXFileAccess.logMin, DllGXFileAccess.logMax, DllGXFileAccess.chColor, DllGXFileAccess.channelName, DllGXFileAccess.tagNo, DllGXFileAccess.tagComment, DllGXFileAccess.unit, DllGXFileAccess.low, DllGXFileAccess.high)

460:                chnlName = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.channelName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

470:                If chnlName.StartsWith("CHA") Then
480:                    chnli = 1000 + Val(DllDXFileAccess.fkt_StrFilter(chnlName, "0123456789", True))
490:
                    ElseIf chnlName.StartsWith("CHC") Then
500:                    chnli = 2000 + Val(DllDXFileAccess.fkt_StrFilter(chnlName, "0123456789", True))
510:
                    Else
520:                    chnli = Val(DllDXFileAccess.fkt_StrFilter(chnlName, "0123456789", True))
530:
                    End If

540:                gxMeasInfo = New cls_ListMeasurementChannelInfo()
550:                gxMeasInfo.iChannelIndex = channelindex
560:                gxMeasInfo.iChannelNo = chnli
570:                gxMeasInfo.iChannelTyp = DllGXFileAccess.dataType
580:                gxMeasInfo.iDecPointCount = DllGXFileAccess.deciPos
590:                gxMeasInfo.dDecPoint = 10 ^ DllGXFileAccess.deciPos
600:                gxMeasInfo.ilinScale = DllGXFileAccess.scaleFmt
610:                gxMeasInfo.iScaleMin = DllGXFileAccess.linearMin
620:                gxMeasInfo.iScaleMax = DllGXFileAccess.linearMax
630:                gxMeasInfo.iLogMin = DllGXFileAccess.logMin
640:                gxMeasInfo.iLogMax = DllGXFileAccess.logMax

650:                gxMeasInfo.sChannelName = chnlName
660:                gxMeasInfo.sChannelTAG = DllGXFileAccess.tagNo
670:                gxMeasInfo.sChannelTAGComment = DllGXFileAccess.tagComment
680:                gxMeasInfo.sChannelUnit = DllGXFileAccess.unit

690:                gxMeasInfos.Add(gxMeasInfo)

700:
                Next
710:
            End If

            'in der liste icludechannels sind die gewünschten kanäle aufgeführt
720:        If Not IsNothing(sIncludeChannel) Then
730:
740:            Dim includechannel As List(Of String) = clsConvert.ConvArray2ListObject(sIncludeChannel)

750:            For i = 1 To (mathNum + measNum + commNum)
760:                channelindex = i - 1
770:                dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelInfo(iFileHandle, channelindex, DllGXFileAccess.chType, DllGXFileAccess.dataType, DllGXFileAccess.deciPos, DllGXFileAccess.scaleFmt, DllGXFileAccess.linearMin, DllGXFileAccess.linearMax, DllGXFileAccess.logMin, DllGXFileAccess.logMax, DllGXFileAccess.chColor, DllGXFileAccess.channelName, DllGXFileAccess.tagNo, DllGXFileAccess.tagComment, DllGXFileAccess.unit, DllGXFileAccess.low, DllGXFileAccess.high)

780:                chnlName = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.channelName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
790:                If chnlName.StartsWith("CHA") Then
800:                    chnli = 1000 + Val(DllDXFileAccess.fkt_StrFilter(chnlName, "0123456789", True))
810:
                    ElseIf chnlName.StartsWith("CHC") Then
820:                    chnli = 2000 + Val(DllDXFileAccess.fkt_StrFilter(chnlName, "0123456789", True))
830:
                    Else
840:                    chnli = Val(DllDXFileAccess.fkt_StrFilter(chnlName, "0123456789", True))
850:
                    End If

                    'wenn im array includechannel dann messkanal holen sonst nicht
860:                If includechannel.Contains(chnli.ToString) Then

870:                    gxMeasInfo = New cls_ListMeasurementChannelInfo()
880:                    gxMeasInfo.iChannelIndex = channelindex
890:                    gxMeasInfo.iChannelNo = chnli
900:                    gxMeasInfo.iChannelTyp = DllGXFileAccess.dataType
910:                    gxMeasInfo.iDecPointCount = DllGXFileAccess.deciPos
920:                    gxMeasInfo.dDecPoint = 10 ^ DllGXFileAccess.deciPos
930:                    gxMeasInfo.ilinScale = DllGXFileAccess.scaleFmt
940:                    gxMeasInfo.iScaleMin = DllGXFileAccess.linearMin
950:                    gxMeasInfo.iScaleMax = DllGXFileAccess.linearMax
960:                    gxMeasInfo.iLogMin = DllGXFileAccess.logMin
970:                    gxMeasInfo.iLogMax = DllGXFileAccess.logMax

980:                    gxMeasInfo.sChannelName = chnlName
990:                    gxMeasInfo.sChannelTAG = DllGXFileAccess.tagNo
1000:                   gxMeasInfo.sChannelTAGComment = DllGXFileAccess.tagComment
1010:                   gxMeasInfo.sChannelUnit = DllGXFileAccess.unit

1020:                   gxMeasInfos.Add(gxMeasInfo)

1030:
                    End If

1040:
                Next
1050:
            End If

            'dies ist die liste aller channels die nicht gemessen werden sollen
1060:       If Not IsNothing(sExcludeChannel) Then
1070:
1080:           Dim excludechannel As List(Of String) = clsConvert.ConvArray2ListObject(sExcludeChannel)

1090:           For i = 1 To (mathNum + measNum + commNum)
1100:               channelindex = i - 1
1110:               dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelInfo(iFileHandle, channelindex, DllGXFileAccess.chType, DllGXFileAccess.dataType, DllGXFileAccess.deciPos, DllGXFileAccess.scaleFmt, DllGXFileAccess.linearMin, DllGXFileAccess.linearMax, DllGXFileAccess.logMin, DllGXFileAccess.logMax, DllGXFileAccess.chColor, DllGXFileAccess.channelName, DllGXFileAccess.tagNo, DllGXFileAccess.tagComment, DllGXFileAccess.unit, DllGXFileAccess.low, DllGXFileAccess.high)

1120:               chnlName = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.channelName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
1130:               If chnlName.StartsWith("CHA") Then
1140:                   chnli = 1000 + Val(DllDXFileAccess.fkt_StrFilter(chnlName, "0123456789", True))
1150:
                    ElseIf chnlName.StartsWith("CHC") Then
1160:                   chnli = 2000 + Val(DllDXFileAccess.fkt_StrFilter(chnlName, "0123456789", True))
1170:
                    Else
1180:                   chnli = Val(DllDXFileAccess.fkt_StrFilter(chnlName, "0123456789", True))
1190:
                    End If

                    'wenn excludchannel nicht enthählt
1200:               If Not excludechannel.Contains(chnli.ToString) Then

1210:                   gxMeasInfo = New cls_ListMeasurementChannelInfo()
1220:                   gxMeasInfo.iChannelIndex = channelindex
1230:                   gxMeasInfo.iChannelNo = chnli
1240:                   gxMeasInfo.iChannelTyp = DllGXFileAccess.dataType
1250:                   gxMeasInfo.iDecPointCount = DllGXFileAccess.deciPos
1260:                   gxMeasInfo.dDecPoint = 10 ^ DllGXFileAccess.deciPos
1270:                   gxMeasInfo.ilinScale = DllGXFileAccess.scaleFmt
1280:                   gxMeasInfo.iScaleMin = DllGXFileAccess.linearMin
1290:                   gxMeasInfo.iScaleMax = DllGXFileAccess.linearMax
1300:                   gxMeasInfo.iLogMin = DllGXFileAccess.logMin
1310:                   gxMeasInfo.iLogMax = DllGXFileAccess.logMax

1320:                   gxMeasInfo.sChannelName = chnlName
1330:                   gxMeasInfo.sChannelTAG = DllGXFileAccess.tagNo
1340:                   gxMeasInfo.sChannelTAGComment = DllGXFileAccess.tagComment
1350:                   gxMeasInfo.sChannelUnit = DllGXFileAccess.unit

1360:                   gxMeasInfos.Add(gxMeasInfo)

1370:
                    End If
1380:
                Next
1390:
            End If

1400:

            'startzeit messwert eintragen, messzeitpunkt
            '------------------------
1410:       Dim tmpi As Integer = dataNum
1420:
1430:       gxChNumI = gxMeasInfos.Count  ' Anzahl  bestimmten Kanäle

            '------------------------
1440:       Dim rMeasDatasMin(dataNum) As Double
1450:       Dim rMeasDatasMax(dataNum) As Double
1460:       Dim sMeasDatasMin(dataNum) As String
1470:       Dim sMeasDatasMax(dataNum) As String
1480:       Dim lTimeStampSec(dataNum) As Long
1490:       Dim lTimeStampMSec(dataNum) As Long
1500:       Dim lTimeStampAbsoluteMSecond(dataNum) As Long
            '------------------------
1510:       sDate = New String(dataNum) {}
1520:       sTime = New String(dataNum) {}
1530:       sTimeEasy = New String(dataNum) {}
1540:       sTimeMsec = New String(dataNum) {}
1550:
            '------------------------
1560:       Dim sDateTime(dataNum) As String
1570:       Dim iAlarmStatus(dataNum) As Byte
1580:       Dim iAlarmStatusTEMP(dataNum) As Integer

1590:
1600:       Dim DataDateTime As DateTime
1610:
            '------------------------

1620:       lTimeStampAbsoluteMSecond(0) = CLng(startTimeISec.ToString & startTimeIMsec.ToString("000"))

1630:       lTimeStampMSec(0) = startTimeIMsec

1640:       Dim timesec As Long = startTimeISec
1650:       Dim timemsec As Long = startTimeIMsec
1660:       ConvertSmartDacRecorderTimeInSecToDateTime(timesec, timemsec, DataDateTime, _
                                                       DllGXFileAccess.dstFlag, _
                                                       DllGXFileAccess.gxTimeZone, _
                                                       sDate(0), sTime(0), sTimeEasy(0), sDateTime(0), sTimeMsec(0), lTimeStampSec(0))

1670:       For i = 1 To dataNum - 1

1680:           lTimeStampAbsoluteMSecond(i) = lTimeStampAbsoluteMSecond(i - 1) + scaninterval

1690:           timesec = Left(lTimeStampAbsoluteMSecond(i).ToString, lTimeStampAbsoluteMSecond(i).ToString.Length - 3)

1700:           timemsec = Right(lTimeStampAbsoluteMSecond(i).ToString, 3)

1710:           ConvertSmartDacRecorderTimeInSecToDateTime(timesec, timemsec, DataDateTime, _
                                                           DllGXFileAccess.dstFlag, _
                                                           DllGXFileAccess.gxTimeZone, _
                                                           sDate(i), sTime(i), sTimeEasy(i), sDateTime(i), sTimeMsec(i), lTimeStampSec(i))
1720:           lTimeStampMSec(i) = timemsec

1730:
            Next
1740:
            '----------------------------------------------------------------------------------------------

            'jetzt die Events holen
1750:       tmpEventLists = New List(Of cls_ListEvents)
1760:       tmpEventLists = GXGetEventInfoEx(lhandle, sFileName, bDemoVersion)

1770:
1780:
1790:
            '----------------------------------------------------------------

            'Daten DIM zurücksetzen
1800:       ReDim rMeasDatasMin(dataNum)
1810:       ReDim rMeasDatasMax(dataNum)
1820:       ReDim sMeasDatasMin(dataNum)
1830:       ReDim sMeasDatasMax(dataNum)

            'nun das lesen der gfn files
1840:       For i = 0 To gxChNumI - 1

1850:           DllGXFileAccess.chIdxInFile = gxMeasInfos(i).iChannelIndex

1860:           gxMeasInfo = gxMeasInfos.FindLast(Function(value) value.iChannelIndex = DllGXFileAccess.chIdxInFile)
1870:           If bEventFile Then

1880:               If gxMeasInfo.iChannelTyp = 1 Then
1890:                   getcollected = DllGXFAGetBoolDataEx(iFileHandle, DllGXFileAccess.chIdxInFile, 0, tmpi, DllGXFileAccess.realNum, bEventFile)
                        '---
1900:                   For j = 0 To DllGXFileAccess.realNum - 1
1910:                       rMeasDatasMin(j) = Convert.ToInt32(getcollected.GetValue(j))
1920:                       rMeasDatasMax(j) = rMeasDatasMin(j)
1930:                       sMeasDatasMin(j) = rMeasDatasMin(j).ToString
1940:                       sMeasDatasMax(j) = rMeasDatasMax(j).ToString
1950:
                        Next
1960:
                    ElseIf gxMeasInfo.iChannelTyp = 2 Then

1970:                   gliData = DllGXFAGetShortDataEx(iFileHandle, DllGXFileAccess.chIdxInFile, 0, tmpi, DllGXFileAccess.realNum, bEventFile)

1980:                   If gxMeasInfo.ilinScale = 1 Then
1990:                       For j = 0 To dataNum - 1
2000:                           rMeasDatasMin(j) = Convert.ToInt32(gliData.GetValue(j)) / gxMeasInfo.dDecPoint
2010:                           rMeasDatasMax(j) = rMeasDatasMin(j)
2020:                           sMeasDatasMin(j) = rMeasDatasMin(j).ToString
2030:                           sMeasDatasMax(j) = rMeasDatasMax(j).ToString
2040:
                            Next
2050:
                        Else
                            ' nichtlinear
2060:                       For j = 0 To DllGXFileAccess.realNum - 1
2070:                           rMeasDatasMin(j) = Convert.ToInt32(gliData.GetValue(j)) / gxMeasInfo.dDecPoint
2080:                           rMeasDatasMax(j) = rMeasDatasMin(j)
2090:                           sMeasDatasMin(j) = rMeasDatasMin(j).ToString
2100:                           sMeasDatasMax(j) = rMeasDatasMax(j).ToString
2110:
                            Next
2120:
                        End If
2130:
                    Else

2140:                   glData = DllGXFAGetLongDataEx(iFileHandle, DllGXFileAccess.chIdxInFile, 0, tmpi, DllGXFileAccess.realNum, bEventFile)

2150:                   If gxMeasInfo.ilinScale = 1 Then
2160:                       For j = 0 To dataNum - 1
2170:                           rMeasDatasMin(j) = Convert.ToInt32(glData.GetValue(j)) / gxMeasInfo.dDecPoint
2180:                           rMeasDatasMax(j) = rMeasDatasMin(j)
2190:                           sMeasDatasMin(j) = rMeasDatasMin(j).ToString
2200:                           sMeasDatasMax(j) = rMeasDatasMax(j).ToString
2210:
                            Next
2220:
                        Else
                            ' nichtlinear
2230:                       For j = 0 To DllGXFileAccess.realNum - 1
2240:                           rMeasDatasMin(j) = Convert.ToInt32(glData.GetValue(j)) / gxMeasInfo.dDecPoint
2250:                           rMeasDatasMax(j) = rMeasDatasMin(j)
2260:                           sMeasDatasMin(j) = rMeasDatasMin(j).ToString
2270:                           sMeasDatasMax(j) = rMeasDatasMax(j).ToString
2280:
                            Next
2290:
                        End If
2300:
                    End If
2310:
                Else
2320:               k = 0

2330:               If gxMeasInfo.iChannelTyp = 1 Then
2340:                   getcollected = DllGXFAGetBoolDataEx(iFileHandle, DllGXFileAccess.chIdxInFile, 0, tmpi, DllGXFileAccess.realNum, bEventFile)
                        '---
2350:                   For j = 0 To dataNum - 1
2360:                       k = j * 2
2370:                       rMeasDatasMin(j) = Convert.ToInt32(getcollected.GetValue(k))
2380:                       rMeasDatasMax(j) = Convert.ToInt32(getcollected.GetValue(k + 1))
2390:                       sMeasDatasMin(j) = rMeasDatasMin(j).ToString
2400:                       sMeasDatasMax(j) = rMeasDatasMax(j).ToString
2410:
                        Next
2420:
                    ElseIf gxMeasInfo.iChannelTyp = 2 Then
2430:                   gliData = DllGXFAGetShortDataEx(iFileHandle, DllGXFileAccess.chIdxInFile, 0, tmpi, DllGXFileAccess.realNum, bEventFile)
2440:                   If gxMeasInfo.ilinScale = 1 Then
2450:                       For j = 0 To dataNum - 1
2460:                           rMeasDatasMin(j) = Convert.ToInt32(gliData.GetValue(j * 2)) / gxMeasInfo.dDecPoint
2470:                           rMeasDatasMax(j) = rMeasDatasMin(j)
2480:                           sMeasDatasMin(j) = rMeasDatasMin(j).ToString
2490:                           sMeasDatasMax(j) = rMeasDatasMax(j).ToString
2500:
                            Next
2510:
                        Else
2520:                       For j = 0 To dataNum - 1
2530:                           k = j * 2
2540:                           rMeasDatasMin(j) = Convert.ToInt32(gliData.GetValue(k)) / gxMeasInfo.dDecPoint
2550:                           rMeasDatasMax(j) = Convert.ToInt32(gliData.GetValue(k + 1)) / gxMeasInfo.dDecPoint
2560:                           sMeasDatasMin(j) = rMeasDatasMin(j).ToString
2570:                           sMeasDatasMax(j) = rMeasDatasMax(j).ToString
2580:
                            Next
2590:
                        End If
2600:
                    Else
2610:                   glData = DllGXFAGetLongDataEx(iFileHandle, DllGXFileAccess.chIdxInFile, 0, tmpi, DllGXFileAccess.realNum, bEventFile)

2620:                   If gxMeasInfo.ilinScale = 1 Then
2630:                       For j = 0 To dataNum - 1
2640:                           rMeasDatasMin(j) = Convert.ToInt32(glData.GetValue(j * 2)) / gxMeasInfo.dDecPoint
2650:                           rMeasDatasMax(j) = rMeasDatasMin(j)
2660:                           sMeasDatasMin(j) = rMeasDatasMin(j).ToString
2670:                           sMeasDatasMax(j) = rMeasDatasMax(j).ToString
2680:
                            Next
2690:
                        Else
2700:                       For j = 0 To dataNum - 1
2710:                           k = j * 2
2720:                           rMeasDatasMin(j) = Convert.ToInt32(glData.GetValue(k)) / gxMeasInfo.dDecPoint
2730:                           rMeasDatasMax(j) = Convert.ToInt32(glData.GetValue(k + 1)) / gxMeasInfo.dDecPoint
2740:                           sMeasDatasMin(j) = rMeasDatasMin(j).ToString
2750:                           sMeasDatasMax(j) = rMeasDatasMax(j).ToString
2760:
                            Next
2770:
                        End If
2780:
                    End If
2790:
                End If

                '----------------------------------------------------------------------------------------------------------------------
2800:

                'Alarm Daten abholen
2810:           getcollected = DllGXFAGetAlarmDataEx(iFileHandle, DllGXFileAccess.chIdxInFile, 0, tmpi, DllGXFileAccess.realNum, bEventFile)

2820:           For j = 0 To dataNum - 1
2830:               iAlarmStatus(j) = Convert.ToString(getcollected.GetValue(j))
2840:
                Next
2850:

2860:           getcollected = DllGXFAGetStatusEx(iFileHandle, DllGXFileAccess.chIdxInFile, 0, tmpi, DllGXFileAccess.realNum, bEventFile)
2870:           For j = 0 To dataNum - 1
2880:               iAlarmStatusTEMP(j) = Convert.ToInt32(getcollected.GetValue(j))
2890:
                Next
                '-----------------------------------------------------------------------------------------------------------------------

2900:           For j = 0 To dataNum - 1
2910:               gxMeasData = New cls_ListMeasurementValues

2920:               gxMeasData.lSerial = DllGXFileAccess.startSerial.low + j
2930:               tmpEventList = tmpEventLists.Find(Function(value) value.lEventStartIndex = DllGXFileAccess.startSerial.low + j)
2940:               If IsNothing(tmpEventList) Then
2950:                   gxMeasData.lEventMessageNo = 0
2960:                   gxMeasData.lEventUserInfo = 0
2970:                   gxMeasData.sEventStr = ""
2980:                   gxMeasData.sEventUser = ""
2990:                   gxMeasData.sEventActDataType = ""
3000:
                    Else
3010:                   gxMeasData.lEventMessageNo = tmpEventList.lEventMessageNo
3020:                   gxMeasData.lEventUserInfo = tmpEventList.lEventUserInfo
3030:                   gxMeasData.sEventStr = tmpEventList.sEventStr
3040:                   gxMeasData.sEventUser = tmpEventList.sEventUser
3050:                   gxMeasData.sEventActDataType = tmpEventList.sEventActDataType
3060:
                    End If
                    '------------------

                    'DEMO Version
3070:               If bDemoVersion And j Mod 5 = 0 Then
3080:                   rMeasDatasMin(j) = 0
3090:                   rMeasDatasMax(j) = 0
3100:                   sMeasDatasMin(j) = "DEMO"
3110:                   sMeasDatasMax(j) = "DEMO"
3120:                   sDate(j) = "DEMO"
3130:                   sDateTime(j) = "DEMO"
3140:                   sTime(j) = "DEMO"
3150:                   sTimeEasy(j) = "DEMO"
3160:                   iAlarmStatus(j) = 0
3170:
                    End If

3180:               If bDemoVersion Then
3190:                   gxMeasData.lEventMessageNo = 0
3200:                   gxMeasData.lEventUserInfo = 0
3210:                   gxMeasData.sEventStr = "DEMO"
3220:                   gxMeasData.sEventUser = "DEMO"
3230:                   gxMeasData.sEventActDataType = "DEMO"
3240:
                    End If

3250:               gxMeasData.AlarmStatus = iAlarmStatus(j)
3260:               gxMeasData.Channel = gxMeasInfo.iChannelNo
3270:               gxMeasData.ChannelIndex = DllGXFileAccess.chIdxInFile
3280:               gxMeasData.ValueMin = rMeasDatasMin(j)
3290:               gxMeasData.ValueMax = rMeasDatasMax(j)
3300:               gxMeasData.ValueMinObj = sMeasDatasMin(j)
3310:               gxMeasData.ValueMaxObj = sMeasDatasMax(j)
3320:               gxMeasData.DecPoint = gxMeasInfo.iDecPointCount

3330:               gxMeasData.lTimeInSec = lTimeStampSec(j)
3340:               gxMeasData.lTimeInMSec = lTimeStampMSec(j)
3350:               gxMeasData.lTimeInSecMsec = lTimeStampAbsoluteMSecond(j)

3360:               gxMeasData.sDate = sDate(j)
3370:               gxMeasData.sDateTime = sDateTime(j)

                    'wenn DemoVersion
3380:               If sDateTime(j) = "DEMO" Then
3390:                   gxMeasData.dtDateTime = Now
3400:
                    Else
3410:                   gxMeasData.dtDateTime = DateTime.Parse(sDateTime(j))
3420:
                    End If

3430:               gxMeasData.sTime = sTime(j)
3440:               gxMeasData.sTimeEasy = sTimeEasy(j)
3450:               gxMeasData.sTimeMsec = sTimeMsec(j)
3460:               gxMeasData.MeasurementIndex = j
3470:               gxMeasData.sChannelTyp = fkt_getsChannelType(gxMeasInfo.iChannelTyp)
3480:               gxMeasData.lChannelTyp = gxMeasInfo.iChannelTyp
3490:               gxMeasData.sChannelName = gxMeasInfo.sChannelName
3500:               gxMeasData.sChannelTAG = gxMeasInfo.sChannelTAG
3510:               gxMeasData.sChannelTAGComment = gxMeasInfo.sChannelTAGComment
3520:               gxMeasData.sChannelUnit = gxMeasInfo.sChannelUnit
                    '-----------------------------------------------------------------------------------------------------------
3530:               gxMeasDatas.Add(gxMeasData)
                    '-----------------------------------------------------------------------------------------------------------
3540:
                Next

3550:
                'Loop fertig.Nächster Kanal 
            Next

3560:
3570:

        Catch en As Exception
3580:       slog.Append("Error line: " & Err.Erl).AppendLine()
3590:       slog.Append("chIdxInFile: " & DllGXFileAccess.chIdxInFile.ToString).AppendLine()
3600:       slog.Append("realNum= " & DllGXFileAccess.realNum.ToString).AppendLine()
3610:       slog.Append("i= " & i.ToString).AppendLine()
3620:       slog.Append("j= " & j.ToString).AppendLine()
3630:       slog.Append("k= " & k.ToString).AppendLine()
3640:       slog.Append(en.ToString).AppendLine()
3650:       clsLog.Eventlog(slog, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
3660:       gxMeasData.AlarmStatus = 0
3670:
        End Try

        'File schließen ----------------------------------
3680:   If lhandle = 0 Then
            ' This runs after the Try block, so a handle opened here is also closed when reading
            ' failed part way.
            DllGXFileAccess.DllGXFACloseFile(iFileHandle)
        End If

3690:   Return gxMeasDatas

    End Function


End Module
