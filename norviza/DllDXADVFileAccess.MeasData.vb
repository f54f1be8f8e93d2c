Partial Module DllDXADVFileAccess

    Dim intData() As Integer

    ''' <summary>
    ''' Fills the caller's tables for one recorder file. If lhandle is 0 the file is opened and
    ''' closed here; any other value is used as an open handle and left open. Table rows start at 1,
    ''' row 0 holds the channel index, and columns run from 1 to UBound(sChIndex) - 1.
    ''' </summary>
    Friend Sub DXADVGetMeasData(ByVal lhandle As Long, ByVal sFileName As String, _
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
                                Optional ByRef bEventFile As Boolean = False)


        Dim iHandle As Integer
        Dim sbErrorTxt As New System.Text.StringBuilder

        Dim iErr As Integer 'Returncode
        Dim i As Integer


        ' These three values are read from the caller's arrays before the timestamp loop
        ' overwrites them, so they keep the values that were passed in.
        Dim lTimeMSec As Long
        Dim sTimeEasy0 As String
        Dim lTime0 As Long


        Dim k As Integer, m As Short
        Dim iRetmsec As Integer
        Dim iRettime As Integer
        Dim iChNo As Integer
        Dim iDataArrShort() As Short
        Dim iDataArr() As Integer
        Dim iRetMinMaxValue() As Integer
        Dim iRetminmsec() As Integer
        Dim iRetrectime() As Integer
        Dim iHoldData As Integer

        Dim iNumAll As Integer

        Dim l As Integer
        Dim iChIndex As Integer

        Dim arrAlarm() As Byte

        Dim dDate As DateTime

        ' Starting at 0 means the Catch block never passes a stale handle to DllDXADVCloseFile.
        iHandle = 0

10:
20:     sbErrorTxt.Append("DllDXADVFileAccess.DXADVGetMeasData").AppendLine()
30:     sbErrorTxt.Append(sFileName).AppendLine()
120:
40:

        'ADV 

        Try


50:

60:

70:         sTimeEasy0 = ""
80:

90:         sTimeEasy0 = sTimeEasy(0)

100:        lTimeMSec = CLng(sTimeMsec(0).Replace(gl_sDecSeparator, ""))
110:        lTime0 = CLng(sTime(0))

130:        iChNo = 9

140:        iChIndex = 9
150:

160:

170:

180:

190:

200:

210:        m = UBound(sChIndex) - 1

220:        iNumAll = iValidNum

230:

240:        ReDim iRetMinMaxValue(iNumAll)

250:

260:        ReDim iRetminmsec(iNumAll)

270:

280:        ReDim iDataArrShort(iNumAll)
290:        ReDim intData(iNumAll)
300:

310:        ReDim iDataArr(iNumAll)

320:

330:        ReDim iRetrectime(iNumAll)

340:

350:

360:        ReDim arrAlarm(iNumAll)

370:        iHandle = lhandle
380:        If lhandle = 0 Then
                'Opens a ADV file
                iErr = DllDXADVOpenReadFile(sFileName, iHandle)
            End If

            'DllDXADVGetCnctInfo legt iHandle und serialNo als Referenz an Objekte, die intern in Visual Basic "pinniert" werden. Das bedeutet, dass Visual Basic keinen Garbage Collection-Vorgang in der Variable durchführen kann, bis der API-Aufruf zurückgegeben wird. Wenn der Objektverweis an eine API übergeben wird, wird die gewöhnliche ordnungsgemäße Ausführung von Visual Basic .NET angehalten, bis die API den Vorgang abschließt. Dies kann zu leistungsbezogenen Problemen oder sogar zu Verklemmungen führen. Um diese Probleme zu vermeiden, übergeben Sie das Argument ByVal oder als Nullpuffer ohne harte Typisierung. Kopieren Sie dann den Puffer in eine benannte Struktur.
390:        iErr = DllDXADVGetCnctInfo(iHandle, serialNo.Value, startDataNo, endDataNo, iRettime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)

400:        iNumAll = iValidNum


410:
            ' Table column k maps to recorder channel k - 1, so column 1 reads channel 0.
            For k = 1 To m


420:            iChNo = k - 1


                'Min-Werte

430:            iHoldData = 0

440:            If lChannelDataType(k) = 0 Then

450:                iErr = DllDXADVGetShortData(iHandle, iChNo, 0, iHoldData, iValidNum, iDataArrShort(0), iRettime, iRetmsec)

460:                If (lArrayLinearScaleFlag(k) = 4) Or (lArrayLinearScaleFlag(k) = 5) Then

470:
                        ' For scale flags 4 and 5 the raw value is a base-10 exponent in
                        ' thousandths. For example, 2000 gives 10^2 = 100 and -500 gives about
                        ' 0.316.
                        For l = 0 To iNumAll - 1

480:                        dDatamin(l + 1, k) = 10 ^ (iDataArrShort(l) / 1000)

490:
                        Next

500:
                    Else

510:
                        ' Linear values are copied raw. The decimal point is applied later by
                        ' AddDecimal.
                        For l = 0 To iValidNum - 1

520:                        dDatamin(l + 1, k) = iDataArrShort(l)

530:
                        Next

540:
                    End If

550:
                Else

560:                iErr = DllDXADVGetLongData(iHandle, iChNo, 0, iHoldData, iValidNum, intData(0), iRettime, iRetmsec)

570:
                    ' Channels whose data type is not 0 are read as 32-bit values, and no log
                    ' scaling is applied on this path.
                    For l = 0 To iValidNum - 1

580:                    dDatamin(l + 1, k) = intData(l)

590:
                    Next

600:
                End If

610:            If bEventFile = False Then

421:

                    'Max-Werte
620:                iHoldData = 1

630:                If lChannelDataType(k) = 0 Then

640:                    iErr = DllDXADVGetShortData(iHandle, iChNo, 0, iHoldData, iValidNum, iDataArrShort(0), iRettime, iRetmsec)

650:                    If (lArrayLinearScaleFlag(k) = 4) Or (lArrayLinearScaleFlag(k) = 5) Then

660:
                            ' This is the same exponent conversion as for the minimum values, so
                            ' 1000 gives 10.
                            For l = 0 To iNumAll - 1

670:                            dDatamax(l + 1, k) = 10 ^ (iDataArrShort(l) / 1000)

680:
                            Next

690:
                        Else

700:
                            For l = 0 To iValidNum - 1

710:                            dDatamax(l + 1, k) = iDataArrShort(l)

720:
                            Next

730:
                        End If

740:
                    Else

750:                    iErr = DllDXADVGetLongData(iHandle, iChNo, 0, iHoldData, iValidNum, intData(0), iRettime, iRetmsec)

760:
                        For l = 0 To iValidNum - 1

770:                        dDatamax(l + 1, k) = intData(l)

780:
                        Next

790:
                    End If

800:
                End If

                ' Alarm-Daten für Status holen
810:            iErr = DllDXADVGetAlarmData(iHandle, iChNo, 0, iValidNum, arrAlarm(0))

820:
                ' Each alarm byte is stored as its decimal text, so the byte 3 becomes "3".
                For l = 0 To iValidNum - 1

830:                sDataAlarmStatus(l + 1, k) = arrAlarm(l)

840:
                Next


850:            dDatamin(0, k) = Val(sChIndex(k))

860:            dDatamax(0, k) = Val(sChIndex(k))

870:
            Next


            'Picktime A1
880:        iChNo = Val(sChIndex(1))

890:        iHoldData = 0

900:

910:
            ' The loop reads one sample per call from the channel named in sChIndex(1) and
            ' converts that sample's returned time into the date and time arrays at position i,
            ' in the same form as the fixed-step times below; iDataArr keeps its seconds.
            For i = 0 To iValidNum - 1

920:            iErr = DllDXADVGetShortData(iHandle, iChNo, i, iHoldData, 1, iDataArrShort(0), iRettime, iRetmsec)
925:            iDataArr(i) = iRettime

930:            ConvertRecorderTimeInSecToDateTime(iRettime, iRetmsec, dDate, 0, timeChangeCnt, sDate(i), sTime(i), sTimeEasy(i), "", sTimeMsec(i), 0)

940:
            Next

            'Zeiten in Einheiten von ms umrechnen...
950:        If iDataArr(0) = iDataArr(iValidNum - 1) Then

960:            fkt_MsecToTime(lTime0, sTimeEasy0, sDate(0), sTime(0), sTimeEasy(0), sTimeMsec(0), "")


970:
                ' When the first and last sample carry the same time, times are rebuilt at a fixed
                ' step taken from the caller's sTimeMsec(0) with the decimal separator removed. For
                ' example, a start of 1000 and a step of 500 gives 1500, 2000 and so on.
                For i = 1 To iValidNum - 1


980:                lTime0 = lTime0 + lTimeMSec

990:                fkt_MsecToTime(lTime0, sTimeEasy0, sDate(i), sTime(i), sTimeEasy(i), sTimeMsec(i), "")

1000:
                Next

1010:
            End If

            'Für gesamte Kanäle und Zeiten
1020:       iNumAll = iValidNum


1030:
            ' Decimal formatting runs only after all raw values are in the tables. Maximum values
            ' are formatted only for non-event files, because only those files fill dDatamax.
            For i = 0 To iNumAll - 1


1040:
                For k = 1 To m


                    'Umk.Ziffernformat
1050:               dDatamin(i + 1, k) = AddDecimal(dDatamin(i + 1, k), iDecPoint(k))


1060:               If bEventFile = False Then


1070:                   dDatamax(i + 1, k) = AddDecimal(dDatamax(i + 1, k), iDecPoint(k))


1080:
                    End If

1090:
                Next


1100:
            Next


            ' Close Handle
1110:       If lhandle = 0 Then
                'clear Handle
                DllDXADVCloseFile(iHandle)
            End If

1120:

1130:


        Catch ex As Exception
            ' The Catch block closes the handle only when it was opened here, the same as the
            ' normal path. Err.Erl reports the last numeric label reached, which is what the
            ' numbered lines are for.
            If lhandle = 0 Then
                'clear Handle
                DllDXADVCloseFile(iHandle)
            End If
1140:       sbErrorTxt.Append("Error line: " & Err.Erl).AppendLine()
1150:       sbErrorTxt.Append(ex.ToString).AppendLine()
1160:       clsLog.Eventlog(sbErrorTxt, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1170:


        End Try
    End Sub


End Module
