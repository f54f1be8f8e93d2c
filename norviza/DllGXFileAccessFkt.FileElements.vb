' Reads the header, start time, group names and batch data of one file through the DllGXFileAccess
' calls and returns them as a two-column array of ti_ names and their values. GXGetFileElements
' either works on the handle it is given or, when that handle is 0, opens the file by name and
' closes it again before returning. Each DLL query writes into shared fields of DllGXFileAccess,
' and the following steps read those fields, filter them and store the results in ti_ variables
' held outside the function. Those ti_ values therefore outlive the call. Any exception is logged
' and answered with a short two-row array instead of the full table.
Imports System.Math
Imports System.Text
Imports System.Runtime
Imports System.Runtime.InteropServices

Partial Module DllGXFileAccessFkt

#Region "Indexdaten und Index deklarationen zur GXFileReader Dll"
    ''' <summary>
    ''' Builds a String(,) returned as System.Array, with column 0 holding the ti_ name and column 1
    ''' its value. On success it has 56 rows in a fixed order, and on failure it has 2 rows, so
    ''' callers that index by position must check the row count. A nonzero lhandle is used as an
    ''' already open file and is left open; a zero lhandle makes the function open and close
    ''' sFileName itself.
    ''' </summary>
    Friend Function GXGetFileElements(ByVal lhandle As Integer, ByVal sFileName As String) As System.Array
        ' Character set passed to fkt_StrFilter for the file header, hardware ID, group names and
        ' batch name. Compared with remarkstring it keeps the comma but lacks the space,
        ' underscore, degree sign, percent, parentheses, slash, asterisk and at sign.
        Const textstring As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,"
        ' Character set used only for the mode code that becomes ti_R, so that field may keep
        ' spaces and the extra symbols listed above, but not commas.
        Const remarkstring As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ "

        ' Outputs of DllDXADVtoDateTime, in its argument order.
        Dim myhandle As Integer
        Dim myHour As Integer
        Dim myMonth As Integer
        Dim myYear As Integer
        Dim myDay As Integer
        Dim myMinute As Integer
        Dim mySecond As Integer

10:
        ' Created before the Try so the Catch can append to it. The numbered labels that follow
        ' exist so that Err.Erl in the Catch can report the last label passed before the failure.
        Dim mstrLogString1 As New System.Text.StringBuilder
20:     mstrLogString1.Append("DLLGXFileAccessFkt.GXGetFileElements").AppendLine()
30:     mstrLogString1.Append(sFileName).AppendLine()
40:
60:
70:
80:
90:
50:
        ' These receive the outputs of GXGetBatchInfo. Only the batch flag, batch name, batch
        ' number and the three comments are read afterwards. The batch number is padded for ti_L
        ' to ti_LLLL, so 7 gives "7", "07", "007" and "0007".
        Dim myBatchNo As Integer
        ' Declared as String but tested directly in the If after GXGetBatchInfo. VB converts it to
        ' Boolean there: "True" or a nonzero numeric string takes the batch branch, and text that
        ' does not convert raises InvalidCastException, which lands in the Catch.
        Dim myBatchFlag As String
        Dim myBatchName, myBatchComment2, myBatchComment1 As String
        Dim myBatchApplication As String
        Dim myBatchComment3 As String
        Dim myStartAction As String
        Dim myStartUser As String
        Dim myStopAction As String
        Dim myStopUser, myBatchText1, myBatchText2 As String
        Dim myBatchText3 As String
        Dim myBatchText4 As String
        Dim myBatchText5 As String
        Dim myBatchText6, myBatchText7, myBatchText8, myCommentUser1, myCommentTime1, myCommentUser2 As String
        Dim myCommentTime2 As String
        Dim myCommentUser3 As String
        Dim myCommentTime3 As String

        ' From here on, every failure ends in the Catch, which still closes a file opened by this
        ' call and returns the two-row error array.
        Try
            ''Dataarray füllen
            ' Alle Formatierungstags löschen
100:        DllDXFileAccess.sub_clearFormatTags()

110:        myhandle = lhandle
120:        If lhandle = 0 Then
                ' A zero handle means no file is open yet. The file is opened by name, and all
                ' later DLL calls use myhandle rather than lhandle. The connect info and common
                ' info calls after this fill the DllGXFileAccess fields that ti_F, ti_R, ti_C,
                ' ti_S and the start time are derived from, so they must run before those fields
                ' are read.
                dy_iErrStatus = DllGXFileAccess.DllGXFAOpenFile(sFileName, myhandle)
            End If
130:
            ''Connet Info
140:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetConnectInfo(myhandle, DllGXFileAccess.fileSerial, DllGXFileAccess.fileType, DllGXFileAccess.guid(0), DllGXFileAccess.fileguid(0), DllGXFileAccess.hardwareID, DllGXFileAccess.timeChangeFlag, DllGXFileAccess.startSerial, DllGXFileAccess.endSerial, DllGXFileAccess.startTimeSec, DllGXFileAccess.startTimeMsec, DllGXFileAccess.endTimeSec, DllGXFileAccess.endTimeMsec, DllGXFileAccess.startFactor, DllGXFileAccess.endFactor)

            ''COMMON INFOS
150:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetCommonInfo(myhandle, DllGXFileAccess.modeCode, DllGXFileAccess.fileHeader, DllGXFileAccess.dataNum, DllGXFileAccess.scanInterval, DllGXFileAccess.dstFlag, DllGXFileAccess.gxTimeZone, DllGXFileAccess.logDigit, DllGXFileAccess.crcStatus, DllGXFileAccess.trigIdx, DllGXFileAccess.trigTimeSec, DllGXFileAccess.trigTimeMsec)
160:        ti_F = Trim(DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.fileHeader, textstring, True))
170:        ti_R = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.modeCode, remarkstring, True)
180:
            ' Only the low field of the start time is converted, and the six outputs arrive in
            ' year, month, day, hour, minute, second order. The year is cut to its last two digits
            ' and then widened again with a pivot at 70. For example, 2023 gives "23" and then
            ' "2023", and 1985 gives "85" and then "1985". Because the pivot works on the two
            ' digits, 1969 gives "69" and then "2069".
            DllDXADVFileAccess.DllDXADVtoDateTime(DllGXFileAccess.startTimeSec.low, myYear, myMonth, myDay, myHour, myMinute, mySecond)
190:        ti_DD = myDay.ToString("00")
200:        ti_MM = myMonth.ToString("00")
210:        ti_YY = Right(myYear.ToString("00"), 2)
220:        ti_HH = myHour.ToString("00")
230:        ti__mm = myMinute.ToString("00")
240:        ti_SS = mySecond.ToString("00")
250:        ti_YYYY = IIf(Val(ti_YY) >= 70, "19" & ti_YY, "20" & ti_YY)
260:        ti_C = Trim(DllGXFileAccess.fileSerial.ToString)
270:        ti_S = Trim(DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.hardwareID, textstring, True))

            ''Group INFO
280:        dy_iErrStatus = DllGXFileAccess.DllGXFAGetGroupNum(myhandle, DllGXFileAccess.groupNum)
            ' Loops over the groups reported by DllGXFAGetGroupNum. When groupNum is 0 the loop
            ' does not run and ti_1 to ti_36 keep their previous values. Each DllGXFAGetGroupInfo
            ' call overwrites the same shared fields, so the group name has to be read within the
            ' same iteration.
            Dim iCnt As Integer
290:        For iCnt = 0 To DllGXFileAccess.groupNum - 1
300:            dy_iErrStatus = DllGXFileAccess.DllGXFAGetGroupInfo(myhandle, iCnt, DllGXFileAccess.grpValidFlag, DllGXFileAccess.grpNo, DllGXFileAccess.chNumInGrp, DllGXFileAccess.groupName)
310:            If DllGXFileAccess.grpValidFlag Then
320:                Select Case iCnt
                        ' Group index iCnt is stored in ti_(iCnt+1); for example, index 0 goes to
                        ' ti_1 and index 35 to ti_36. A group whose valid flag is false leaves its
                        ' ti_ slot unchanged, so it can still hold a name from an earlier file.
                        Case 0
                            ti_1 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
330:
                        Case 1
                            ti_2 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
340:
                        Case 2
                            ti_3 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
350:
                        Case 3
                            ti_4 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
360:
                        Case 4
                            ti_5 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
370:
                        Case 5
                            ti_6 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
380:
                        Case 6
                            ti_7 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
390:
                        Case 7
                            ti_8 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
400:
                        Case 8
                            ti_9 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
410:
                        Case 9
                            ti_10 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
420:
                        Case 10
                            ti_11 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
430:
                        Case 11
                            ti_12 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
440:
                        Case 12
                            ti_13 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
450:
                        Case 13
                            ti_14 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
460:
                        Case 14
                            ti_15 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
470:
                        Case 15
                            ti_16 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
480:
                        Case 16
                            ti_17 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
490:
                        Case 17
                            ti_18 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
500:
                        Case 18
                            ti_19 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
510:
                        Case 19
                            ti_20 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
520:
                        Case 20
                            ti_21 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
530:
                        Case 21
                            ti_22 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
540:
                        Case 22
                            ti_23 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
550:
                        Case 23
                            ti_24 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
560:
                        Case 24
                            ti_25 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
570:
                        Case 25
                            ti_26 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
580:
                        Case 26
                            ti_27 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
590:
                        Case 27
                            ti_28 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
600:
                        Case 28
                            ti_29 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
610:
                        Case 29
                            ti_30 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
620:
                        Case 30
                            ti_31 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
630:
                        Case 31
                            ti_32 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
640:
                        Case 32
                            ti_33 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
650:
                        Case 33
                            ti_34 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
660:
                        Case 34
                            ti_35 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
670:
                        Case 35
                            ti_36 = DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
680:
                        Case 36
690:                        DllDXFileAccess.fkt_StrFilter(DllGXFileAccess.groupName, textstring, True)
700:
                    End Select
710:
                End If
720:
            Next
730:
740:
750:        GXGetBatchInfo(lhandle, sFileName, myBatchFlag, myBatchName, myBatchNo, myBatchApplication, myBatchComment1, myBatchComment2, myBatchComment3, myStartAction, myStartUser, myStopAction, myStopUser, myBatchText1, myBatchText2, myBatchText3, myBatchText4, myBatchText5, myBatchText6, myBatchText7, myBatchText8, myCommentUser1, myCommentTime1, myCommentUser2, myCommentTime2, myCommentUser3, myCommentTime3)

760:        If myBatchFlag Then
770:            ti_B = DllDXFileAccess.fkt_StrFilter(myBatchName, textstring, True)
780:            ti_L = Trim(Str(myBatchNo))
790:            ti_LL = myBatchNo.ToString("00")
800:            ti_LLL = myBatchNo.ToString("000")
810:            ti_LLLL = myBatchNo.ToString("0000")
820:            ti_C1 = myBatchComment1
830:            ti_C2 = myBatchComment2
840:            ti_C3 = myBatchComment3

850:
            Else
860:            ti_B = ""
870:            ti_L = ""
880:            ti_LL = "00"
890:            ti_LLL = "000"
900:            ti_LLLL = "0000"
910:            ti_C1 = ""
920:            ti_C2 = ""
930:            ti_C3 = ""
940:
            End If
950:
            ' The row order here defines the positions callers see: fixed fields first, then ti_1
            ' to ti_36, then ti_R last, giving 56 rows with indices 0 to 55. ti_O is not assigned
            ' in this function, so its row carries whatever value ti_O already holds. When no
            ' batch is present, ti_LL, ti_LLL and ti_LLLL read as zero strings while ti_L is
            ' empty.
            Dim MesswerteDaten(,) As String = {{"ti_O", ti_O}, _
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
960:        If (lhandle = 0) Then
                ' The file is closed only when this call opened it. A handle supplied by the
                ' caller stays open, because the caller owns it.
                DllGXFileAccess.DllGXFACloseFile(myhandle)
            End If
970:        GXGetFileElements = MesswerteDaten


        Catch ex As Exception
990:        mstrLogString1.Append("Error line: " & Err.Erl).AppendLine()
1000:       mstrLogString1.Append(ex.ToString()).AppendLine()
1010:       clsLog.Eventlog(mstrLogString1, cls_LogEvents.EventPriority.Events0Main, System.Diagnostics.EventLogEntryType.Error, True)
1020:
            ' Only two rows are returned on failure: ti_O is empty, and ti_B holds whatever value
            ' it had when the exception occurred, which may come from an earlier call if the batch
            ' step was not reached.
            Dim Messwertefehler(,) As String = {{"ti_O", ""}, _
                                                {"ti_B", ti_B}}
1030:       If lhandle = 0 Then
                ' Same ownership rule as on the success path, so a failure after the file was
                ' opened here still releases the handle this function obtained.
                DllGXFileAccess.DllGXFACloseFile(myhandle)
            End If
1040:       GXGetFileElements = Messwertefehler
        End Try

    End Function

#End Region

End Module
