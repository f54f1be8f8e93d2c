' Reads batch and channel metadata from recorder data files through the DllDXADV native routines
' and turns it into filtered strings and list rows for the caller. Each entry point takes either
' an open handle or, when the handle is 0, opens the named file itself and closes it again before
' leaving. The module-level fields below are shared receive buffers for those native calls. Every
' method overwrites them, and they keep the last values read until the next call. Failures are
' caught and logged through clsLog with the label reached, and the functions then return whatever
' rows they had collected.
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Module DllDXADVFileAccess

    ''' <summary>
    ''' startDataNo through FileNo receive the connection info from DllDXADVGetCnctInfo. Within the
    ''' batch read, timeChangeCnt is the one passed on, as input to the comment time conversion.
    ''' </summary>
    Private startDataNo As DXADVInt64
    Private endDataNo As DXADVInt64
    Private startTime As Integer
    Private startmsec As Integer
    Private endTime As Integer
    Private endmsec As Integer
    Private fileType As Integer
    Private timeChangeCnt As Integer
    Private startFactor As Integer
    Private endFactor As Integer
    Private FileNo As Integer
    ''' <summary>
    ''' startAction, stopAction and batchValidFlag come from DllDXADVGetBatchInfo. The two action
    ''' codes are mapped to bracketed labels, and a nonzero flag decides whether names, comments and
    ''' descriptions are read at all.
    ''' </summary>
    Private startAction As Integer
    Private stopAction As Integer
    Private batchValidFlag As Integer
    ''' <summary>
    ''' CmtTime and Cmtmsec are reused for each of the three batch comments. They hold seconds and
    ''' milliseconds that are stored raw in the row and also converted to a date.
    ''' </summary>
    Private CmtTime As Integer
    Private Cmtmsec As Integer
    ''' <summary>
    ''' min through logMax receive one channel's settings from DllDXADVGetChannelInfo and are
    ''' overwritten on every channel read.
    ''' </summary>
    Private min As Double
    Private max As Double
    Private Color As Integer
    Private yAxis As Integer
    ''' <summary>
    ''' measChNum, mathChNum and extChNum are summed to get the number of channel indexes to walk.
    ''' totalNum is filled by the same call but not used for that count.
    ''' </summary>
    Private mathChNum As Integer
    Private totalNum As Integer
    Private measChNum As Integer
    Private extChNum As Integer
    Private chType As Integer
    Private dataType As Integer
    Private decPnt As Integer
    Private logMin As Integer
    Private linScl As Integer
    Private logMax As Integer
    Private chIndex As Integer
    Private lChannelDecPoint As String
    ''' <summary>
    ''' i is a module-level counter shared by the description loop and the extended channel loop, so
    ''' either loop overwrites the value the other left behind.
    ''' </summary>
    Private i As Integer

    ''' <summary>
    ''' Returns one cls_ListBatchData row per batch comment and per description text. It also copies
    ''' the first three comments and the first eight texts into the ByRef strings for callers that
    ''' want flat values. If the batch flag is 0, the list comes back empty and the name, number,
    ''' comment and text outputs keep what the caller passed in. In that case only lBatchFlag, the
    ''' two users and the two action labels are set.
    ''' </summary>
    Friend Function DXADVGetBatchInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lBatchFlag As Integer, ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchApplication As String, ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String, ByRef sBatchstartAction As String, ByRef sBatchStartUser As String, ByRef sBatchstopAction As String, ByRef sBatchStopUser As String, ByRef sBatchText1 As String, ByRef sBatchText2 As String, ByRef sBatchText3 As String, ByRef sBatchText4 As String, ByRef sBatchText5 As String, ByRef sBatchText6 As String, ByRef sBatchText7 As String, ByRef sBatchText8 As String, ByRef sBatchCMMTusername1 As String, ByRef sBatchCMMTTime1 As String, ByRef sBatchCMMTusername2 As String, ByRef sBatchCMMTTime2 As String, ByRef sBatchCMMTusername3 As String, ByRef sBatchCMMTTime3 As String) As List(Of cls_ListBatchData)
        'https://www.yokogawa.com/manuals/jp/fprtr-dxa-bf201/05en/02_sec01/file_access_system/included_batch_information.html

10:     Dim sbError As New System.Text.StringBuilder
20:     sbError.Append("DllDXADVFileAccess.DXADVGetBatchInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()

        ' rcUnit is replaced with a new instance before each Add, so every list entry is a
        ' separate row object.
        Dim rcUnit As cls_ListBatchData

        ' iHandle is the handle actually used: either the caller's value converted to Integer, or
        ' the one DllDXADVOpenReadFile returns when lhandle is 0.
        Dim iHandle As Integer
        ' dateBuild receives the converted comment time for each comment in turn. Its ToString
        ' result, in the current culture's format, becomes sBatchCMMTTime1 to sBatchCMMTTime3.
        Dim dateBuild As Date


        ' batchLotNo and batchLotNoDigit come from DllDXADVGetBatchNames and are copied unchanged
        ' into every row, comment rows and description rows alike.
        Dim batchLotNo As Integer
        Dim batchLotNoDigit As Integer

        Dim commentNo As Integer

50:     Dim listOfBatchData As New List(Of cls_ListBatchData)

        ' Opening, reading and closing share one Try, so a failure at any step still reaches the
        ' close and the log in the Catch.
        Try
100:        iHandle = CType(lhandle, Integer)
110:        If lhandle = 0 Then
                ' A zero handle means this call owns the file: it opens it here and closes it both
                ' at the end and in the Catch. A nonzero handle belongs to the caller and stays
                ' open.
                DllDXADVOpenReadFile(sFileName, iHandle)
            End If

120:        DllDXADVGetCnctInfo(iHandle, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
130:        DllDXADVGetBatchInfo(iHandle, startAction, stopAction, startUser.Value, stopUser.Value, batchValidFlag)

140:        sBatchStartUser = DllDXFileAccess.fkt_StrFilter(startUser.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
150:        Select Case startAction
                ' Codes 1 to 5 map to fixed labels, and anything else keeps the number, so a start
                ' action of 7 becomes "[UNKNOWN-7]".
                Case 1 ' Key
                    sBatchstartAction = "[KEY]"
                Case 2 ' Remote
                    sBatchstartAction = "[REMOTE]"
                Case 3 ' Communication
                    sBatchstartAction = "[COMMUNICATION]"
                Case 4 ' Event
                    sBatchstartAction = "[EVENT]"
                Case 5 ' System in
                    sBatchstartAction = "[SYSTEM IN]"
                Case Else ' Unknown
                    sBatchstartAction = "[UNKNOWN-" & CStr(startAction) & "]"
            End Select
220:        sBatchStopUser = DllDXFileAccess.fkt_StrFilter(stopUser.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
230:        Select Case stopAction
                ' The stop code uses the same mapping as the start code, so a stop action of 0
                ' gives "[UNKNOWN-0]".
                Case 1 ' Key
                    sBatchstopAction = "[KEY]"
                Case 2 ' Remote
                    sBatchstopAction = "[REMOTE]"
                Case 3 ' Communication
                    sBatchstopAction = "[COMMUNICATION]"
                Case 4 ' Event
                    sBatchstopAction = "[EVENT]"
                Case 5 ' System in
                    sBatchstopAction = "[SYSTEM IN]"
                Case Else ' Unknown
                    sBatchstopAction = "[UNKNOWN-" & CStr(stopAction) & "]"
            End Select

300:        lBatchFlag = batchValidFlag
310:        If batchValidFlag Then   '' Batchdaten vorhanden
320:            DllDXADVGetBatchNames(iHandle, batchName.Value, batchLotNo, batchLotNoDigit)
330:            sBatchName = DllDXFileAccess.fkt_StrFilter(batchName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
340:            lBatchNo = batchLotNo

350:            comment = New FixedLengthString(50)
360:            userName = New FixedLengthString(20)

380:            For commentNo = 0 To 2
390:                rcUnit = New cls_ListBatchData
400:                comment.Value = ""
410:                userName.Value = ""
420:                DllDXADVGetBatchComment(iHandle, commentNo, CmtTime, Cmtmsec, userName.Value, comment.Value)

430:                Call ConvertRecorderTimeInSecToDateTime(CmtTime, Cmtmsec, dateBuild, 0, timeChangeCnt, rcUnit.sBatchCommentDate, "", rcUnit.sBatchCommentTime, "", "", 0)

440:                rcUnit.lBatchLotNo = lBatchNo
450:                rcUnit.lBatchLotNoDigit = batchLotNoDigit
460:                rcUnit.sBatchName = sBatchName
470:                rcUnit.lBatchCommentNo = commentNo + 1
480:                rcUnit.sBatchCommentUser = DllDXFileAccess.fkt_StrFilter(userName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
490:                rcUnit.lBatchCommentTimeInSec = CmtTime
500:                rcUnit.lBatchCommentTimeInMSec = Cmtmsec
510:                rcUnit.sBatchComment = DllDXFileAccess.fkt_StrFilter(comment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
520:                rcUnit.lBatchTextNo = 0
530:                rcUnit.sbatchText = ""
540:                rcUnit.sBatchTextTitel = ""
550:                listOfBatchData.Add(rcUnit)

560:                Select Case commentNo
                        ' commentNo 0, 1 and 2 fill the first, second and third flat comment
                        ' outputs. The row added just before already holds the same filtered
                        ' values, with lBatchCommentNo one higher.
                        Case 0
570:                        sBatchComment1 = DllDXFileAccess.fkt_StrFilter(comment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
580:                        sBatchCMMTusername1 = DllDXFileAccess.fkt_StrFilter(userName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
590:                        sBatchCMMTTime1 = dateBuild.ToString()
                        Case 1
610:                        sBatchComment2 = DllDXFileAccess.fkt_StrFilter(comment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
620:                        sBatchCMMTusername2 = DllDXFileAccess.fkt_StrFilter(userName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
630:                        sBatchCMMTTime2 = dateBuild.ToString()
                        ' This is the last of the fixed comment slots, since the loop runs exactly
                        ' three times whatever the file holds.
                        Case 2
650:                        sBatchComment3 = DllDXFileAccess.fkt_StrFilter(comment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
660:                        sBatchCMMTusername3 = DllDXFileAccess.fkt_StrFilter(userName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
670:                        sBatchCMMTTime3 = dateBuild.ToString()
                    End Select
690:            Next

                ' textNumMax is the description count the file reports, and a count of 0 or less
                ' skips the loop. A count of 10 gives ten rows numbered 1 to 10, but only the
                ' first eight reach sBatchText1 to sBatchText8.
                Dim textNumMax As Integer
710:            textNumMax = DllDXADVGetBatchDescriptionNum(iHandle)
720:            For i = 0 To textNumMax - 1
730:                rcUnit = New cls_ListBatchData
740:                DllDXADVGetBatchDescription(iHandle, i, title.Value, text.Value)

750:                rcUnit.lBatchLotNo = lBatchNo
760:                rcUnit.lBatchLotNoDigit = batchLotNoDigit
770:                rcUnit.sBatchName = sBatchName
780:                rcUnit.lBatchCommentNo = 0
790:                rcUnit.sBatchCommentUser = ""
800:                rcUnit.sBatchCommentDate = ""
810:                rcUnit.sBatchCommentTime = ""
820:                rcUnit.lBatchCommentTimeInSec = 0
830:                rcUnit.lBatchCommentTimeInMSec = 0
840:                rcUnit.sBatchComment = ""
850:                rcUnit.lBatchTextNo = i + 1
860:                rcUnit.sbatchText = DllDXFileAccess.fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
870:                rcUnit.sBatchTextTitel = DllDXFileAccess.fkt_StrFilter(title.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
880:                listOfBatchData.Add(rcUnit)

890:                Select Case i
                        ' Only the first description's title is reported separately, as
                        ' sBatchApplication. Later titles appear only in their list rows as
                        ' sBatchTextTitel.
                        Case 0
                            sBatchText1 = DllDXFileAccess.fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
900:                        sBatchApplication = DllDXFileAccess.fkt_StrFilter(title.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                        Case 1
                            sBatchText2 = DllDXFileAccess.fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                        Case 2
                            sBatchText3 = DllDXFileAccess.fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                        Case 3
                            sBatchText4 = DllDXFileAccess.fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                        Case 4
                            sBatchText5 = DllDXFileAccess.fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                        Case 5
                            sBatchText6 = DllDXFileAccess.fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                        Case 6
                            sBatchText7 = DllDXFileAccess.fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                        Case 7
                            sBatchText8 = DllDXFileAccess.fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                    End Select
990:            Next
            End If

1010:       If lhandle = 0 Then
                ' This is the normal-path close for a file this call opened. A caller-supplied
                ' handle is left for the caller to close.
                DllDXADVCloseFile(iHandle)
            End If
        Catch ex As Exception
            ' The file is closed before logging, so a file opened here is released even though the
            ' function goes on to return the rows gathered before the failure. The numeric labels
            ' let Err.Erl name the last label reached.
            If lhandle = 0 Then
                DllDXADVCloseFile(iHandle)
            End If

1030:       sbError.Append("Error line: " & Err.Erl).AppendLine()
1040:       sbError.Append(ex.ToString).AppendLine()
1050:       clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main,
                          EventLogEntryType.Error, True)

        End Try
1070:   Return listOfBatchData
    End Function ''end of DXADVGetBatchInfo

    ''' <summary>
    ''' Reads one channel, selected by chIndex, and hands its settings back through ByRef
    ''' parameters. Inside this method the chIndex and lChannelDecPoint parameters take precedence
    ''' over the module fields of the same names, so those assignments leave the fields untouched.
    ''' </summary>
    Friend Sub DXADVGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMin As Double, ByRef dChannelMax As Double, ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer, ByRef lChannelDataType As Integer, Optional ByRef iCC1Set As Integer = 0)

10:     Dim sbError As New System.Text.StringBuilder
20:     sbError.Append("DllDXADVFileAccess.DXADVGetChDataInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()

        ' As in the batch read, iHandle is either the caller's handle or one opened here for the
        ' length of the call.
        Dim iHandle As Integer

        ' None of the ByRef outputs are reset first, so after an exception they keep whatever had
        ' been assigned before it, plus the caller's original values for the rest.
        Try
60:         iHandle = CType(lhandle, Integer)
70:         If lhandle = 0 Then
                ' A file opened here is closed again on both the normal and the Catch path.
                DllDXADVOpenReadFile(sFileName, iHandle)
            End If
80:         tag.Value = ""
90:         Unit.Value = ""
100:        DllDXADVGetChannelInfo(iHandle, chIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)

110:        lChannelType = chType
120:        sChannelName = DllDXFileAccess.fkt_StrFilter(chname.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
130:        iChannelNo = CShort(Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
140:        sChannelTag = DllDXFileAccess.fkt_StrFilter(tag.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
150:        sChannelUnit = DllDXFileAccess.fkt_StrFilter(Unit.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
160:        lChannelDecPoint = decPnt
170:        dChannelMin = min
180:        dChannelMax = max
190:        lChannelColor = Color
200:        lChannelyAxis = yAxis
210:        lChannellinScl = linScl
220:        lChannellogMin = logMin
230:        lChannellogMax = logMax
240:        lChannelDataType = dataType


250:        If lhandle = 0 Then
                DllDXADVCloseFile(iHandle)
            End If
        Catch ex As Exception
            ' This is the same ownership rule as the normal path, applied before the failure is
            ' logged.
            If lhandle = 0 Then
                DllDXADVCloseFile(iHandle)
            End If

270:        sbError.Append("Error line: " & Err.Erl).AppendLine()
280:        sbError.Append(ex.ToString).AppendLine()
290:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main,
                          EventLogEntryType.Error, True)

        End Try
    End Sub

    ''' <summary>
    '''  Extended channel information
    ''' </summary>
    Friend Function DXADVGetChDataInfoEx(ByVal lhandle As Integer, ByVal sFileName As String) As List(Of cls_ListChannelInfo)
10:     Dim sbError As New System.Text.StringBuilder
20:     sbError.Append("DLLGXFileAccessFkt.DXADVGetChDataInfoEx").AppendLine()
30:     sbError.Append(sFileName).AppendLine()

        Dim rcUnit As cls_ListChannelInfo

        Dim iHandle As Integer
        ' This local chIndex hides the module field of the same name and is set from the loop
        ' counter before each channel read.
        Dim chIndex As Integer

50:     Dim listOfDataChannelInfo As New List(Of cls_ListChannelInfo)
        ' Gesamt is the sum of measured, math and external channel counts. For 10 measured, 4 math
        ' and 2 external channels it is 16, and indexes 0 to 15 are read in order.
        Dim Gesamt As Integer


        ' Unlike the other two methods, the close sits after End Try, so a file opened here is
        ' closed once whether or not the loop failed. The list keeps the channels read before any
        ' exception.
        Try
100:        iHandle = lhandle
110:        If lhandle = 0 Then
                ' A zero handle makes this call open the file itself, and the check after the Try
                ' closes it again.
                DllDXADVOpenReadFile(sFileName, iHandle)
            End If
120:        DllDXADVGetChannelNumInfo(iHandle, totalNum, measChNum, mathChNum, extChNum)

140:        Gesamt = measChNum + mathChNum + extChNum
150:        For i = 0 To Gesamt - 1
160:            rcUnit = New cls_ListChannelInfo

170:            chIndex = i
180:            tag.Value = ""
190:            Unit.Value = ""
200:            DllDXADVGetChannelInfo(iHandle, chIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)

210:            rcUnit.iChannelType = chType
220:            rcUnit.iChannelDataType = dataType
230:            rcUnit.iChannelDecPoint = decPnt
240:            rcUnit.dChannelMin = min
250:            rcUnit.dChannelMax = max
260:            rcUnit.iChannelColor = Color
270:            rcUnit.sChannelName = DllDXFileAccess.fkt_StrFilter(chname.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
280:            rcUnit.iChannelNo = CInt(Val(DllDXFileAccess.fkt_StrFilter(rcUnit.sChannelName, "0123456789", True)))
290:            rcUnit.sChannelTag = DllDXFileAccess.fkt_StrFilter(tag.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
300:            If rcUnit.sChannelTag.Trim.Length = 0 Then
                    ' A blank tag falls back to the channel name, so a channel named "CH001" with
                    ' no tag reports "CH001" as its tag.
                    rcUnit.sChannelTag = rcUnit.sChannelName
                End If
310:            rcUnit.sChannelTagComment = DllDXFileAccess.fkt_StrFilter(tag.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
320:            If rcUnit.sChannelTagComment.Trim.Length = 0 Then
                    ' The tag comment is filtered from the same tag buffer. When it is blank it
                    ' takes sChannelTag, which is only blank here if the channel name is blank
                    ' too.
                    rcUnit.sChannelTagComment = rcUnit.sChannelTag
                End If
330:            rcUnit.sChannelUnit = DllDXFileAccess.fkt_StrFilter(Unit.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
340:            rcUnit.iChannellogMin = logMin
350:            rcUnit.iChannellogMax = logMax
360:            rcUnit.iChannellinScl = linScl
370:            rcUnit.iChannelyAxis = yAxis

380:            listOfDataChannelInfo.Add(rcUnit)

390:        Next

        Catch ex As Exception
410:        sbError.Append("Error line: " & Err.Erl).AppendLine()
420:        sbError.Append(ex.ToString).AppendLine()
430:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main,
                          EventLogEntryType.Error, True)
        End Try
450:    If lhandle = 0 Then
            ' Closes only a file opened by this call, after both the normal and the failed path.
            DllDXADVCloseFile(iHandle)
        End If
460:    Return listOfDataChannelInfo
    End Function ''end of DXADVGetChDataInfoEx


End Module
