' Reads the batch header and channel header data of a GX recorder file through the DllGXFileAccess
' wrapper and hands it back as ByRef values or as lists of cls_ListBatchData and
' cls_ListChannelInfo. Each routine takes either an open handle or, when lhandle is 0, opens
' sFileName itself and closes it before returning. Every DLL call writes into fields of
' DllGXFileAccess that act as shared buffers, so two calls running at the same time would
' overwrite each other's values. Most text passes through DllDXFileAccess.fkt_StrFilter with one
' fixed character list. Exceptions are caught, logged with Err.Erl (the numeric line label
' reached) and the routine returns whatever was collected so far.
Option Explicit On

Imports System.Collections.Generic
Imports System.Text


Partial Module DllGXFileAccessFkt

#Region "Get Header Info"

    '*** GX File
    Friend Function GXGetBatchInfo(lhandle As Integer, _
                                   sFileName As String, _
                                   ByRef lBatchFlag As Integer, _
                                   ByRef sBatchName As String, _
                                   ByRef lBatchNo As Integer, _
                                   ByRef sBatchApplication As String, _
                                   ByRef sBatchComment1 As String, _
                                   ByRef sBatchComment2 As String, _
                                   ByRef sBatchComment3 As String, _
                                   ByRef sBatchstartAction As String, _
                                   ByRef sBatchStartUser As String, _
                                   ByRef sBatchstopAction As String, _
                                   ByRef sBatchStopUser As String, _
                                   ByRef sBatchText1 As String, _
                                   ByRef sBatchText2 As String, _
                                   ByRef sBatchText3 As String, _
                                   ByRef sBatchText4 As String, _
                                   ByRef sBatchText5 As String, _
                                   ByRef sBatchText6 As String, _
                                   ByRef sBatchText7 As String, _
                                   ByRef sBatchText8 As String, _
                                   ByRef sBatchCMMTusername1 As String, _
                                   ByRef sBatchCMMTTime1 As String, _
                                   ByRef sBatchCMMTusername2 As String, _
                                   ByRef sBatchCMMTTime2 As String, _
                                   ByRef sBatchCMMTusername3 As String, _
                                   ByRef sBatchCMMTTime3 As String) As List(Of cls_ListBatchData)

        ' Handle used for every DLL read: it is lhandle when the caller already opened the file,
        ' otherwise the handle DllGXFAOpenFile writes back.
        Dim hFile As Integer
10:     Dim text As StringBuilder = New StringBuilder()
        ' A new instance is created for each comment and each text, so list entries never share
        ' state; all comments are added first, then all texts, each kind numbered from 1.
        Dim clsListBatchData As cls_ListBatchData

        ' Lot number returned by DllGXFAGetBatchInfo; it becomes lBatchNo and is copied into every
        ' list entry.
        Dim iLotNo As Integer
        ' Digit count from DllGXFAGetBatchInfo, passed unchanged into every list entry and not to
        ' any ByRef output.
        Dim iLotNoDigit As Integer

        ' Filled per comment by ConvertSmartDacRecorderTimeInSecToDateTime; it is only read for
        ' the three sBatchCMMTTime outputs, right after the conversion for that same comment.
        Dim dateTime As Date

20:     text.Append("DLLGXFileAccessFkt.GXGetBatchInfo").AppendLine()
30:     text.Append(sFileName).AppendLine()

40:     'Daten initialisieren
50:     GXGetBatchInfo = New List(Of cls_ListBatchData)
90:
60:
        ' An exception anywhere below ends all reading: entries already added stay in the returned
        ' list, and ByRef outputs not yet reached keep the caller's values.
        Try
70:
80:
100:        hFile = lhandle
110:        If (lhandle = 0) Then

                ' Only in this case does the function own the file, so the close after the Try
                ' runs only when lhandle is 0; the open status itself is not checked here, only
                ' the next call's status is.
                dy_iErrStatus = DllGXFileAccess.DllGXFAOpenFile(sFileName, hFile)

            End If

            ' Common info is read first because dstFlag and gxTimeZone from it are needed later to
            ' convert each batch comment time.
            dy_iErrStatus = DllGXFileAccess.DllGXFAGetCommonInfo(hFile, DllGXFileAccess.modeCode, DllGXFileAccess.fileHeader, DllGXFileAccess.dataNum, DllGXFileAccess.scanInterval, DllGXFileAccess.dstFlag, DllGXFileAccess.gxTimeZone, DllGXFileAccess.logDigit, DllGXFileAccess.crcStatus, DllGXFileAccess.trigIdx, DllGXFileAccess.trigTimeSec, DllGXFileAccess.trigTimeMsec)
            ' A file that could not be opened gives an error here; the shared fields then still
            ' hold the previous file, so nothing is read and the Catch logs the status.
            If dy_iErrStatus <> 0 Then Throw New IO.IOException("DllGXFAGetCommonInfo returned " & CStr(dy_iErrStatus))

            'Log-Batch-aktion
120:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetUserActionInfo(hFile, DllGXFileAccess.startAction, DllGXFileAccess.stopAction, DllGXFileAccess.startUser, DllGXFileAccess.stopUser)

            'Zeichen filtern
130:        sBatchStartUser = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.startUser, _
                                                        "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

140:        Select Case DllGXFileAccess.startAction
                ' Start action code 0 is shown as "[USER]", codes 1 to 5 get fixed labels, and any
                ' other value keeps its number, e.g. 9 gives "[UNKNOWN-9]".
                Case 0
                    sBatchstartAction = "[USER]"
150:
                Case 1
                    sBatchstartAction = "[KEY IN]"
160:
                Case 2
                    sBatchstartAction = "[REMOTE]"
170:
                Case 3
                    sBatchstartAction = "[COMMUNICATION]"
180:
                Case 4
                    sBatchstartAction = "[EVENT]"
190:
                Case 5
                    sBatchstartAction = "[SYSTEM IN]"
200:
                ' Covers negative codes and codes above 5, so sBatchstartAction is always assigned
                ' once the Select is reached.
                Case Else
                    sBatchstartAction = "[UNKNOWN-" & DllGXFileAccess.startAction & "]"
210:
            End Select

            'Zeichen filtern
220:        sBatchStopUser = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.stopUser, _
                                                        "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
230:        Select Case DllGXFileAccess.stopAction
                ' For the stop action, code 0 means "[AUTO]" rather than "[USER]"; codes 1 to 5
                ' use the same labels as the start action.
                Case 0
                    sBatchstopAction = "[AUTO]"
240:
                Case 1
                    sBatchstopAction = "[KEY IN]"
250:
                Case 2
                    sBatchstopAction = "[REMOTE]"
260:
                Case 3
                    sBatchstopAction = "[COMMUNICATION]"
270:
                Case 4
                    sBatchstopAction = "[EVENT]"
280:
                Case 5
                    sBatchstopAction = "[SYSTEM IN]"
290:
                ' As with the start action, an unlisted code such as 6 becomes "[UNKNOWN-6]".
                Case Else
                    sBatchstopAction = "[UNKNOWN-" & DllGXFileAccess.stopAction & "]"
300:
            End Select

310:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetBatchInfo(hFile, DllGXFileAccess.batchUsedFlag, DllGXFileAccess.batchName, iLotNo, iLotNoDigit)

320:        lBatchFlag = DllGXFileAccess.batchUsedFlag
330:        sBatchName = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchName, _
                                                        "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
340:        lBatchNo = iLotNo
350:
360:
            '*** Batch text info
370:        If DllGXFileAccess.batchUsedFlag Then

                'Comment
380:            dy_iErrStatus = DllGXFileAccess.DllGXFAGetBatchCommentNum(hFile, DllGXFileAccess.batchCommentNum)

390:            For i = 0 To DllGXFileAccess.batchCommentNum - 1

400:                clsListBatchData = New cls_ListBatchData
410:                dy_iErrStatus = DllGXFileAccess.DllGXFAGetBatchComment(hFile, i, DllGXFileAccess.batchTimeSec, DllGXFileAccess.batchTimeMsec, DllGXFileAccess.batchUser, DllGXFileAccess.batchComment)

420:                ConvertSmartDacRecorderTimeInSecToDateTime(DllGXFileAccess.batchTimeSec.low, _
                                                               DllGXFileAccess.batchTimeMsec, _
                                                               dateTime, _
                                                               DllGXFileAccess.dstFlag, _
                                                               DllGXFileAccess.gxTimeZone, _
                                                               clsListBatchData.sBatchCommentDate, _
                                                               "", _
                                                               clsListBatchData.sBatchCommentTime, _
                                                               "", _
                                                               "", _
                                                               0)

                    'BAtch-Lot-nummer hinzufügen
450:                clsListBatchData.lBatchLotNo = lBatchNo
460:                clsListBatchData.lBatchLotNoDigit = iLotNoDigit

470:                clsListBatchData.sBatchName = sBatchName
480:                clsListBatchData.lBatchCommentNo = i + 1
                    'Zeichen filtern
490:                clsListBatchData.sBatchCommentUser = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchUser, _
                                                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
500:                clsListBatchData.lBatchCommentTimeInSec = DllGXFileAccess.batchTimeSec.low
510:                clsListBatchData.lBatchCommentTimeInMSec = DllGXFileAccess.batchTimeMsec
                    'Zeichen filtern
520:                clsListBatchData.sBatchComment = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchComment, _
                                                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

530:                clsListBatchData.lBatchTextNo = 0
540:                clsListBatchData.sbatchText = ""
550:                clsListBatchData.sBatchTextTitel = ""

560:                GXGetBatchInfo.Add(clsListBatchData)

                    'max. 3 Kommentare
570:                Select Case i
                        ' Only the first three comments are copied into the ByRef comment, user
                        ' and time outputs; every comment still goes into the list. With one
                        ' comment, sBatchComment2 and 3 keep the caller's values because they are
                        ' never cleared.
                        Case 0
580:                        sBatchComment1 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchComment, _
                                                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
590:                        sBatchCMMTusername1 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchUser, _
                                                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
600:                        sBatchCMMTTime1 = dateTime.ToString
610:
                        ' Second comment goes to the slot 2 outputs; its time string comes from
                        ' the dateTime converted for this same loop pass.
                        Case 1
620:                        sBatchComment2 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchComment, _
                                                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
630:                        sBatchCMMTusername2 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchUser, _
                                                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
640:                        sBatchCMMTTime2 = dateTime.ToString
650:
                        ' Third comment; a fourth or later comment matches no Case and appears
                        ' only in the returned list.
                        Case 2
660:                        sBatchComment3 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchComment, _
                                                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
670:                        sBatchCMMTusername3 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchUser, _
                                                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
680:                        sBatchCMMTTime3 = dateTime.ToString
690:
                    End Select

700:
                Next i

                'Texte max. 8
710:            dy_iErrStatus = DllGXFileAccess.DllGXFAGetBatchTextNum(hFile, DllGXFileAccess.batchTextNum)

720:            For i = 0 To DllGXFileAccess.batchTextNum - 1

730:                clsListBatchData = New cls_ListBatchData
740:                dy_iErrStatus = DllGXFileAccess.DllGXFAGetBatchText(hFile, i, DllGXFileAccess.batchTitle, DllGXFileAccess.batchText)

                    'BAtch-Lot-nummer hinzufügen
750:                clsListBatchData.lBatchLotNo = lBatchNo
760:                clsListBatchData.lBatchLotNoDigit = iLotNoDigit

770:                clsListBatchData.sBatchName = sBatchName
780:                clsListBatchData.lBatchCommentNo = 0
790:                clsListBatchData.sBatchCommentUser = ""
800:                clsListBatchData.sBatchCommentDate = ""
810:                clsListBatchData.sBatchCommentTime = ""
820:                clsListBatchData.lBatchCommentTimeInSec = 0
830:                clsListBatchData.lBatchCommentTimeInMSec = 0
840:                clsListBatchData.sBatchComment = ""

850:                clsListBatchData.lBatchTextNo = i + 1
                    'Zeichen filtern
860:                clsListBatchData.sbatchText = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchText, _
                                                                                                   "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                    'Zeichen filtern
870:                clsListBatchData.sBatchTextTitel = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchTitle, _
                                                                     "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

880:                GXGetBatchInfo.Add(clsListBatchData)

890:                Select Case i
                        ' Texts 1 to 8 also go to sBatchText1 to sBatchText8, and a ninth or later
                        ' text appears only in the list. Batch texts are read only when
                        ' batchUsedFlag is nonzero, so for a file without batch data all these
                        ' outputs keep the caller's values.
                        Case 0
                            'Zeichen filtern
                            sBatchText1 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchText, _
                                                        "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
900:
                        Case 1
                            'Zeichen filtern
                            sBatchText2 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchText, _
                                                        "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
910:
                        Case 2
                            'Zeichen filtern
                            sBatchText3 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchText, _
                                                        "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
920:
                        Case 3
                            'Zeichen filtern
                            sBatchText4 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchText, _
                                                        "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
930:
                        Case 4
                            'Zeichen filtern
                            sBatchText5 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchText, _
                                                        "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
940:
                        Case 5
                            'Zeichen filtern
                            sBatchText6 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchText, _
                                                        "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
950:
                        Case 6
                            'Zeichen filtern
                            sBatchText7 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchText, _
                                                        "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
960:
                        Case 7
                            'Zeichen filtern
                            sBatchText8 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.batchText, _
                                                        "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
970:
                    End Select

980:
                Next i

990:
            End If

1010:
        Catch ex As Exception
1020:       text.Append("Error line: " & Err.Erl).AppendLine()
1030:       text.Append(ex.ToString()).AppendLine()
1040:       clsLog.Eventlog(text, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

            ' On error the log text is stored in DllGXFileAccess.fileHeader, replacing the header
            ' value GetCommonInfo wrote there.
            DllGXFileAccess.fileHeader = text.ToString
1050:
        End Try

1000:   If (lhandle = 0) Then
            ' Placed after the Try so that it runs on both the normal and the error path, but only
            ' for a file this function opened; a handle passed in stays open for the caller.
            DllGXFileAccess.DllGXFACloseFile(hFile)
        End If


1060:   Return GXGetBatchInfo

    End Function

    ''' <summary>
    ''' Reads one channel, chosen by chIndex, into the ByRef outputs. The channel number is Val of
    ''' the digits fkt_StrFilter leaves in the name, plus 1000 for names starting with "CHA" or 2000
    ''' for "CHC"; e.g. if "CHA012" filters to "012", the number is 1000 + 12 = 1012. lChannellinScl
    ''' and lChannelyAxis both receive scaleFmt, and iCC1Set is never assigned. Tag, tag comment and
    ''' unit are blanked before the read so that values from an earlier channel cannot carry over if
    ''' the DLL leaves them unset.
    ''' </summary>
    Friend Sub GXGetChDataInfo(lhandle As Integer, _
                                sFileName As String, _
                                chIndex As Integer, _
                                ByRef iChannelNo As Short, _
                                ByRef sChannelName As String, _
                                ByRef sChannelTag As String, _
                                ByRef sChannelUnit As String, _
                                ByRef lChannelType As Integer, _
                                ByRef lChannelDecPoint As Integer, _
                                ByRef lChannelColor As Integer, _
                                ByRef dChannelMin As Double, _
                                ByRef dChannelMax As Double, _
                                ByRef lChannelyAxis As Integer, _
                                ByRef lChannellinScl As Integer, _
                                ByRef lChannellogMin As Integer, _
                                ByRef lChannellogMax As Integer, _
                                ByRef lChannelDataType As Integer, _
                                Optional ByRef iCC1Set As Integer = 0, _
                                Optional ByRef sChannelTagComment As String = "")

        ' Same handle rule as in GXGetBatchInfo: it is the caller's handle, or the one opened
        ' below when lhandle is 0.
        Dim hFile As Integer
10:     Dim text As StringBuilder = New StringBuilder()


20:     text.Append("DLLGXFileAccessFkt.GXGetChDataInfo").AppendLine()
30:     text.Append(sFileName).AppendLine()
40:
        ' Outputs are assigned one by one, so if an exception occurs, those not yet reached keep
        ' their previous values.
        Try

60:         hFile = lhandle
70:         If (lhandle = 0) Then

                ' The file is opened here only when no handle was passed, and each exit path below
                ' closes it exactly once.
                dy_iErrStatus = DllGXFileAccess.DllGXFAOpenFile(sFileName, hFile)

            End If

80:         DllGXFileAccess.tagNo = ""
90:         DllGXFileAccess.tagComment = ""
100:        DllGXFileAccess.unit = ""

110:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelInfo(hFile, chIndex, DllGXFileAccess.chType, DllGXFileAccess.dataType, DllGXFileAccess.deciPos, DllGXFileAccess.scaleFmt, DllGXFileAccess.linearMin, DllGXFileAccess.linearMax, DllGXFileAccess.logMin, DllGXFileAccess.logMax, DllGXFileAccess.chColor, DllGXFileAccess.channelName, DllGXFileAccess.tagNo, DllGXFileAccess.tagComment, DllGXFileAccess.unit, DllGXFileAccess.low, DllGXFileAccess.high)


120:        lChannelType = DllGXFileAccess.chType
130:        lChannelDataType = DllGXFileAccess.dataType
140:        lChannelDecPoint = DllGXFileAccess.deciPos
150:        dChannelMin = DllGXFileAccess.linearMin
160:        dChannelMax = DllGXFileAccess.linearMax
170:        lChannelColor = DllGXFileAccess.chColor

180:        sChannelName = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.channelName, _
                                         "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

            'Das System des SmartDAc unterscheidet sich vom logischen Kanal Index insofern ,
            '  als dass der Smart DAC die Kanäle mit dem Index (Buchstabe) in den Namen einfügt.
            'Daher für die Sql Abfrage die Kanalnummer hier herausfiltern.
190:        If sChannelName.StartsWith("CHA") = True Then
200:            iChannelNo = 1000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True))
210:
            ElseIf sChannelName.StartsWith("CHC") = True Then
220:            iChannelNo = 2000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True))
230:
            Else
240:            iChannelNo = Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True))
250:
            End If

260:        sChannelTag = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.tagNo, _
                                        "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
            'Zeichen filtern
270:        sChannelTagComment = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.tagComment, _
                                                       "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

280:        sChannelUnit = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.unit, _
                                        "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

290:        lChannellogMin = DllGXFileAccess.logMin
300:        lChannellogMax = DllGXFileAccess.logMax
310:        lChannellinScl = DllGXFileAccess.scaleFmt
320:        lChannelyAxis = DllGXFileAccess.scaleFmt

330:        If (lhandle = 0) Then
                ' Success path close; the Catch has its own close because this Sub has no code
                ' after the Try.
                DllGXFileAccess.DllGXFACloseFile(hFile)
            End If

340:
        Catch ex As Exception
            ' Error path close, done before logging so the file is released even if logging fails.
            If (lhandle = 0) Then
                DllGXFileAccess.DllGXFACloseFile(hFile)
            End If

350:        text.Append("Error line: " & Err.Erl).AppendLine()
360:        text.Append(ex.ToString()).AppendLine()
370:        clsLog.Eventlog(text, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
380:
        End Try

    End Sub

    ''' <summary>
    ''' Builds one cls_ListChannelInfo per channel for every channel index from 0 to measNum +
    ''' mathNum + commNum - 1, so a file with 4 measured, 2 math and 0 communication channels gives
    ''' 6 entries. Channel numbers are derived as in GXGetChDataInfo. An empty tag falls back to the
    ''' channel name and an empty tag comment falls back to the tag, so a channel named "CH0001"
    ''' with neither gets "CH0001" for both.
    ''' </summary>
    Friend Function GXGetChDataInfoEx(lhandle As Integer, _
                                      sFileName As String) As List(Of cls_ListChannelInfo)

        ' Handle used for all reads; it is opened here only when lhandle is 0, and closed after
        ' the Try in that case only.
        Dim hFile As Integer
        ' A new instance is made for each channel before it is filled and added, so entries never
        ' alias.
        Dim clsListChannelData As cls_ListChannelInfo

10:     Dim text As StringBuilder = New StringBuilder()


20:     text.Append("DLLGXFileAccessFkt.GXGetChDataInfoEx").AppendLine()
30:     text.Append(sFileName).AppendLine()

40:
50:     GXGetChDataInfoEx = New List(Of cls_ListChannelInfo)

60:
        ' An exception stops the loop; channels already added are still returned, and later ones
        ' are missing.
        Try
70:
            ' j always equals i in this loop; it is the index passed to DllGXFAGetChannelInfo.
            Dim j As Integer


90:         hFile = lhandle
100:        If (lhandle = 0) Then

                ' Opened only for the lhandle = 0 case, which the close after the Try mirrors.
                dy_iErrStatus = DllGXFileAccess.DllGXFAOpenFile(sFileName, hFile)

            End If

110:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelNumInfo(hFile, DllGXFileAccess.measNum, DllGXFileAccess.mathNum, DllGXFileAccess.commNum)

120:
130:
140:        For i = 0 To DllGXFileAccess.measNum + DllGXFileAccess.mathNum + DllGXFileAccess.commNum - 1

150:            clsListChannelData = New cls_ListChannelInfo

160:            j = i

170:            DllGXFileAccess.tagNo = ""
180:            DllGXFileAccess.tagComment = ""
190:            DllGXFileAccess.unit = ""


200:            dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelInfo(hFile, j, DllGXFileAccess.chType, DllGXFileAccess.dataType, DllGXFileAccess.deciPos, DllGXFileAccess.scaleFmt, DllGXFileAccess.linearMin, DllGXFileAccess.linearMax, DllGXFileAccess.logMin, DllGXFileAccess.logMax, DllGXFileAccess.chColor, DllGXFileAccess.channelName, DllGXFileAccess.tagNo, DllGXFileAccess.tagComment, DllGXFileAccess.unit, DllGXFileAccess.low, DllGXFileAccess.high)


210:            clsListChannelData.iChannelType = DllGXFileAccess.chType

220:            clsListChannelData.iChannelDataType = DllGXFileAccess.dataType

230:            clsListChannelData.iChannelDecPoint = DllGXFileAccess.deciPos

240:            clsListChannelData.dChannelMin = DllGXFileAccess.linearMin

250:            clsListChannelData.dChannelMax = DllGXFileAccess.linearMax

260:            clsListChannelData.iChannelColor = DllGXFileAccess.chColor

                'Zeichen filtern
270:            clsListChannelData.sChannelName = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.channelName, _
                                                                "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)


                'Das System des SmartDAc unterscheidet sich vom logischen Kanal Index insofern ,
                '  als dass der Smart DAC die Kanäle mit dem Index (Buchstabe) in den Namen einfügt.
                'Daher für die Sql Abfrage die Kanalnummer hier herausfiltern.
280:            If clsListChannelData.sChannelName.StartsWith("CHA") = True Then
290:                clsListChannelData.iChannelNo = 1000 + Val(DllDXFileAccess.fkt_StrFilter(clsListChannelData.sChannelName, "0123456789", True))
300:
                ElseIf clsListChannelData.sChannelName.StartsWith("CHC") = True Then
310:                clsListChannelData.iChannelNo = 2000 + Val(DllDXFileAccess.fkt_StrFilter(clsListChannelData.sChannelName, "0123456789", True))
320:
                Else
330:                clsListChannelData.iChannelNo = Val(DllDXFileAccess.fkt_StrFilter(clsListChannelData.sChannelName, "0123456789", True))
340:
                End If

350:            clsListChannelData.sChannelTag = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.tagNo, _
                                                               "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
360:            If clsListChannelData.sChannelTag.Length = 0 Then
                    ' The tag falls back to the filtered channel name, so later code always finds
                    ' a non-empty tag when the name is non-empty.
                    clsListChannelData.sChannelTag = clsListChannelData.sChannelName
                End If

370:            clsListChannelData.sChannelTagComment = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.tagComment, _
                                                               "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

380:            If clsListChannelData.sChannelTagComment.Length = 0 Then
                    ' Since the tag has already fallen back to the name, a channel with an empty
                    ' tag and empty comment ends up with its name here.
                    clsListChannelData.sChannelTagComment = clsListChannelData.sChannelTag
                End If

390:            clsListChannelData.sChannelUnit = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.unit, _
                                                               "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

400:            clsListChannelData.iChannellogMin = DllGXFileAccess.logMin

410:            clsListChannelData.iChannellogMax = DllGXFileAccess.logMax

420:            clsListChannelData.iChannellinScl = DllGXFileAccess.scaleFmt

430:            clsListChannelData.iChannelyAxis = DllGXFileAccess.scaleFmt

440:            GXGetChDataInfoEx.Add(clsListChannelData)

450:
            Next i

460:
        Catch ex As Exception
470:        text.Append("Error line: " & Err.Erl).AppendLine()
480:        text.Append(ex.ToString()).AppendLine()
490:        clsLog.Eventlog(text, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
500:
        End Try

510:    If (lhandle = 0) Then
            ' Runs after both the success and the error path, closing only a file this function
            ' opened itself.
            DllGXFileAccess.DllGXFACloseFile(hFile)
        End If

520:
    End Function


#End Region

End Module
