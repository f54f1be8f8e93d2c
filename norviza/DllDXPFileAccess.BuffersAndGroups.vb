' Keeps the fixed-size buffers and shared values that the DllDXP calls fill in, and provides two
' routines built on them. sub_DXPClearValues sets the module's shared state back to zero or blank,
' and DXPGetGroupInfo reads a file's groups into arrays the caller supplies. DXPGetGroupInfo uses
' the caller's open handle if one is given. Otherwise it opens the file, reads the group count
' from the basic info, then reads each group's name and channel slots, and closes the file again.
' Because every call writes into these shared buffers, each result must be copied out before the
' next call.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic

Partial Module DllDXPFileAccess
	''' <summary>
	''' Each of these arrays has eleven elements, indexes 0 to 10.
	''' </summary>
	Dim shortData(10) As Short
	Dim intData(10) As Integer
	Dim alarmData(10) As Byte
	Dim times(10) As Integer
	Dim times125ms(10) As Integer

	''' <summary>
	''' The fixed-length strings always hold exactly their declared number of characters; their
	''' .Value is what the DLL calls receive.
	''' </summary>
	Dim strSerialNo As New VB6.FixedLengthString(16)
	Dim strHostName As New VB6.FixedLengthString(64)
	Dim strComment As New VB6.FixedLengthString(32)
	Dim strModelName As New VB6.FixedLengthString(8)

	' for Event Log
	Dim strStartUser As New VB6.FixedLengthString(20)
	Dim strEndUser As New VB6.FixedLengthString(20)
	Dim strLevel1 As New VB6.FixedLengthString(64)
	Dim strLevel2 As New VB6.FixedLengthString(64)
	Dim strLevel3 As New VB6.FixedLengthString(64)

	' Batch information
	Dim strBatName As New VB6.FixedLengthString(32)
	Dim strUser As New VB6.FixedLengthString(20)
	Dim strbatComment As New VB6.FixedLengthString(32)

	' additional modul 2
	Dim strChName As New VB6.FixedLengthString(8)
	Dim strTag As New VB6.FixedLengthString(16)
	Dim strUnit As New VB6.FixedLengthString(6)
	' unmark for measuring value file
	Dim strMessage As New VB6.FixedLengthString(32)
	Dim strUserName As New VB6.FixedLengthString(20)
	' for open file
	Dim groupName As New VB6.FixedLengthString(16)

	''' <summary>
	''' Five elements, indexes 0 to 4.
	''' </summary>
	Dim alarmType(4) As Integer
	Dim ackName As New VB6.FixedLengthString(20)
	Dim userName As New VB6.FixedLengthString(20)
	Dim userId As New VB6.FixedLengthString(8)
	Dim password As New VB6.FixedLengthString(8)
	Dim signUserName As New VB6.FixedLengthString(20)
	Dim signComment As New VB6.FixedLengthString(32)
	Dim signHard As New VB6.FixedLengthString(32)

	Dim FileName As New VB6.FixedLengthString(13)

	''' <summary>
	''' Resets every shared number to zero and every string buffer to blank, so a new file does not
	''' inherit values left by a previous read.
	''' </summary>
	Friend Sub sub_DXPClearValues()
		handle = 0
		fileType = 0
		chIndex = 0
		minmax = 0
		maxnum = 0
		
		startTime = 0
		startTime125ms = 0
		validNum = 0
		decPoint = 0
		strSerialNo.Value = ""
		startDataNo = 0
		endDataNo = 0
		startDataTime = 0
		endDataTime = 0
		startDataTime125ms = 0
		endDataTime125ms = 0
		saveType = 0
		timeChange = 0
		startFactor = 0
		endFactor = 0
		batSerial = 0
		dataSaveAbuNo = 0
		dataSaveRelaNo = 0

		convertFlag = 0
		strHostName.Value = ""

		measChNum = 0
		mathChNum = 0
		alarmNum = 0
		messageNum = 0
		tmPVEventNum = 0
		ctrlModeNum = 0
		groupNum = 0

		loopNum = 0
		totalNum = 0

		preLastNo = 0
		thisLastNo = 0
		localLastNo = 0
		tagFlag = 0
		batFlag = 0
		userFlag = 0
		strComment.Value = ""
		sampleRate = 0
		triggerTime = 0
		circleTime = 0
		sampleRate125ms = 0
		triggerTime125ms = 0
		circleTime125ms = 0
		triggerNo = 0
		alarmLevels = 0
		chNumInGrp = 0

		logDigit = 0
		fdMode = 0
		strModelName.Value = ""
		crcStatus = 0
		startFlag = 0
		endFlag = 0
		strStartUser.Value = ""
		strEndUser.Value = ""
		strLevel1.Value = ""
		strLevel2.Value = ""
		strLevel3.Value = ""

		strBatName.Value = ""
		batNo = 0

		commentNum = 0
		strUser.Value = ""

		timeComment = 0
		timeComment125ms = 0
		strbatComment.Value = ""

		chType = 0
		dataType = 0
		strChName.Value = ""
		strTag.Value = ""
		strUnit.Value = ""
		minVal = 0
		maxVal = 0
		Color = 0
		yAxis = 0
		linScl = 0
		logMin = 0
		logMax = 0
		cc1_opt = 0

		dataNo = 0
		messageTime = 0
		messageTime125ms = 0
		strMessage.Value = ""

		msgGrpNo = 0
		msgNo = 0
		inputType = 0
		strUserName.Value = ""
		groupName.Value = ""

		chnum = 0
		minPos = 0
		maxPos = 0
		show = 0
		tripASw = 0
		tripBSw = 0
		yAxisSw = 0
		tripA = 0
		tripB = 0
		Effect = 0
		alrmtype = 0
		Level = 0
		startNo = 0
		endNo = 0
		endTime = 0
		endTime125ms = 0
		ackEffect = 0
		ackDataNo = 0
		ackUserFlag = 0
		ackTime = 0
		ackTime125ms = 0
		ackName.Value = ""

		iChannel = 0
		j = 0
		dy_data = ""
		num = 0
		iChannelCount = 0
		userNum = 0
		userIdFlag = 0
		flag = 0
		pwdStatus = 0
		userName.Value = ""
		userId.Value = ""
		password.Value = ""
		levelNum = 0
		signSts = 0
		signTime = 0
		signTime125 = 0
		signUserName.Value = ""
		signComment.Value = ""
		signHard.Value = ""
		opeLogNum = 0
		logTime = 0
		logTime125 = 0
		logSerial = 0
		configSerial = 0
		opeID = 0
		errNo = 0
		i = 0
		
		sTimeDate = ""
		sTimeTime = ""
		dy_ininame = ""
		dy_sTmpString = ""
		
		' Each buffer is refilled with spaces to its full declared length, so it holds exactly
		' that many characters again after being cleared to empty.
		strSerialNo.Value = VB.Space(16)
		strHostName.Value = VB.Space(64)
		strComment.Value = VB.Space(32)
		strModelName.Value = VB.Space(8)
		strStartUser.Value = VB.Space(20)

		strEndUser.Value = VB.Space(20)
		strLevel1.Value = VB.Space(64)
		strLevel2.Value = VB.Space(64)
		strLevel3.Value = VB.Space(64)

		strBatName.Value = VB.Space(32)
		strUser.Value = VB.Space(20)
		strbatComment.Value = VB.Space(32)

		strChName.Value = VB.Space(8)
		strTag.Value = VB.Space(16)
		strUnit.Value = VB.Space(6)

		strMessage.Value = VB.Space(32)
		strUserName.Value = VB.Space(20)

		groupName.Value = VB.Space(16)

		ackName.Value = VB.Space(20)
		userName.Value = VB.Space(20)
		userId.Value = VB.Space(8)
		password.Value = VB.Space(8)

		signUserName.Value = VB.Space(20)
		signComment.Value = VB.Space(32)
		signHard.Value = VB.Space(32)
		FileName.Value = VB.Space(13)
		
	End Sub
	
	' we need only: arGroupName, arGroupChannelCount, arGroupChannel
	' channel index is appended to arGroupChannel: e.g. 1,2,5,
	Friend Sub DXPGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
		' The locals below hide the module fields of the same names, so the group channel outputs
		' stay here and do not change the shared state.
		Dim intHandle As Integer
		Dim i As Integer
		Dim iChannel As Short
		Dim sChannelName As String
		
		Dim iSlot As Integer
		Dim iGroupIndex As Integer
		Dim iChIndex As Integer
		Dim iDataChIndex As Integer
		Dim show As Integer
		Dim min As Double
		Dim max As Double
		Dim minPos As Integer
		Dim maxPos As Integer
		Dim tripASw As Integer
		Dim tripBSw As Integer
		Dim tripA As Double
		Dim tripB As Double
		Dim trendColor As Integer
		Dim yaxisShow As Integer
		Dim yAxis As Integer
		
		
10:		'Fufctions look for group Names
		'******************************
		
		Try
20:
30:
40:
50:
60:
70:
80:
90:
100:
110:
120:
130:
140:
150:
160:
170:
180:
190:
200:		intHandle = lhandle
210:		If lhandle = 0 Then
				' Opened here only when the caller passed no handle. A failure becomes an
				' IOException, which the Catch block logs.
				lError = DllDXPopenReadFile(sFileName, fileType, intHandle)
				' The error text carries the numeric code returned by the open call.
				If lError <> DllDXP_FRet_noError Then Throw New System.IO.IOException("DllDXPopenReadFile: " & CStr(lError))
			End If
			
220:		lError = DllDXPgetBasicInfo(intHandle, strSerialNo.Value, strHostName.Value, measChNum, mathChNum, validNum, preLastNo, thisLastNo, localLastNo, convertFlag, strComment.Value, timeChange, startFactor, endFactor, tagFlag, sampleRate, sampleRate125ms, triggerNo, triggerTime, triggerTime125ms, alarmLevels, alarmNum, messageNum, batFlag, userFlag, tmPVEventNum, ctrlModeNum, groupNum, chNumInGrp, loopNum, logDigit, circleTime, circleTime125ms, strModelName.Value, crcStatus, totalNum, fdMode)
230:		For i = 0 To groupNum - 1
240:			groupName.Value = ""
250:			lError = DllDXPgetGroupInfo(intHandle, i, groupName.Value, chnum)
260:			ReDim Preserve arGroupName(i)
270:			ReDim Preserve arGroupChannelCount(i)
280:			ReDim Preserve arGroupChannel(i)
290:			arGroupName(i) = DllDXFileAccess.fkt_StrFilter(groupName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
300:			arGroupChannelCount(i) = chnum
				' The group's index from the outer loop is passed as the group for each slot
				' below.
				iGroupIndex = i
310:			For iSlot = 0 To 9
320:				iChIndex = iSlot
330:				DllDXPgetGroupChInfo(intHandle, iGroupIndex, iChIndex, iDataChIndex, show, min, max, minPos, maxPos, tripASw, tripBSw, tripA, tripB, trendColor, yaxisShow, yAxis)
340:				If iDataChIndex >= 0 Then
350:					chIndex = iDataChIndex 'get data set info
360:					lError = DllDXPgetChDataInfo(intHandle, chIndex, chType, dataType, strChName.Value, strTag.Value, strUnit.Value, decPoint)
370:					sChannelName = Trim(DllDXFileAccess.fkt_StrFilter(strChName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True))
380:					iChannel = CShort(Val(VB.Right(sChannelName, 2)))
390:					arGroupChannel(i) = arGroupChannel(i) & CStr(iChannel) & ","
400:
					End If
410:
				Next iSlot
420:
			Next i
430:		If lhandle = 0 Then
				' The handle is closed only when this routine opened it; a handle from the caller
				' stays open.
				DllDXPcloseReadFile(intHandle)
			End If
			
440:
		Catch ex As Exception
450:		dy_sErrorMessage = "Error line: " & Err.Erl
460:		clsLog.Eventlog("AdvRptExcelV2.DllDXADVFileAccess.DXADVGetGroupInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
			' Any failure is logged with the last line label reached, taken from Err.Erl. A handle
			' opened here is then closed, if the open produced one. When groupNum is 0 the arrays
			' are never resized and keep whatever the caller passed in.
			If lhandle = 0 And intHandle <> 0 Then
				DllDXPcloseReadFile(intHandle)
			End If
470:
		End Try
		
	End Sub
	
End Module
