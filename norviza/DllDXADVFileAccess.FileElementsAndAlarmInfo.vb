' Reads header and alarm data from a recorder file through the DllDXADV* routines and turns raw
' codes into strings for the rest of the program. DXADVGetFileElements collects device name, file
' text, file number, serial number, group names, start date and time, batch data and three batch
' comments into module-level ti_ fields. It returns them as a two-column string array of tag name
' and value. DXADVGetAlarmInfo reads one alarm event by number and hands back its channel, scan
' number, time, level, type and action through ByRef parameters. Both keep intermediate and result
' values in module-level variables rather than locals, so each call overwrites the previous one's
' values and simultaneous calls would interfere. Passing a handle of 0 makes each function open
' the file by name and close it before returning.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Partial Module DllDXADVFileAccess

	''' <summary>
	''' Daten aus Datei lesen (gruppenbasierde Kopfdaten)
	''' </summary>
	''' <param name="lhandle">steht dieser Parameter=0, dann wird die Datei automatisch geoeffnet und nachher auch wieder geschlossen</param>
	''' <param name="sFileName">dateiname liegt unter sFileName vor</param>
	Friend Function DXADVGetFileElements(lhandle As Long, sFileName As String) As Array

		' Integer copy of the caller's Long handle, converted inside the Try so a value outside
		' Integer range raises an exception that goes to the Catch. When lhandle is 0 it instead
		' receives the handle opened from sFileName, and the function closes that handle itself; a
		' nonzero handle is left open for the caller.
		Dim lhandle2 As Integer

		10: Dim sbError As New Text.StringBuilder
		20: sbError.Append("DllDXADVFileAccess.DXADVGetFileElements").AppendLine
		30: sbError.Append(sFileName).AppendLine
		80:
		40:
		' Batch number from DllDXADVGetBatchNames, formatted four ways when the batch block is
		' valid: batchNo 7 gives ti_L "7", ti_LL "07", ti_LLL "007" and ti_LLLL "0007". A number
		' wider than the mask is not cut, so 123 with "00" still gives "123". Without valid batch
		' data the padded tags fall back to "00", "000" and "0000" and ti_L to an empty string.
		Dim batchNo As Integer = 0
		' Receives the second batch number output of DllDXADVGetBatchNames; it is not copied into
		' any tag.
		Dim dispBatchNo As Integer = 0

		' After the group loop, DllDXADVtoDateTime splits the start time into two-digit day,
		' month, hour, minute and second strings. ti_YY keeps the last two year digits, and
		' ti_YYYY rebuilds four digits with a pivot at 70: 70 to 99 get prefix 19, 00 to 69 get
		' 20. Batch comments 0, 1 and 2 fill ti_C1 to ti_C3, and comment.Value is emptied before
		' each read so a read that leaves it untouched does not repeat the previous comment. On
		' any exception the file is closed if opened here, the error is logged, and a short array
		' holding only ti_O (empty) and ti_B is returned.
		Try
			50:
			60:
			70:
			90: sub_clearFormatTags()
			100: lhandle2 = CInt(lhandle)
			110: If lhandle = 0 Then DllDXADVOpenReadFile(sFileName, lhandle2)
			120: DllDXADVGetCnctInfo(lhandle2, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
			130: DllDXADVGetCommonInfo(lhandle2, hardName.Value, dstFlag, timeZone, tagChannel, logDigit, fileText.Value, langCode, crcStatus)
			140: ti_R = fkt_StrFilter(hardName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
			150: ti_F = Trim(fkt_StrFilter(fileText.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True))
			160: ti_C = Trim(CStr(FileNo))
			170: ti_S = Trim(fkt_StrFilter(serialNo.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True))
			180: Call DllDXADVGetGroupNumInfo(lhandle2, groupNum, chNumPerGroup)

			' Walks every group the file reports, and group index ig is stored in ti_(ig+1), so
			' group 0 fills ti_1 and group 35 fills ti_36. Only groups whose groupValidFlag is set
			' write a value. Indexes past 35 write no tag, so those tags keep whatever
			' sub_clearFormatTags left in them. Each name is trimmed and then passed through
			' fkt_StrFilter with the same character list used for the serial number and file text.
			Dim ig As Integer
			190: For ig = 0 To groupNum - 1
				200: Call DllDXADVGetGroupInfo(lhandle2, ig, name.Value, channelNumInGroup, groupNo, groupValidFlag)
				210: If groupValidFlag Then
					220: Select Case ig
						' Example: a valid group at index 0 named " Line A " is trimmed to "Line
						' A" before fkt_StrFilter sees it, and the result becomes ti_1.
						Case 0
							ti_1 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							230:
						Case 1
							ti_2 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							240:
						Case 2
							ti_3 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							250:
						Case 3
							ti_4 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							260:
						Case 4
							ti_5 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							270:
						Case 5
							ti_6 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							280:
						Case 6
							ti_7 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							290:
						Case 7
							ti_8 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							300:
						Case 8
							ti_9 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							310:
						Case 9
							ti_10 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							320:
						Case 10
							ti_11 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							330:
						Case 11
							ti_12 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							340:
						Case 12
							ti_13 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							350:
						Case 13
							ti_14 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							360:
						Case 14
							ti_15 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							370:
						Case 15
							ti_16 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							380:
						Case 16
							ti_17 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							390:
						Case 17
							ti_18 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							400:
						Case 18
							ti_19 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							410:
						Case 19
							ti_20 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							420:
						Case 20
							ti_21 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							430:
						Case 21
							ti_22 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							440:
						Case 22
							ti_23 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							450:
						Case 23
							ti_24 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							460:
						Case 24
							ti_25 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							470:
						Case 25
							ti_26 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							480:
						Case 26
							ti_27 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							490:
						Case 27
							ti_28 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							500:
						Case 28
							ti_29 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							510:
						Case 29
							ti_30 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							520:
						Case 30
							ti_31 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							530:
						Case 31
							ti_32 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							540:
						Case 32
							ti_33 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							550:
						Case 33
							ti_34 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							560:
						Case 34
							ti_35 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							570:
						Case 35
							ti_36 = fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							580:
						Case 36
							590: fkt_StrFilter(Trim(name.Value), "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
							600:
					End Select
					610:
				End If
				620:
			Next ig
			630: Call DllDXADVtoDateTime(startTime, YY, MM, DD, HH, MI, SS)
			640: ti_DD = DD.ToString("00")
			650: ti_MM = MM.ToString("00")
			660: ti_YY = Right(YY.ToString("00"), 2)
			670: ti_HH = HH.ToString("00")
			680: ti__mm = MI.ToString("00")
			690: ti_SS = SS.ToString("00")
			700: ti_YYYY = IIf(Val(ti_YY) >= 70, "19" & ti_YY, "20" & ti_YY)
			710: Call DllDXADVGetBatchInfo(lhandle2, startAction, stopAction, startUser.Value, stopUser.Value, batchValidFlag)
			720: If batchValidFlag Then
				730: Call DllDXADVGetBatchNames(lhandle2, batchName.Value, batchNo, dispBatchNo)
				740: ti_B = fkt_StrFilter(batchName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß-+.,", True)
				750: ti_L = Trim(Str(batchNo))
				760: ti_LL = batchNo.ToString("00")
				770: ti_LLL = batchNo.ToString("000")
				780: ti_LLLL = batchNo.ToString("0000")
				790: ti_C1 = ""
				800: ti_C2 = ""
				810: ti_C3 = ""
				820: comment.Value = ""
				830: Call DllDXADVGetBatchComment(lhandle2, 0, CmtTime, Cmtmsec, userName.Value, comment.Value)
				840: ti_C1 = Trim(fkt_StrFilter(comment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
				850: comment.Value = ""
				860: Call DllDXADVGetBatchComment(lhandle2, 1, CmtTime, Cmtmsec, userName.Value, comment.Value)
				870: ti_C2 = Trim(fkt_StrFilter(comment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
				880: comment.Value = ""
				890: Call DllDXADVGetBatchComment(lhandle2, 2, CmtTime, Cmtmsec, userName.Value, comment.Value)
				900: ti_C3 = Trim(fkt_StrFilter(comment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
				910:
			Else
				920: ti_B = ""
				930: ti_L = ""
				940: ti_LL = "00"
				950: ti_LLL = "000"
				960: ti_LLLL = "0000"
				970: ti_C1 = ""
				980: ti_C2 = ""
				990: ti_C3 = ""
				1000:
			End If
			1010: If lhandle = 0 Then DllDXADVCloseFile(lhandle2)

			1020: Dim ar(,) As String = {{"ti_O", ti_O}, {"ti_B", ti_B}, {"ti_C", ti_C},
								   {"ti_C1", ti_C1}, {"ti_C2", ti_C2}, {"ti_C3", ti_C3}, {"ti_L", ti_L},
								   {"ti_LL", ti_LL}, {"ti_LLL", ti_LLL}, {"ti_LLLL", ti_LLLL}, {"ti_F", ti_F},
								   {"ti_DD", ti_DD}, {"ti_MM", ti_MM}, {"ti_YY", ti_YY},
								   {"ti_YYYY", ti_YYYY}, {"ti_HH", ti_HH},
								   {"ti__mm", ti__mm}, {"ti_SS", ti_SS}, {"ti_S", ti_S}, {"ti_1", ti_1}, {"ti_2", ti_2},
								   {"ti_3", ti_3}, {"ti_4", ti_4}, {"ti_5", ti_5}, {"ti_6", ti_6},
								   {"ti_7", ti_7}, {"ti_8", ti_8}, {"ti_9", ti_9}, {"ti_10", ti_10},
								   {"ti_11", ti_11}, {"ti_12", ti_12}, {"ti_13", ti_13}, {"ti_14", ti_14},
								   {"ti_15", ti_15}, {"ti_16", ti_16}, {"ti_17", ti_17}, {"ti_18", ti_18}, {"ti_19", ti_19},
								   {"ti_20", ti_20}, {"ti_21", ti_21}, {"ti_22", ti_22}, {"ti_23", ti_23}, {"ti_24", ti_24},
								   {"ti_25", ti_25}, {"ti_26", ti_26}, {"ti_27", ti_27}, {"ti_28", ti_28}, {"ti_29", ti_29},
								   {"ti_30", ti_30}, {"ti_31", ti_31}, {"ti_32", ti_32}, {"ti_33", ti_33}, {"ti_34", ti_34},
								   {"ti_35", ti_35}, {"ti_36", ti_36}, {"ti_R", ti_R}}

			1030: Return ar

		Catch ex As Exception
			'Fehler bei DXADVGetFileElements()
			If lhandle = 0 Then DllDXADVCloseFile(lhandle2)
			1050: sbError.Append("Error line: " & Err.Erl).AppendLine
			1060: sbError.Append(ex.ToString).AppendLine
			1070: clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

			1080: Dim ar(,) As String = {{"ti_O", ""}, {"ti_B", ti_B}}

			1090: Return ar
		End Try
	End Function

	''' <summary>
	''' Daten aus Datei lesen
	''' </summary>
	''' <param name="lhandle">steht dieser Parameter=0, dann wird die Datei automatisch geoeffnet und nachher auch wieder geschlossen</param>
	''' <param name="sFileName">dateiname liegt unter sFileName vor</param>
	Friend Sub DXADVGetAlarmInfo(lhandle As Long, sFileName As String, alarmNo As Integer, _
	ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, _
	ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef sAlarmType As String, _
	ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef sAlarmAction As String)

		' Integer copy of the Long handle, converted inside the Try. When lhandle is 0 it holds
		' the handle opened from sFileName, which this routine closes again itself.
		Dim lhandle2 As Integer

		10: Dim sbError As New Text.StringBuilder
		20: sbError.Append("DllDXADVFileAccess.DXADVGetAlarmInfo").AppendLine
		30: sbError.Append(sFileName).AppendLine
		50:
		40:

		' DllDXADVGetAlarmEventData fills module-level chIndex, scanDataNo, alarmTime, alarmmsec,
		' Level, alarmType and alarmaction for event alarmNo; everything after that is translation
		' of those values. The channel index comes back zero-based and is reported one-based, so
		' chIndex 0 becomes channel 1. Date and time strings come from DisplayTimeDXA through the
		' module-level sTimeDate and sTimeTime. On an exception the error is logged, and ByRef
		' outputs not yet assigned keep the values the caller passed in.
		Try
			60: lhandle2 = CInt(lhandle)
			70: If lhandle = 0 Then DllDXADVOpenReadFile(sFileName, lhandle2)
			80: DllDXADVGetAlarmEventData(lhandle2, alarmNo, chIndex, scanDataNo, alarmTime, alarmmsec, Level, alarmType, alarmaction)
			90: If lhandle = 0 Then DllDXADVCloseFile(lhandle2)
			100: lAlarmChannelNo = chIndex + 1

			110: Select Case Level
				' Level arrives as a single bit value: 1, 2, 4 and 8 map to levels 1 to 4, so
				' Level 4 gives lAlarmLevel 3. Code 16 is reported as 1234, and any other value,
				' including a combination such as 3, gives 0.
				Case 1
					lAlarmLevel = 1
					120:
				Case 2
					lAlarmLevel = 2
					130:
				Case 4
					lAlarmLevel = 3
					140:
				Case 8
					lAlarmLevel = 4
					150:
				Case 16
					lAlarmLevel = 1234
					160:
				Case Else
					lAlarmLevel = 0
					170:
			End Select

			180: lAlarmStartNo = scanDataNo
			190: Call DisplayTimeDXA(alarmTime, alarmmsec, "", sTimeDate, sTimeTime, "", "")
			200: sAlarmStartTime = sTimeTime
			210: sAlarmStartDate = sTimeDate
			220: Select Case alarmType
				' Every case sets sAlarmType and sAlarmTypeShort together, so the pair always
				' matches. The short codes mark difference types with d, rate-of-change types with
				' r and delay types with t, each followed by H or L.
				Case 0
					sAlarmType = "OFF"
					sAlarmTypeShort = "OFF"
					230:
				Case 1
					sAlarmType = "Absolute value High"
					sAlarmTypeShort = "H"
					240:
				Case 2
					sAlarmType = "Absolute value Low"
					sAlarmTypeShort = "L"
					250:
				Case 3
					sAlarmType = "Difference High"
					sAlarmTypeShort = "dH"
					260:
				Case 4
					sAlarmType = "Difference Low"
					sAlarmTypeShort = "dL"
					270:
				Case 5
					sAlarmType = "Rate of change High"
					sAlarmTypeShort = "rH"
					280:
				Case 6
					sAlarmType = "Rate of change Low"
					sAlarmTypeShort = "rL"
					290:
				Case 7
					sAlarmType = "Delay High"
					sAlarmTypeShort = "tH"
					300:
				Case 8
					sAlarmType = "Delay Low"
					sAlarmTypeShort = "tL"
					310:
				' Other codes clear both texts.
				Case Else
					sAlarmType = ""
					sAlarmTypeShort = ""
					320:
			End Select
			330: Select Case alarmaction
				' Action codes 1 to 3 map to ON, OFF and ACK. Anything else, including 0, yields
				' "UNKNOWN" rather than an empty string, unlike the type mapping above.
				Case 1
					sAlarmAction = "ON"
					340:
				Case 2
					sAlarmAction = "OFF"
					350:
				Case 3
					sAlarmAction = "ACK"
					360:
				Case Else
					sAlarmAction = "UNKNOWN"
					370:
			End Select
			380: If lhandle = 0 Then DllDXADVCloseFile(lhandle2)

			390:

		Catch ex As Exception
			'Fehler bei DXADVGetAlarmInfo()
			If lhandle = 0 Then DllDXADVCloseFile(lhandle2)
			400: sbError.Append("Error line: " & Err.Erl).AppendLine
			410: sbError.Append(ex.ToString).AppendLine
			420: clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
			430:
		End Try

	End Sub

End Module
