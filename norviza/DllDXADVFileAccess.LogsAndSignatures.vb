' Reads the audit log entries and the electronic signature records of a recorder data file through
' the DllDXADV calls and turns each record into a list item with readable text and formatted
' times. Both readers follow the same path: open the file only when no handle is given, read the
' connection info for its time-change count, get the record count, then fetch and convert one
' record per index. The native calls write into module-level fields shared across this partial
' module (logTime, status, timeChangeCnt and others), so every record is read and copied before
' the next one overwrites them. ConvertRecorderTimeInSecToDateTime turns recorder seconds plus
' milliseconds into culture-formatted date and time strings for both readers. Failures are caught
' and written to the event log, and the caller gets whatever was collected up to that point.
Imports System.Runtime.InteropServices
Imports System.Text

Partial Module DllDXADVFileAccess


#Region "Read logs"
    ''' <summary>
    ''' Returns one cls_ListLog per log entry in the file. With lhandle 0 the method opens sFileName
    ''' itself and closes it at the end; with a nonzero lhandle it reads through the caller's
    ''' handle, ignores sFileName except in error text and leaves the file open. The list is empty
    ''' when the file has no entries or when a failure happens before the first entry is added.
    ''' </summary>
    Friend Function DXADVGetLogInfoEx(ByVal lhandle As Int32, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListLog)
        Dim i As Integer
        Dim fHandle As Integer
        ' hd_indx is a progress marker only: each step stores a new value so the Catch block can
        ' report how far the method got before an exception.
        Dim hd_indx As Integer = 10

        hd_indx = 20
        Dim ReturnValue As New List(Of cls_ListLog)

        hd_indx = 30
        Dim sbErrorMsg As New StringBuilder

        hd_indx = 40
        ' The error text is started before the Try so that the method name and file name are
        ' always at the head of any logged failure.
        sbErrorMsg.Append("DllDXADVFileAccess.DXADVGetLogInfoEx").AppendLine()
        hd_indx = 50
        sbErrorMsg.Append(sFileName).AppendLine()
        hd_indx = 60

        hd_indx = 70
        Dim ListLogData As cls_ListLog
        Try
            hd_indx = 80
            Dim iLogCnt As Integer = 0

            hd_indx = 90
            msgStr.Value = ""
            hd_indx = 100
            userName.Value = ""
            hd_indx = 110
            ' fHandle is the handle all later calls use; it is either the caller's handle or, when
            ' lhandle is 0, the one the open call writes into it.
            fHandle = lhandle
            hd_indx = 120
            If lhandle = 0 Then
                'call DXADVOpenFile to get handle and status
                DllDXADVOpenReadFile(sFileName, fHandle)
            End If
            hd_indx = 130
            ' Fills module-level fields with the file's connection info. Of these, only
            ' timeChangeCnt is used later here, passed to every time conversion, so this call must
            ' come before the loop.
            DllDXADVGetCnctInfo(fHandle, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
            hd_indx = 140
            'call DXADVGetLogNum
            DllDXADVGetLogNum(fHandle, messageNum)
            hd_indx = 150
            iLogCnt = messageNum
            hd_indx = 160
            ReturnValue.Clear()
            hd_indx = 170
            ' i is the zero-based entry index passed to the native call and also stored as LogNo.
            For i = 0 To iLogCnt - 1
                hd_indx = 180
                ' A fresh object per entry, so each list element is independent of the shared
                ' fields that the next iteration overwrites.
                ListLogData = New cls_ListLog
                hd_indx = 190
                ' Overwrites the shared fields logSerial, logTime, logmsec, factor, action,
                ' logUserName, actionInfo1, actionInfo2, actionInfoString and subLogNum for entry
                ' i; everything below reads them before the next iteration replaces them.
                DllDXADVGetLogInfo(fHandle, i, logSerial, logTime, logmsec, factor, action, logUserName.Value, actionInfo1, actionInfo2, actionInfoString.Value, subLogNum)

                hd_indx = 200
                ' Starts empty so an entry without sub-logs still gets a defined string instead of
                ' whatever cls_ListLog sets by default.
                ListLogData.sLogStrSub = ""
                hd_indx = 210
                If subLogNum > 0 Then
                    hd_indx = 220
                    ' Sub-log texts are joined into one string: the first stands alone and each
                    ' later one is prefixed with " | ", so three sub-logs "A", "B" and "C" give "A
                    ' | B | C" after filtering.
                    For j = 0 To subLogNum - 1
                        hd_indx = 230
                        DllDXADVGetSubLogInfo(fHandle, i, j, logSerial, subLogString.Value)
                        hd_indx = 240
                        If j = 0 Then
                            hd_indx = 250
                            ' Each sub-log string is passed through fkt_StrFilter with the
                            ' characters space, CR, LF and tab and the flag False, unlike the flag
                            ' True used for the user and action text below.
                            ListLogData.sLogStrSub = DllDXFileAccess.fkt_StrFilter(subLogString.Value, " " & vbCrLf & vbTab, False)
                            hd_indx = 260
                        Else
                            hd_indx = 270
                            ListLogData.sLogStrSub &= " | " & DllDXFileAccess.fkt_StrFilter(subLogString.Value, " " & vbCrLf & vbTab, False)
                            hd_indx = 280
                        End If
                        hd_indx = 290
                    Next
                    hd_indx = 300
                End If
                hd_indx = 310
                ' LogNo keeps the zero-based index, while the signature reader numbers its items
                ' from 1.
                ListLogData.LogNo = i
                hd_indx = 320
                ListLogData.logSerial = logSerial
                hd_indx = 330
                ' The raw factor code is kept in lLogFactor beside its text, so callers can still
                ' tell codes apart that all map to "unknown".
                ListLogData.lLogFactor = factor
                hd_indx = 340
                ' Factor codes 0 to 5 and 100 have fixed texts; any other value, including
                ' negatives, becomes "unknown".
                Select Case factor
                    Case 0
                        ListLogData.sLogFactor = "None"
                        hd_indx = 350
                    Case 1
                        ListLogData.sLogFactor = "Key entry"
                        hd_indx = 360
                    Case 2
                        ListLogData.sLogFactor = "Remote entry"
                        hd_indx = 370
                    Case 3
                        ListLogData.sLogFactor = "Communication entry"
                        hd_indx = 380
                    Case 4
                        ListLogData.sLogFactor = "Event entry"
                        hd_indx = 390
                    Case 5
                        ListLogData.sLogFactor = "System entry"
                        hd_indx = 400
                    Case 100
                        ListLogData.sLogFactor = "PC Software entry"
                        hd_indx = 410
                    Case Else
                        ListLogData.sLogFactor = "unknown"
                        hd_indx = 420
                End Select
                hd_indx = 430
                ' The action string and the user name are both passed through fkt_StrFilter with
                ' the same character set of digits, Latin letters, German umlauts, ß, the degree
                ' sign and a few punctuation marks, with the flag True, and are then trimmed of
                ' outer spaces.
                ListLogData.sLogStr = Trim(DllDXFileAccess.fkt_StrFilter(actionInfoString.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
                hd_indx = 440
                ListLogData.sLogUser = Trim(DllDXFileAccess.fkt_StrFilter(logUserName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
                hd_indx = 450
                ' As with the factor, the raw action code is stored next to the text built below.
                ListLogData.lLogAction = action
                hd_indx = 460
                ' The action codes fall into blocks: 0 and 1, then codes from &H10000, &H20000,
                ' &H30000, &H1000000 and &H1010000 upward. There is no Case Else, so an unlisted
                ' code leaves sLogAction as the new cls_ListLog instance sets it.
                Select Case action
                    Case 0 'Error
                        ' actionInfo1 is appended with no separator: action 0 with actionInfo1 5
                        ' gives "Error5", and action 1 with actionInfo1 12 gives "Warning12".
                        ListLogData.sLogAction = "Error" & actionInfo1.ToString
                        hd_indx = 470
                    Case 1
                        ListLogData.sLogAction = "Warning" & actionInfo1.ToString
                        hd_indx = 480
                    Case 65536
                        ListLogData.sLogAction = "A/D calibration mode"
                        hd_indx = 490
                    Case 65537
                        ListLogData.sLogAction = "A/D calibration"
                        hd_indx = 500
                    Case 131072
                        ListLogData.sLogAction = "Power off"
                        hd_indx = 510
                    Case 131073
                        ListLogData.sLogAction = "Power on"
                        hd_indx = 520
                    Case 131074
                        ListLogData.sLogAction = "Login"
                        hd_indx = 530
                    Case 131075
                        ListLogData.sLogAction = "Logout"
                        hd_indx = 540
                    Case 131076
                        ListLogData.sLogAction = "Invalid user"
                        hd_indx = 550
                    Case 196608
                        ListLogData.sLogAction = "Change Password"
                        hd_indx = 560
                    Case 196609
                        ListLogData.sLogAction = "Unauthorized access ACK"
                        hd_indx = 570
                    Case 196610
                        hd_indx = 580
                        ListLogData.sLogAction = "Start memory"
                        hd_indx = 590
                        ' In the batch-related cases actionInfo1 0 marks the group as invalid; any
                        ' other value makes actionInfo2 the group number. For example actionInfo1
                        ' 1 and actionInfo2 3 give "Start memory; Valid batch group No.:3".
                        If actionInfo1 = 0 Then
                            ListLogData.sLogAction &= "; Invalid batch group No."
                            hd_indx = 600
                        Else
                            ListLogData.sLogAction &= "; Valid batch group No.:" & actionInfo2.ToString
                            hd_indx = 610
                        End If
                        hd_indx = 620
                    Case 196611
                        hd_indx = 630
                        ListLogData.sLogAction = "Stop memory"
                        hd_indx = 640
                        If actionInfo1 = 0 Then
                            ListLogData.sLogAction &= "; Invalid batch group No."
                            hd_indx = 650
                        Else
                            ListLogData.sLogAction &= "; Valid batch group No.:" & actionInfo2.ToString
                            hd_indx = 660
                        End If
                        hd_indx = 670
                    Case 196612
                        ListLogData.sLogAction = "Alarm Ack"
                        hd_indx = 680
                        ' actionInfo1 is a channel number and actionInfo2 an alarm level, each
                        ' with 0 meaning all. actionInfo1 0 and actionInfo2 2 give "Alarm Ack; All
                        ' Channels; Alarm Level:2".
                        If actionInfo1 = 0 Then
                            ListLogData.sLogAction &= "; All Channels"
                            hd_indx = 690
                        Else
                            ListLogData.sLogAction &= "; Channel No.:" & actionInfo1.ToString
                            hd_indx = 700
                        End If
                        hd_indx = 710
                        If actionInfo2 = 0 Then
                            ListLogData.sLogAction &= "; All Alarm Level"
                            hd_indx = 720
                        Else
                            ListLogData.sLogAction &= "; Alarm Level:" & actionInfo2.ToString
                            hd_indx = 730
                        End If
                        hd_indx = 740
                    Case 196613
                        ListLogData.sLogAction = "Alarm Display Reset"
                        hd_indx = 750
                    Case 196614
                        ListLogData.sLogAction = "Message"
                        hd_indx = 760
                        ' Same batch group rule as for start and stop memory: actionInfo2 is shown
                        ' only when actionInfo1 is nonzero.
                        If actionInfo1 = 0 Then
                            hd_indx = 770
                            ListLogData.sLogAction &= "; Invalid batch group No."
                            hd_indx = 780
                        Else
                            ListLogData.sLogAction &= "; Valid batch group No.:" & actionInfo2.ToString
                            hd_indx = 790
                        End If
                        hd_indx = 800
                    Case 196615
                        ListLogData.sLogAction = "Manual Sample"
                        hd_indx = 810
                    Case 196616
                        ListLogData.sLogAction = "Start Math function"
                        hd_indx = 820
                    Case 196617
                        ListLogData.sLogAction = "Stop Math function"
                        hd_indx = 830
                    Case 196618
                        ListLogData.sLogAction = "Reset Math data"
                        hd_indx = 840
                        If actionInfo1 = 0 Then
                            hd_indx = 850
                            ListLogData.sLogAction &= "; Invalid batch group No."
                            hd_indx = 860
                        Else
                            ListLogData.sLogAction &= "; Valid batch group No.:" & actionInfo2.ToString
                            hd_indx = 870
                        End If
                        hd_indx = 880
                    Case 196619
                        ListLogData.sLogAction = "No Math data ACK"
                        hd_indx = 890
                    Case 196620
                        ListLogData.sLogAction = "Snapshot"
                        hd_indx = 900
                    Case 196621
                        ListLogData.sLogAction = "Start mail"
                        hd_indx = 910
                    Case 196622
                        ListLogData.sLogAction = "Stop mail"
                        hd_indx = 920
                    Case 196623
                        ListLogData.sLogAction = "Save Display Data"
                        hd_indx = 930
                        If actionInfo1 = 0 Then
                            ListLogData.sLogAction &= "; Invalid batch group No."
                            hd_indx = 940
                        Else
                            ListLogData.sLogAction &= "; Valid batch group No.:" & actionInfo2.ToString
                            hd_indx = 950
                        End If
                        hd_indx = 960
                    Case 196624
                        ListLogData.sLogAction = "Save Event Data"
                        hd_indx = 970
                        If actionInfo1 = 0 Then
                            ListLogData.sLogAction &= "; Invalid batch group No."
                            hd_indx = 980
                        Else
                            ListLogData.sLogAction &= "; Valid batch group No.:" & actionInfo2.ToString
                            hd_indx = 990
                        End If
                        hd_indx = 1000
                    Case 196625
                        ListLogData.sLogAction = "Load Display Data"
                        hd_indx = 1010
                    Case 196626
                        ListLogData.sLogAction = "Load Event Data"
                        hd_indx = 1020
                    Case 196627
                        ListLogData.sLogAction = "Manual data save to removable media."
                        hd_indx = 1030
                    Case 196628
                        ListLogData.sLogAction = "New time after time change or adjustment"
                        hd_indx = 1040
                    Case 196629
                        ListLogData.sLogAction = "Time Correction"
                        hd_indx = 1050
                    Case 196630
                        ' Here the filtered action string is appended to the fixed text as well as
                        ' being stored in sLogStr.
                        ListLogData.sLogAction = "Time adjustment start; " & Trim(DllDXFileAccess.fkt_StrFilter(actionInfoString.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
                        hd_indx = 1060
                    Case 196631
                        ListLogData.sLogAction = "Time adjustment stop"
                        hd_indx = 1070
                    Case 196632
                        ListLogData.sLogAction = "Time adjustment by the SNTP server"
                        hd_indx = 1080
                    Case 196633
                        ListLogData.sLogAction = "Switch between normal and daylight saving"
                        hd_indx = 1090
                    Case 196634
                        ListLogData.sLogAction = "Set batch number"
                        hd_indx = 1100
                        If actionInfo1 = 0 Then
                            ListLogData.sLogAction &= "; Invalid batch group No."
                            hd_indx = 1110
                        Else
                            ListLogData.sLogAction &= "; Valid batch group No.:" & actionInfo2.ToString
                            hd_indx = 1120
                        End If
                        hd_indx = 1130
                    Case 196635
                        ListLogData.sLogAction = "Set lot number"
                        hd_indx = 1140
                        If actionInfo1 = 0 Then
                            ListLogData.sLogAction &= "; Invalid batch group No."
                            hd_indx = 1150
                        Else
                            ListLogData.sLogAction &= "; Valid batch group No.:" & actionInfo2.ToString
                            hd_indx = 1160
                        End If
                        hd_indx = 1170
                    Case 196636
                        ListLogData.sLogAction = "Writing to batch text field"
                        hd_indx = 1180
                        If actionInfo1 = 0 Then
                            ListLogData.sLogAction &= "; Invalid batch group No."
                            hd_indx = 1190
                        Else
                            ListLogData.sLogAction &= "; Valid batch group No.:" & actionInfo2.ToString
                            hd_indx = 1200
                        End If
                        hd_indx = 1210
                    Case 196637
                        ListLogData.sLogAction = "Second display update rate"
                        hd_indx = 1220
                    Case 196638
                        ListLogData.sLogAction = "Standard display update rate"
                        hd_indx = 1230
                    Case 196639
                        ListLogData.sLogAction = "Modbus client manual recovery"
                        hd_indx = 1240
                    Case 196640
                        ListLogData.sLogAction = "Modbus master manual recovery"
                        hd_indx = 1250
                    Case 196641
                        ListLogData.sLogAction = "Timer Reset" & vbTab & "; " & vbTab & "Timer No., 0 means All Timers are reset"
                        hd_indx = 1260
                    Case 196642
                        ListLogData.sLogAction = "Match time timer reset; Timer No."
                        hd_indx = 1270
                    Case 196643
                        ' The switch number comes from actionInfo1 and follows a tab; the
                        ' edge-switch case below puts two tabs in front of it.
                        ListLogData.sLogAction = "Event level switch on; Switch No." & vbTab & actionInfo1.ToString()
                        hd_indx = 1280
                    Case 196644
                        ListLogData.sLogAction = "Event level switch off; Switch No." & vbTab & actionInfo1.ToString()
                        hd_indx = 1290
                    Case 196645
                        ListLogData.sLogAction = "Event edge switch; Switch No." & vbTab & vbTab & actionInfo1.ToString()
                        hd_indx = 1300
                    Case 196646
                        ListLogData.sLogAction = "Shift to setting mode at start"
                        hd_indx = 1310
                    Case 196647
                        ListLogData.sLogAction = "Shift to setting mode"
                        hd_indx = 1320
                    Case 196648
                        ListLogData.sLogAction = "Shift to basic setting mode at start"
                        hd_indx = 1330
                    Case 196649
                        ListLogData.sLogAction = "Shift to basic setting mode"
                        hd_indx = 1340
                    Case 196650
                        ListLogData.sLogAction = "Shirt to operation mode"
                        hd_indx = 1350
                    Case 196651
                        ' These three exchange cases combine the channel or command number from
                        ' actionInfo1, three spaces and the filtered action string, e.g.
                        ' actionInfo1 4 with string "ok" ends in "No.4   ok".
                        ListLogData.sLogAction = "Writing to communication input channel; Communication Channel No." & actionInfo1.ToString & "   " & Trim(DllDXFileAccess.fkt_StrFilter(actionInfoString.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
                        hd_indx = 1360
                    Case 196652
                        ListLogData.sLogAction = "Modbus client exchange execution; Command No." & actionInfo1.ToString & "   " & Trim(DllDXFileAccess.fkt_StrFilter(actionInfoString.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
                        hd_indx = 1370
                    Case 196653
                        ListLogData.sLogAction = "Modbus master exchange execution; Command No." & actionInfo1.ToString & "   " & Trim(DllDXFileAccess.fkt_StrFilter(actionInfoString.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
                        hd_indx = 1380
                    Case 196654
                        ListLogData.sLogAction = "Settings saved in setting mode"
                        hd_indx = 1390
                    Case 196655
                        ListLogData.sLogAction = "Settings loaded in setting mode"
                        hd_indx = 1400
                    Case 196656
                        ListLogData.sLogAction = "Settings loaded in basic setting mode"
                        hd_indx = 1410
                    Case 196657
                        ListLogData.sLogAction = "Clear1"
                        hd_indx = 1420
                    Case 196658
                        ListLogData.sLogAction = "Clear2"
                        hd_indx = 1430
                    Case 196659
                        ListLogData.sLogAction = "Clear3"
                        hd_indx = 1440
                    Case 196660
                        ListLogData.sLogAction = "Clear4"
                        hd_indx = 1450
                    Case 196661
                        ListLogData.sLogAction = "Input calibration finished"
                        hd_indx = 1460
                    Case 196662
                        ListLogData.sLogAction = "Due date for the next input calibration is over"
                        hd_indx = 1470

                    Case 16777217
                        ' In the configuration-change cases actionInfo1 follows the word "file"
                        ' with no separator, so actionInfo1 12 yields text ending in
                        ' "configuration file12".
                        ListLogData.sLogAction = "Change configuration(Basic setting mode); configuration serial No. for configuration file" & actionInfo1.ToString
                        hd_indx = 1480
                    Case 16777218
                        ListLogData.sLogAction = "Change configuration(Setting mode); configuration serial No. for configuration file" & actionInfo1.ToString
                        hd_indx = 1490
                    Case 16777219
                        ListLogData.sLogAction = "Change configuration(Basic setting mode and  Setting mode); configuration serial No. for configuration file" & actionInfo1.ToString
                        hd_indx = 1500
                    Case 16777220
                        ListLogData.sLogAction = "Change configuration(Login information); configuration serial No. for configuration file" & actionInfo1.ToString
                        hd_indx = 1510
                    Case 16777221
                        ListLogData.sLogAction = "Change configuration(Basic setting mode and Login information); configuration serial No. for configuration file" & actionInfo1.ToString
                        hd_indx = 1520
                    Case 16777222
                        ListLogData.sLogAction = "Change configuration(Setting mode & Login information); configuration serial No. for configuration file" & actionInfo1.ToString
                        hd_indx = 1530
                    Case 16777223
                        ListLogData.sLogAction = "Change configuration(All); configuration serial No. for configuration file" & actionInfo1.ToString
                        hd_indx = 1540
                    Case 16842752
                        ' Channel and level come from actionInfo1 and actionInfo2, separated by
                        ' tabs and semicolons.
                        ListLogData.sLogAction = "AlarmSet" & vbTab & "; Channel No." & actionInfo1.ToString & " ;  " & vbTab & "Level No. " & actionInfo2.ToString
                        hd_indx = 1550
                    Case 16842753
                        ' For the two input calibration cases actionInfo1 is the channel and
                        ' actionInfo2 is either the number of points or the point number.
                        ListLogData.sLogAction = "Input calibration point change; Channel No." & actionInfo1.ToString & "; number of points" & actionInfo2.ToString
                        hd_indx = 1560
                    Case 16842754
                        ListLogData.sLogAction = "Input calibration value change; Channel No." & actionInfo1.ToString & "; point No." & actionInfo2.ToString
                        hd_indx = 1570
                    Case 16842755
                        ListLogData.sLogAction = "Alarm delay set" & vbTab & "; " & vbTab & "Channel No." & actionInfo1.ToString
                        hd_indx = 1580
                    Case 16842756
                        ListLogData.sLogAction = "Set message" & vbTab & "; " & vbTab & "Message No." & actionInfo1.ToString
                        hd_indx = 1590
                    Case 16842757
                        ListLogData.sLogAction = "Save folder set"
                        hd_indx = 1600
                End Select
                hd_indx = 1610
                'special calculations
                '--------------------
                hd_indx = 1620
                ' Converts the entry time with flag 0, so the converter skips its daylight branch;
                ' Nothing stands in for the unused DateTime output. Date, time with milliseconds
                ' and time without milliseconds go straight into the entry's fields, using the
                ' timeChangeCnt read from the connection info.
                ConvertRecorderTimeInSecToDateTime(logTime, logmsec, Nothing, 0, timeChangeCnt, ListLogData.sLogDate, ListLogData.sLogTimeWithMsec, ListLogData.sLogTime)
                'set time in sec when possible (with or without msec)
                hd_indx = 1630
                ' This field gets the seconds; for lTimeInMSec the milliseconds are padded to three
                ' digits and joined to the seconds as text. Example: logTime 1156330800 and logmsec
                ' 45 give "1156330800045".
                ListLogData.lTimeInSec = logTime
                hd_indx = 1640
                ListLogData.lTimeInMSec = logTime.ToString & logmsec.ToString("000")

                hd_indx = 1650
                ' The entry is added only after all of its fields are set, so an exception partway
                ' through a record drops that record but keeps every earlier one.
                ReturnValue.Add(ListLogData)

                hd_indx = 1660
            Next

            hd_indx = 1670
        Catch ex As Exception
            ' The Catch does not rethrow: it logs method name, file name, the last hd_indx and the
            ' exception, and execution continues to the close and return below.
            sbErrorMsg.Append("Error line: " & hd_indx).AppendLine
            hd_indx = 1680
            hd_indx = 1690
            sbErrorMsg.Append(ex.ToString).AppendLine()
            hd_indx = 1700
            clsLog.Eventlog(sbErrorMsg, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            hd_indx = 1710
        End Try
        hd_indx = 1720
        ' Runs after the Try whether or not an exception occurred, and closes only a handle that
        ' this method opened; a caller-supplied handle stays open for further reads.
        If lhandle = 0 Then
            DllDXADVCloseFile(fHandle)
        End If
        hd_indx = 1730
        ' May be a partial list when the Catch ran; the only sign of the failure is the event log
        ' entry.
        Return ReturnValue
    End Function
#End Region

#Region "Read sign"
    ''' <summary>
    ''' Returns one cls_ListSign per signature record, with the same handle rule as the log reader:
    ''' lhandle 0 opens and later closes sFileName, any other value reuses the caller's open file.
    ''' The list is empty when there are no signatures or a failure occurs before the first one is
    ''' added.
    ''' </summary>
    Friend Function DXADVGetSignEx(ByVal lhandle As Int32, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListSign)
        Dim i As Integer
        Dim fHandle As Integer
        ' hd_indx marks progress through the method, in the same way as in the log reader.
        Dim hd_indx As Integer = 10
        hd_indx = 20
        Dim ReturnValue As New List(Of cls_ListSign)

        hd_indx = 30
        Dim sbErrorMsg As New StringBuilder
        hd_indx = 40
        sbErrorMsg.Append("DllDXADVFileAccess.DXADVGetSignEx").AppendLine()
        hd_indx = 50
        sbErrorMsg.Append(sFileName).AppendLine()
        hd_indx = 60

        Dim ListSignData As cls_ListSign
        hd_indx = 70
        Try
            hd_indx = 80
            Dim SignatureNum As Integer = 0

            hd_indx = 90
            msgStr.Value = ""
            hd_indx = 100
            userName.Value = ""
            hd_indx = 110
            ' Either the caller's handle or, when lhandle is 0, the handle written by the open
            ' call below.
            fHandle = lhandle
            hd_indx = 120
            If lhandle = 0 Then
                'call DXADVOpenFile to get handle and status
                DllDXADVOpenReadFile(sFileName, fHandle)
            End If
            hd_indx = 130
            ' Read first because timeChangeCnt from this call is needed by every signature time
            ' conversion in the loop.
            DllDXADVGetCnctInfo(fHandle, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
            hd_indx = 140
            ' A count of 0 or less skips the loop and returns an empty list.
            DllDXADVGetSignatureNum(fHandle, SignatureNum)
            hd_indx = 150
            ReturnValue.Clear()
            hd_indx = 160
            For i = 0 To SignatureNum - 1
                hd_indx = 170
                ListSignData = New cls_ListSign
                hd_indx = 180
                ' Overwrites the shared fields status, signUserName, signComment, signTime and
                ' signmsec for record i; they are copied into ListSignData before the next
                ' iteration.
                DllDXADVGetSignatureInfo(fHandle, i, status, signUserName.Value, signComment.Value, signTime, signmsec)
                hd_indx = 190
                ' SignNo is one-based: the first record, index 0, gets SignNo 1.
                ListSignData.SignNo = i + 1
                hd_indx = 200
                ListSignData.lSignStatus = status
                hd_indx = 210
                ' Status -1 is "Unsigned", 1 is "Pass" and 2 is "Fail"; 0 and every other value
                ' become "unknown", while lSignStatus keeps the raw number.
                Select Case status
                    Case -1
                        ListSignData.sSignStatus = "Unsigned"
                        hd_indx = 220
                    Case 1
                        ListSignData.sSignStatus = "Pass"
                        hd_indx = 230
                    Case 2
                        ListSignData.sSignStatus = "Fail"
                        hd_indx = 240
                    Case Else
                        ListSignData.sSignStatus = "unknown"
                        hd_indx = 250
                End Select
                hd_indx = 260
                ' Comment and user name go through the same fkt_StrFilter character set and True
                ' flag as the log user name, then are trimmed.
                ListSignData.sSignComment = Trim(DllDXFileAccess.fkt_StrFilter(signComment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
                hd_indx = 270
                ListSignData.sSignUser = Trim(DllDXFileAccess.fkt_StrFilter(signUserName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
                hd_indx = 280

                hd_indx = 290
                ' Same conversion as for log entries: flag 0 skips the daylight branch, and the
                ' date, time with milliseconds and time without milliseconds go into the
                ' signature's fields.
                ConvertRecorderTimeInSecToDateTime(signTime, signmsec, Nothing, 0, timeChangeCnt, ListSignData.sSignDate, ListSignData.sSignTimeWithMsec, ListSignData.sSignTime)


                hd_indx = 300
                ' The signature time is built the same way as the log time: signTime 1156330800
                ' and signmsec 7 give 1156330800 and "1156330800007".
                ListSignData.lTimeInSec = signTime
                hd_indx = 310
                ListSignData.lTimeInMSec = signTime.ToString & signmsec.ToString("000")
                hd_indx = 320
                ' Added only after all fields are set, so a failure partway through a record
                ' leaves it out while earlier records stay in the list.
                ReturnValue.Add(ListSignData)
                hd_indx = 330
            Next
            hd_indx = 340
        Catch ex As Exception
            hd_indx = 350
            ' The log entry records the method name, the file name and the exception text; nothing
            ' is rethrown.
            sbErrorMsg.Append("Error line: " & Err.Erl).AppendLine
            hd_indx = 360
            sbErrorMsg.Append(ex.ToString).AppendLine()
            hd_indx = 370
            clsLog.Eventlog(sbErrorMsg, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            hd_indx = 380
        End Try
        hd_indx = 390
        ' Closes only when this method opened the file, and runs after both normal completion and
        ' a caught exception.
        If lhandle = 0 Then
            DllDXADVCloseFile(fHandle)
        End If
        hd_indx = 400
        ' A partial list is returned when the Catch ran.
        Return ReturnValue
    End Function
#End Region

#Region "help functions"
    ''' <summary>
    ''' Splits recorder time iTimeSec_IN into date parts through DllDXADVtoDateTime, adds
    ''' iTimeMsec_IN as milliseconds and fills the ByRef outputs: the DateTime, short date, long
    ''' time with and without milliseconds, date plus time, the padded millisecond text and a Unix
    ''' timestamp. Outputs are written in order, so after a failure the ones written before it hold
    ''' new values and the rest keep what the caller passed.
    ''' </summary>
    Friend Function ConvertRecorderTimeInSecToDateTime(ByVal iTimeSec_IN As Integer, ByVal iTimeMsec_IN As Integer, ByRef dDateTime As Date, ByRef lDayLightSettingFlag As Integer, ByRef iTimeChangeCnt As Integer, Optional ByRef sDate As String = "", Optional ByRef sTimeHHMMSSMM As String = "", Optional ByRef sTimeHHMMSS As String = "", Optional ByRef sDateTimeHHMMSS As String = "", Optional ByRef sMsec As String = "", Optional ByRef iDateTimeToUnixTimestamp As Integer = 0) As Integer
        Dim hd_indx As Integer = 10
        Dim sbErrorMsg As New StringBuilder
        Dim iReturn As Integer

        hd_indx = 20
        sbErrorMsg.Append("DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime").AppendLine()
        hd_indx = 30
        iReturn = 0

        hd_indx = 40
        ' sf is the millisecond part and stays 0 until it is taken from iTimeMsec_IN further down.
        Dim sy, sMon, sd, sh, sMin, ss, sf As Integer

        Try
            hd_indx = 50
            hd_indx = 60
            If lDayLightSettingFlag = 1 Then
                hd_indx = 70
                DllDXADVtoDateTime(iTimeSec_IN, sy, sMon, sd, sh, sMin, ss)
                hd_indx = 80
                dDateTime = New System.DateTime(sy, sMon, sd, sh, sMin, ss, sf)
                hd_indx = 90
                If Val(dDateTime.ToString("zzzz").Substring(0, 3)) = 2 Then
                    hd_indx = 100
                    iTimeSec_IN = iTimeSec_IN

                    hd_indx = 110
                Else
                    hd_indx = 120
                    iTimeSec_IN = iTimeSec_IN

                    hd_indx = 130
                End If
                hd_indx = 140
            End If

            hd_indx = 150
            'example 08/23/2006 12:00:00; decimal 1156330800
            DllDXADVtoDateTime(iTimeSec_IN, sy, sMon, sd, sh, sMin, ss)
            hd_indx = 160
            ' Pads the milliseconds to at least three digits, so 7 becomes "007" and 45 becomes
            ' "045"; this string is also returned through sMsec.
            sMsec = iTimeMsec_IN.ToString("000")
            hd_indx = 170
            ' Converting the padded text back gives the same number, so sf equals iTimeMsec_IN.
            sf = CInt(sMsec)
            hd_indx = 180
            ' The DateTime constructor throws for a millisecond value outside 0 to 999; for
            ' iTimeMsec_IN 1000, sMsec is already "1000" but the date and time outputs below keep
            ' the caller's values and the Catch logs the failure.
            dDateTime = New System.DateTime(sy, sMon, sd, sh, sMin, ss, sf)
            hd_indx = 190
            ' Both the short date and the long time follow the current thread culture, so the same
            ' recorder time gives different strings on differently configured machines.
            sDate = dDateTime.ToShortDateString()
            hd_indx = 200
            sTimeHHMMSS = dDateTime.ToLongTimeString()
            hd_indx = 210
            Dim regexTime As String = System.Globalization.DateTimeFormatInfo.CurrentInfo.LongTimePattern
            hd_indx = 220
            ' Inserts milliseconds after the seconds in the culture's long time pattern: "h:mm:ss
            ' tt" becomes "h:mm:ss.fff tt" and "HH:mm:ss" becomes "HH:mm:ss.fff". ":ss" is tried
            ' before ":s", so a two-digit seconds field is not split. A pattern with no ":s" is
            ' left unchanged and gets no milliseconds.
            regexTime = System.Text.RegularExpressions.Regex.Replace(regexTime, "(:ss|:s)", "$1.fff")
            hd_indx = 230
            ' For 08/23/2006 12:00:00 with 7 ms and pattern "HH:mm:ss", the result is
            ' "12:00:00.007".
            sTimeHHMMSSMM = dDateTime.ToString(regexTime)
            hd_indx = 240
            ' Joins the date and the time without milliseconds, separated by one space.
            sDateTimeHHMMSS = sDate & " " & sTimeHHMMSS
            hd_indx = 250
            ' Set last, so it is left at the caller's value whenever any earlier step throws.
            iDateTimeToUnixTimestamp = cls_convert.DateTimeToUnixTimestamp(dDateTime)
            hd_indx = 260

        Catch ex As Exception
            hd_indx = 270
            sbErrorMsg.Append("iTimeSec_IN: " & iTimeSec_IN.ToString).AppendLine
            hd_indx = 280
            sbErrorMsg.Append("iTimeMsec_IN: " & iTimeMsec_IN.ToString).AppendLine
            hd_indx = 290
            sbErrorMsg.Append("Error line: " & Err.Erl).AppendLine
            hd_indx = 300
            sbErrorMsg.Append(ex.ToString).AppendLine()
            hd_indx = 310
            clsLog.Eventlog(sbErrorMsg, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            hd_indx = 320
        End Try
        hd_indx = 330
        ' iReturn is set to 0 and never changed, so the result is 0 on success and on failure alike.
        ' A failure is visible only in the event log.
        Return iReturn
    End Function
#End Region


End Module
