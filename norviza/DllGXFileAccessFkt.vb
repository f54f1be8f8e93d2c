' Reads the group layout of a file through the DllGXFileAccess library and turns it into a list of
' cls_ListGroups entries, each carrying a group name and a comma list of channel numbers. Both
' readers follow the same path. They open the file themselves only when the caller passes handle
' 0, then ask for the group count. For each group they read its info, and for each of its channels
' they read the file-wide channel index and, when that index is not negative, the channel details.
' Every library call writes into shared DllGXFileAccess fields, so each value is read before the
' next call overwrites it. Errors are logged with the last numeric label reached, and the entries
' built so far are still returned.
Imports System.Text


Partial Module DllGXFileAccessFkt
    ''' <summary>
    ''' Receives the status of each library call; every call overwrites it, so only the most recent
    ''' status remains.
    ''' </summary>
    Private dy_iErrStatus As Integer
    Private gl_lDayLightSettingFlag As Integer
    Private i As Integer
    Private j As Integer

    Friend Sub sub_GXClearValues()
    End Sub

    ''' <summary>
    ''' Adds one entry per group index, whether the group is valid or not, and fills the three ByRef
    ''' arrays in parallel by zero-based group index. A group count of 0 returns an empty list and
    ''' leaves the arrays untouched.
    ''' </summary>
    Friend Function GXGetGroupInfo(ByVal lhandle As Integer, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String) As List(Of cls_ListGroups)
10:
        Dim sbLogErg As New System.Text.StringBuilder
20:
        sbLogErg.Append("DLLGXFileAccessFkt.GXGetGroupInfo").AppendLine()
30:
        sbLogErg.Append(sFileName).AppendLine()
40:

50:

        Dim liGroupNo As Integer
        Dim arLGE As List(Of cls_ListGroups)
        arLGE = New List(Of cls_ListGroups)
70:
60:
        Dim lHandleLocal As Int32
        Try

80:

90:

100:
            ' A nonzero handle is used as given; 0 means the file is opened here and closed again
            ' at the end.
            lHandleLocal = lhandle
110:
            If lhandle = 0 Then dy_iErrStatus = DllGXFileAccess.DllGXFAOpenFile(sFileName, lHandleLocal)

120:

130:

140:
            ' The count lands in the shared groupNum field, which bounds the group loop.
            dy_iErrStatus = DllGXFileAccess.DllGXFAGetGroupNum(lHandleLocal, DllGXFileAccess.groupNum)

150:
            For liGroupNo = 0 To DllGXFileAccess.groupNum - 1
160:
                Dim lGE As New cls_ListGroups
170:
                ' Unlike in GXGetGroupInfoEx, the shared group fields are not reset before this
                ' call.
                dy_iErrStatus = DllGXFileAccess.DllGXFAGetGroupInfo(lHandleLocal, liGroupNo, DllGXFileAccess.grpValidFlag, DllGXFileAccess.grpNo, DllGXFileAccess.chNumInGrp, DllGXFileAccess.groupName)

190:
                ' The arrays grow for every group, valid or not, since the channel list below is
                ' kept for each group index; Preserve keeps the entries of earlier groups.
                ReDim Preserve arGroupName(liGroupNo)
200:
                ReDim Preserve arGroupChannelCount(liGroupNo)
210:
                ReDim Preserve arGroupChannel(liGroupNo)
180:
                ' Any nonzero flag counts as valid here, whereas GXGetGroupInfoEx requires a value
                ' above zero. An invalid group keeps default name, number and count in its entry
                ' and its array slots.
                If Not DllGXFileAccess.grpValidFlag = 0 Then
220:

                    arGroupName(liGroupNo) = fkt_StrFilter(DllGXFileAccess.groupName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

230:
                    arGroupChannelCount(liGroupNo) = DllGXFileAccess.chNumInGrp

240:
                    ' Entry numbers are one-based (index 0 gives group 1), while the arrays stay
                    ' zero-based.
                    lGE.lGroupNo = liGroupNo + 1
250:
                    lGE.sGroupName = arGroupName(liGroupNo)
260:
                    lGE.lGroupChannelCount = DllGXFileAccess.chNumInGrp
270:
                End If

                ' This local j hides the module-level j, so the channel loop leaves the shared
                ' field alone.
                Dim j As Integer

280:
                ' Runs for invalid groups too, using whatever chNumInGrp the group call left
                ' behind.
                For j = 0 To DllGXFileAccess.chNumInGrp - 1
290:
300:
                    dy_iErrStatus = DllGXFileAccess.DllGXFAGetGroupChInfo(lHandleLocal, liGroupNo, j, DllGXFileAccess.chIdxInFile, DllGXFileAccess.chShow, DllGXFileAccess.chMin, DllGXFileAccess.chMax, DllGXFileAccess.zoneMin, DllGXFileAccess.zoneMax, DllGXFileAccess.tripShow01, DllGXFileAccess.tripColor01, DllGXFileAccess.tripValue01, DllGXFileAccess.tripShow02, DllGXFileAccess.tripColor02, DllGXFileAccess.tripValue02, DllGXFileAccess.tripShow03, DllGXFileAccess.tripColor03, DllGXFileAccess.tripValue03, DllGXFileAccess.tripShow04, DllGXFileAccess.tripColor04, DllGXFileAccess.tripValue04, DllGXFileAccess.chColor, DllGXFileAccess.yAxisShow, DllGXFileAccess.yAxisType)

310:
                    ' A negative file index means the group slot has no channel in the file, so
                    ' nothing is appended for it.
                    If DllGXFileAccess.chIdxInFile >= 0 Then
320:

330:

                        dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelInfo(lHandleLocal, DllGXFileAccess.chIdxInFile, DllGXFileAccess.chType, DllGXFileAccess.dataType, DllGXFileAccess.deciPos, DllGXFileAccess.scaleFmt, DllGXFileAccess.linearMin, DllGXFileAccess.linearMax, DllGXFileAccess.logMin, DllGXFileAccess.logMax, DllGXFileAccess.chColor, DllGXFileAccess.channelName, DllGXFileAccess.tagNo, DllGXFileAccess.tagComment, DllGXFileAccess.unit, DllGXFileAccess.low, DllGXFileAccess.high)

340:
                        fkt_StrFilter(DllGXFileAccess.channelName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

                        Dim iChannelNo As Int16
350:
                        ' Val of the digit-filtered name gives the channel number; a name without
                        ' digits gives 0, and a value above 32767 overflows Int16 and ends the
                        ' read in the Catch.
                        iChannelNo = Val(fkt_StrFilter(DllGXFileAccess.channelName, "0123456789", True))

360:
                        ' Numbers keep a trailing comma here, and duplicates and zeros are kept;
                        ' channels 1 and 2 give "1,2,".
                        arGroupChannel(liGroupNo) += iChannelNo & ","
370:
                    End If
380:
                Next
390:
                lGE.sGroupChannelList = arGroupChannel(liGroupNo)
400:

                arLGE.Add(lGE)
410:
            Next
430:
        Catch ex As Exception
440:
            ' Err.Erl reports the last numeric label passed, and these labels are not in ascending
            ' order, so the value is not a position count.
            sbLogErg.Append("Error line: " & Err.Erl).AppendLine()
450:
            sbLogErg.Append(ex.ToString).AppendLine()
460:
            clsLog.Eventlog(sbLogErg, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
470:
        End Try
420:
        ' Only a file opened here is closed, and this also runs after the Catch.
        If lhandle = 0 Then DllGXFileAccess.DllGXFACloseFile(lHandleLocal)

        Return arLGE
    End Function

    ''' <summary>
    ''' Adds entries only for groups whose flag is above zero, takes the group number from the
    ''' library, and builds deduplicated, comma-trimmed lists of numbers and names. With
    ''' bDemoVersion, which defaults to True, the name and both lists become "DEMO" while number and
    ''' count are kept.
    ''' </summary>
    Friend Function GXGetGroupInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListGroups)
10:
        Dim sbLogErg As New System.Text.StringBuilder
20:
        sbLogErg.Append("DLLGXFileAccessFkt.GXGetGroupInfoEx").AppendLine()
30:
        sbLogErg.Append(sFileName).AppendLine()
40:

50:

        Dim arLGE As List(Of cls_ListGroups)
        arLGE = New List(Of cls_ListGroups)
70:
60:
        Dim lHandleLocal As Int32
        Try

80:

90:

100:
            lHandleLocal = lhandle
110:
            If lhandle = 0 Then dy_iErrStatus = DllGXFileAccess.DllGXFAOpenFile(sFileName, lHandleLocal)

120:
            Dim sGroupChannels As String = ""
            Dim sGroupChannelsName As String = ""
            Dim liGroupNo As Integer
            Dim sChannelName As String
            Dim liChannelsInGroup As Integer

130:

140:
            dy_iErrStatus = DllGXFileAccess.DllGXFAGetGroupNum(lHandleLocal, DllGXFileAccess.groupNum)

150:
            For liGroupNo = 0 To DllGXFileAccess.groupNum - 1
                ' The library fields are shared module state, so they are reset to start each
                ' group from zero and blank rather than from the previous group's values. The
                ' name buffer keeps its size, because the library writes only up to its length.
                DllGXFileAccess.chNumInGrp = 0
                DllGXFileAccess.groupName = Space(32)
                DllGXFileAccess.grpNo = 0

170:
                dy_iErrStatus = DllGXFileAccess.DllGXFAGetGroupInfo(lHandleLocal, liGroupNo, DllGXFileAccess.grpValidFlag, DllGXFileAccess.grpNo, DllGXFileAccess.chNumInGrp, DllGXFileAccess.groupName)

180:
                If DllGXFileAccess.grpValidFlag > 0 Then
                    ' Gruppennamen gültig ( egal ob Kanäle existieren)
160:
                    Dim lGE As New cls_ListGroups
                    ' Both lists restart per group so channels do not carry over from the previous
                    ' group.
                    sGroupChannelsName = ""
                    sGroupChannels = ""

240:
                    lGE.lGroupNo = DllGXFileAccess.grpNo
250:
                    lGE.sGroupName = fkt_StrFilter(DllGXFileAccess.groupName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                    ' Counts only distinct positive channel numbers, so it can be below
                    ' chNumInGrp; numbers 5, 5 and 0 give a count of 1.
                    lGE.lGroupChannelCount = 0
280:
                    For liChannelsInGroup = 0 To DllGXFileAccess.chNumInGrp - 1

                        sChannelName = ""
290:
300:
                        dy_iErrStatus = DllGXFileAccess.DllGXFAGetGroupChInfo(lHandleLocal, liGroupNo, liChannelsInGroup, DllGXFileAccess.chIdxInFile, DllGXFileAccess.chShow, DllGXFileAccess.chMin, DllGXFileAccess.chMax, DllGXFileAccess.zoneMin, DllGXFileAccess.zoneMax, DllGXFileAccess.tripShow01, DllGXFileAccess.tripColor01, DllGXFileAccess.tripValue01, DllGXFileAccess.tripShow02, DllGXFileAccess.tripColor02, DllGXFileAccess.tripValue02, DllGXFileAccess.tripShow03, DllGXFileAccess.tripColor03, DllGXFileAccess.tripValue03, DllGXFileAccess.tripShow04, DllGXFileAccess.tripColor04, DllGXFileAccess.tripValue04, DllGXFileAccess.chColor, DllGXFileAccess.yAxisShow, DllGXFileAccess.yAxisType)

310:
                        If DllGXFileAccess.chIdxInFile >= 0 Then
320:

330:

                            dy_iErrStatus = DllGXFileAccess.DllGXFAGetChannelInfo(lHandleLocal, DllGXFileAccess.chIdxInFile, DllGXFileAccess.chType, DllGXFileAccess.dataType, DllGXFileAccess.deciPos, DllGXFileAccess.scaleFmt, DllGXFileAccess.linearMin, DllGXFileAccess.linearMax, DllGXFileAccess.logMin, DllGXFileAccess.logMax, DllGXFileAccess.chColor, DllGXFileAccess.channelName, DllGXFileAccess.tagNo, DllGXFileAccess.tagComment, DllGXFileAccess.unit, DllGXFileAccess.low, DllGXFileAccess.high)

340:
                            ' The filtered name is appended in the same step as its number,
                            ' keeping both lists in the same order.
                            sChannelName = fkt_StrFilter(DllGXFileAccess.channelName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

                            Dim iChannelNo As Int16
350:
                            iChannelNo = Val(fkt_StrFilter(DllGXFileAccess.channelName, "0123456789", True))
                            ' A name without digits yields 0 and is left out of both lists and the
                            ' count.
                            If iChannelNo > 0 Then
                                ' A number already in the list is not appended again, and the
                                ' channel count grows only when a number is appended. The list is
                                ' searched with a comma on both sides, so 3 is not found in "13,".
                                If Not ("," & sGroupChannels).Contains("," & iChannelNo & ",") Then
360:
                                    sGroupChannelsName &= sChannelName & ","
361:
                                    sGroupChannels &= iChannelNo & ","
                                    lGE.lGroupChannelCount += 1
                                End If

                            End If
370:
                        End If
380:
                    Next
381:
                    ' Drops the trailing comma: "4,7," becomes "4,7", and an empty list stays
                    ' empty.
                    sGroupChannelsName = If(sGroupChannelsName.EndsWith(","), sGroupChannelsName.Substring(0, sGroupChannelsName.Length - 1), sGroupChannelsName)
382:
                    sGroupChannels = If(sGroupChannels.EndsWith(","), sGroupChannels.Substring(0, sGroupChannels.Length - 1), sGroupChannels)
390:
                    lGE.sGroupChannelList = sGroupChannels
391:
                    lGE.sGroupChannelListName = sGroupChannelsName
                    If bDemoVersion Then
                        lGE.sGroupName = "DEMO"
392:
                        lGE.sGroupChannelList = "DEMO"
393:
                        lGE.sGroupChannelListName = "DEMO"
                    End If
400:
                    ' Invalid groups never reach the list, so entry positions do not match group
                    ' indices.
                    arLGE.Add(lGE)
270:
                End If
410:
            Next
420:
            ' The Catch closes as well, so a file opened here is released whether or not the read
            ' fails.
            If lhandle = 0 Then DllGXFileAccess.DllGXFACloseFile(lHandleLocal)
430:
        Catch ex As Exception
            If lhandle = 0 Then DllGXFileAccess.DllGXFACloseFile(lHandleLocal)
440:
            ' As in GXGetGroupInfo, the logged label is the last one reached, not an ordered
            ' position.
            sbLogErg.Append("Error line: " & Err.Erl).AppendLine()
450:
            sbLogErg.Append(ex.ToString).AppendLine()
460:
            clsLog.Eventlog(sbLogErg, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
470:
        End Try
        ' After an error this holds the groups completed before it.
        Return arLGE
    End Function

End Module
