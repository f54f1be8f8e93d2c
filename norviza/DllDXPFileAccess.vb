' Declares the constants, the native entry points and one shared set of module-level variables for
' reading recorder files through the DllDXPFileAccess library. A read starts with
' DllDXPopenReadFile, which yields a handle and a packed file-type word. Every query below takes
' that handle, and DllDXPcloseReadFile releases it. Header queries such as DllDXPgetCnctInfo and
' DllDXPgetBasicInfo report counts and settings. Per-item calls then take an index or number, and
' their ByRef outputs land in variables like those at the end of the module.
Partial Module DllDXPFileAccess
#Region "Constants for DllDXP Import Function -- ファイルアクセスDLLインポート用定数"


    ''' <summary>
    ''' Result codes for the Integer-returning functions below. Comparing an Integer result with
    ''' these Short constants widens them without change, so a test such as result =
    ''' DllDXP_FRet_noError works directly.
    ''' </summary>
    Friend Const DllDXP_FRet_noError As Short = 0
    Friend Const DllDXP_FRet_error As Short = 1
    Friend Const DllDXP_FRet_notSupport As Short = 2
    Friend Const DllDXP_FRet_noData As Short = 3
    Friend Const DllDXP_FRet_noChannel As Short = 4
    Friend Const DllDXP_FRet_timeErr As Short = 5
    Friend Const DllDXP_FRet_alredyOpen As Short = 6
    Friend Const DllDXP_FRet_openError As Short = 7
    Friend Const DllDXP_FRet_readError As Short = 8
    Friend Const DllDXP_FRet_writeError As Short = 9
    Friend Const DllDXP_FRet_seekError As Short = 10
    Friend Const DllDXP_FRet_dataNotReady As Short = 11
    ''' <summary>
    ''' crcIllegal (12) is a function result code and differs from DllDXP_FSts_CRCIllegal (1), which
    ''' is a CRC status value. The two sets share no meaning and must not be compared with each
    ''' other.
    ''' </summary>
    Friend Const DllDXP_FRet_crcIllegal As Short = 12
    Friend Const DllDXP_FRet_alredyExist As Short = 13
    
    ''' <summary>
    ''' The file type packs three fields into one Integer: a model value in the top byte, form bits
    ''' in the second byte and file-kind bits in the low 16 bits. Unknown (0) has none of them set.
    ''' </summary>
    Friend Const DllDXP_FType_unknown As Short = 0
    ''' <summary>
    ''' &amp;HFF000000 does not fit a positive Integer, so this constant is negative (-16777216),
    ''' yet an And still keeps exactly the top byte. The model entries below are values 1 to 8 in
    ''' that byte, not single bits. Compare (fileType And DllDXP_FType_hardMask) for equality with
    ''' one model constant. A nonzero And test would misfire: &amp;H07000000 And &amp;H01000000 is
    ''' nonzero.
    ''' </summary>
    Friend Const DllDXP_FType_hardMask As Integer = &HFF000000
    Friend Const DllDXP_FType_DX100Mask As Integer = &H1000000
    Friend Const DllDXP_FType_DX200Mask As Integer = &H2000000
    Friend Const DllDXP_FType_MV100Mask As Integer = &H3000000
    Friend Const DllDXP_FType_MV200Mask As Integer = &H4000000
    Friend Const DllDXP_FType_CX1000Mask As Integer = &H5000000
    Friend Const DllDXP_FType_CX2000Mask As Integer = &H6000000
    Friend Const DllDXP_FType_DX100PMask As Integer = &H7000000 'add for DX-P 2.00 2006/02/28
    Friend Const DllDXP_FType_DX200PMask As Integer = &H8000000 'add for DX-P 2.00 2006/02/28
    ''' <summary>
    ''' Unlike the model byte, the form entries are single bits (&amp;H01, &amp;H02 and &amp;H04 of
    ''' the second byte), so each can be tested on its own. Example: &amp;H02010002 And formMask
    ''' gives &amp;H00010000, which equals DllDXP_FType_YDMask, and the same value And hardMask
    ''' gives &amp;H02000000.
    ''' </summary>
    Friend Const DllDXP_FType_formMask As Integer = &HFF0000
    Friend Const DllDXP_FType_YDMask As Integer = &H10000
    Friend Const DllDXP_FType_YPMask As Integer = &H20000
    Friend Const DllDXP_FType_YBMask As Integer = &H40000
    ''' <summary>
    ''' As an Integer, &amp;HFFFF is &amp;H0000FFFF, so an And with a file type keeps only the
    ''' low 16 bits, the file-kind flags, and drops the model and form bytes.
    ''' </summary>
    Friend Const DllDXP_FType_fileMask As Integer = &HFFFF
    ''' <summary>
    ''' File-kind flags are one bit each, from &amp;H1 to &amp;H400, all inside the low 16 bits kept
    ''' by DllDXP_FType_fileMask. For &amp;H02010002 the kind bits are &amp;H0002, matching
    ''' DllDXP_FType_dspMask. All of them are below &amp;H8000, so each fits a Short as a positive
    ''' value.
    ''' </summary>
    Friend Const DllDXP_FType_evtMask As Short = &H1
    Friend Const DllDXP_FType_dspMask As Short = &H2
    Friend Const DllDXP_FType_tlogMask As Short = &H4
    Friend Const DllDXP_FType_confMask As Short = &H8
    Friend Const DllDXP_FType_sgInfMask As Short = &H10
    Friend Const DllDXP_FType_opeLogMask As Short = &H20
    Friend Const DllDXP_FType_sgStsMask As Short = &H40
    Friend Const DllDXP_FType_loginInfMask As Short = &H80
    Friend Const DllDXP_FType_viewsetInfMask As Short = &H100
    Friend Const DllDXP_FType_combineInfMask As Short = &H200
    Friend Const DllDXP_FType_ccSettingInfMask As Short = &H400

    ''' <summary>
    ''' CRC states. -1 means the check was not run, so code that treats any nonzero value as a CRC
    ''' fault would also flag unchecked files.
    ''' </summary>
    Friend Const DllDXP_FSts_noCheckCRC As Short = -1
    Friend Const DllDXP_FSts_CRCNormal As Short = 0
    Friend Const DllDXP_FSts_CRCIllegal As Short = 1

    ''' <summary>
    ''' Length constants named after the text parameters of the declarations below: serial, host
    ''' name, comment, model name, channel name, tag, unit and group name. Those texts are passed as
    ''' ByVal String, and a Declare without Ansi, Unicode or Auto marshals them as ANSI strings.
    ''' </summary>
    Friend Const DllDXP_FNum_serial As Short = 16
    Friend Const DllDXP_FNum_hostNameStr As Short = 64
    Friend Const DllDXP_FNum_commentStr As Short = 32
    Friend Const DllDXP_FNum_modelNameStr As Short = 8
    Friend Const DllDXP_FNum_chNameStr As Short = 8
    Friend Const DllDXP_FNum_tagStr As Short = 16
    Friend Const DllDXP_FNum_unitStr As Short = 6
    Friend Const DllDXP_FNum_grpNameStr As Short = 16

    Friend Const DllDXP_FNum_loopTagStr As Short = 8
    Friend Const DllDXP_FNum_loopTagCmmntStr As Short = 8

    ''' <summary>
    ''' Lengths for batch, message, alarm-acknowledge, sign-in and operation-log texts. They are
    ''' again named after String parameters, those of DllDXPgetBatchInfo, DllDXPgetBatchComment,
    ''' DllDXPgetMessageInfo, DllDXPgetAlarmInfo, DllDXPgetEachSigninInf and DllDXPgetEachOpeLoginf.
    ''' </summary>
    Friend Const DllDXP_FNum_batUsrNameStrDXP As Short = 20
    Friend Const DllDXP_FNum_batLevelStrDXP As Short = 64
    Friend Const DllDXP_FNum_batNameStrDXP As Short = 32
    Friend Const DllDXP_FNum_batCmmtUsrNameStrDXP As Short = 20
    Friend Const DllDXP_FNum_batCommentStrDXP As Short = 32
    Friend Const DllDXP_FNum_messageStrDXP As Short = 32
    Friend Const DllDXP_FNum_mesUsrNameStrDXP As Short = 20
    Friend Const DllDXP_FNum_almAckUsrNameStrDXP As Short = 20
    Friend Const DllDXP_FNum_sgInfUserNameStr As Short = 20
    Friend Const DllDXP_FNum_sgInfUserId As Short = 4
    Friend Const DllDXP_FNum_sgInfPassword As Short = 6
    ''' <summary>
    ''' The Ver02 user-ID and password lengths (8 each) differ from the plain ones (4 and 6). Code
    ''' that sizes those texts must pick one pair, and taking the larger gives 8 for both.
    ''' </summary>
    Friend Const DllDXP_FNum_sgInfUserIdVer02 As Short = 8
    Friend Const DllDXP_FNum_sgInfPasswordVer02 As Short = 8
    Friend Const DllDXP_FNum_sgStsUserNameStr As Short = 20
    Friend Const DllDXP_FNum_sgStsCommentStr As Short = 32
    Friend Const DllDXP_FNum_sgStsHardwareId As Short = 32
    Friend Const DllDXP_FNum_opeLogUserNameStr As Short = 20
    Friend Const DllDXP_FNum_opeLogFileNameStr As Short = 13

    ''' <summary>
    ''' Switch states. 0 is off and 1 to 3 are different kinds of on, so a test for "on" should be
    ''' value &lt;&gt; DllDXP_FSwitch_off rather than value = DllDXP_FSwitch_on.
    ''' </summary>
    Friend Const DllDXP_FSwitch_off As Short = 0
    Friend Const DllDXP_FSwitch_on As Short = 1
    Friend Const DllDXP_FSwitch_onCom As Short = 2
    Friend Const DllDXP_FSwitch_onKeyPlusCom As Short = 3

    ''' <summary>
    ''' Two 0/1 pairs share the same values: channel kind (measurement or math) and data length
    ''' (short or long). A 0 or 1 therefore means something only alongside the output it came from.
    ''' </summary>
    Friend Const DllDXP_FData_measCh As Short = 0
    Friend Const DllDXP_FData_mathCh As Short = 1
    Friend Const DllDXP_FData_shortData As Short = 0
    Friend Const DllDXP_FData_longData As Short = 1
    ''' <summary>
    ''' End factors and start factors both use 0 to 3 and &amp;H10, so each value must be read
    ''' against its own set: endFactor against the end names, startFactor against the start names.
    ''' Only the end set has &amp;H4, and only the start set has &amp;H5.
    ''' </summary>
    Friend Const DllDXP_FData_endUser As Short = &H0
    Friend Const DllDXP_FData_endBlackout As Short = &H1
    Friend Const DllDXP_FData_endAuto As Short = &H2
    Friend Const DllDXP_FData_endTrig As Short = &H3
    Friend Const DllDXP_FData_sampling As Short = &H4
    Friend Const DllDXP_FData_endPower As Short = &H10
    Friend Const DllDXP_FData_startUser As Short = &H0
    Friend Const DllDXP_FData_startBlackout As Short = &H1
    Friend Const DllDXP_FData_startAuto As Short = &H2
    Friend Const DllDXP_FData_startTrig As Short = &H3
    Friend Const DllDXP_FData_startOverWrite As Short = &H5
    Friend Const DllDXP_FData_startPower As Short = &H10

    ''' <summary>
    ''' Digit-count codes: 1 stands for two digits and 2 for three, so the code is not the digit
    ''' count itself.
    ''' </summary>
    Friend Const DllDXP_FData_log2Digit As Short = 1
    Friend Const DllDXP_FData_log3Digit As Short = 2

    ''' <summary>
    ''' Input sources of a user action. -1 marks an invalid user, and 0 to 9 are the source kinds.
    ''' </summary>
    Friend Const DllDXP_FData_userInvalid As Short = -1
    Friend Const DllDXP_FData_Keyin As Short = 0
    Friend Const DllDXP_FData_KeyinUserName As Short = 1
    Friend Const DllDXP_FData_userRemote As Short = 2
    Friend Const DllDXP_FData_userCommu As Short = 3
    Friend Const DllDXP_FData_userCommMonitor As Short = 4
    Friend Const DllDXP_FData_userFTPserver As Short = 5
    Friend Const DllDXP_FData_userDiagSetting As Short = 6
    Friend Const DllDXP_FData_userDiagMonitor As Short = 7
    Friend Const DllDXP_FData_userSerialComm As Short = 8
    Friend Const DllDXP_FData_userDXPOperation As Short = 9

    ''' <summary>
    ''' Alarm types fall into two blocks, 0 to 8 and 21 to 30, with no named values from 9 to 20. A
    ''' range check such as alarmType &lt;= DllDXP_FData_alarmDelayLow covers only the first block.
    ''' </summary>
    Friend Const DllDXP_FData_alarmOff As Short = 0
    Friend Const DllDXP_FData_alarmHigh As Short = 1
    Friend Const DllDXP_FData_alarmLow As Short = 2
    Friend Const DllDXP_FData_alarmDeltaHigh As Short = 3
    Friend Const DllDXP_FData_alarmDeltaLow As Short = 4
    Friend Const DllDXP_FData_alarmRateHigh As Short = 5
    Friend Const DllDXP_FData_alarmRateLow As Short = 6
    Friend Const DllDXP_FData_alarmDelayHigh As Short = 7
    Friend Const DllDXP_FData_alarmDelayLow As Short = 8
    Friend Const DllDXP_FData_alarmMeasHigh As Short = 21
    Friend Const DllDXP_FData_alarmMeasLow As Short = 22
    Friend Const DllDXP_FData_alarmDevHigh As Short = 23
    Friend Const DllDXP_FData_alarmDevLow As Short = 24
    Friend Const DllDXP_FData_alarmDevHighLow As Short = 25
    Friend Const DllDXP_FData_alarmDevWithin As Short = 26
    Friend Const DllDXP_FData_alarmSPHigh As Short = 27
    Friend Const DllDXP_FData_alarmSPLow As Short = 28
    Friend Const DllDXP_FData_alarmOutHigh As Short = 29
    Friend Const DllDXP_FData_alarmOutLow As Short = 30

    ''' <summary>
    ''' NotConverted, timeNormal and tagOFF all equal 0 but belong to different flags. A 0 must be
    ''' read by the flag it came from, not taken as one shared "off".
    ''' </summary>
    Friend Const DllDXP_FFlag_NotConverted As Short = 0
    Friend Const DllDXP_FFlag_timeNormal As Short = 0
    Friend Const DllDXP_FFlag_timeChange As Short = 1
    Friend Const DllDXP_FFlag_tagOFF As Short = 0
    Friend Const DllDXP_FFlag_tagON As Short = 1

    ''' <summary>
    ''' Sign-in level setting: 0 is all levels, 1 to 3 is a single level, and 4 is off.
    ''' </summary>
    Friend Const DllDXP_FSgInf_allLevel As Short = 0
    Friend Const DllDXP_FSgInf_onlyLevel1 As Short = 1
    Friend Const DllDXP_FSgInf_onlyLevel2 As Short = 2
    Friend Const DllDXP_FSgInf_onlyLevel3 As Short = 3
    Friend Const DllDXP_FSgInf_LevelOff As Short = 4

    Friend Const DllDXP_FSgInf_pwdDefault As Short = 0
    Friend Const DllDXP_FSgInf_pwdUserSet As Short = 1
    Friend Const DllDXP_FSgInf_pwdInvalid As Short = 2

    ''' <summary>
    ''' Sign-in result. -1 means not signed in, so "signed in" is value &gt;=
    ''' DllDXP_FSgSts_signinPass, and pass (0) must still be told apart from fail (1).
    ''' </summary>
    Friend Const DllDXP_FSgSts_unsignin As Short = -1
    Friend Const DllDXP_FSgSts_signinPass As Short = 0
    Friend Const DllDXP_FSgSts_signinFail As Short = 1

    ''' <summary>
    ''' Operation-log source kinds run from 0 to 4. The action codes that follow run from 0 to 32
    ''' without gaps, so a table indexed by action code needs 33 entries.
    ''' </summary>
    Friend Const DllDXP_FLog_kindKeyIn As Short = 0
    Friend Const DllDXP_FLog_kindRemote As Short = 1
    Friend Const DllDXP_FLog_kindUserKey As Short = 2
    Friend Const DllDXP_FLog_kindCommu As Short = 3
    Friend Const DllDXP_FLog_kindPCSoft As Short = 4

    Friend Const DllDXP_FLog_actLogin As Short = 0
    Friend Const DllDXP_FLog_actLogout As Short = 1
    Friend Const DllDXP_FLog_actPwdFrz As Short = 2
    Friend Const DllDXP_FLog_actMemStart As Short = 3
    Friend Const DllDXP_FLog_actMemStop As Short = 4
    Friend Const DllDXP_FLog_actAlarmAck As Short = 5
    Friend Const DllDXP_FLog_actMessage As Short = 6
    Friend Const DllDXP_FLog_actManSmpl As Short = 7
    Friend Const DllDXP_FLog_actTrigger As Short = 8
    Friend Const DllDXP_FLog_actMathStart As Short = 9
    Friend Const DllDXP_FLog_actMathStop As Short = 10
    Friend Const DllDXP_FLog_actMathReset As Short = 11
    Friend Const DllDXP_FLog_actMLostAck As Short = 12
    Friend Const DllDXP_FLog_actSnapshot As Short = 13
    Friend Const DllDXP_FLog_actMailStart As Short = 14
    Friend Const DllDXP_FLog_actMailStop As Short = 15
    Friend Const DllDXP_FLog_actDspDtSave As Short = 16
    Friend Const DllDXP_FLog_actEvtDtSave As Short = 17
    Friend Const DllDXP_FLog_actDspDtLoad As Short = 18
    Friend Const DllDXP_FLog_actEvtDtLoad As Short = 19
    Friend Const DllDXP_FLog_actConfChng As Short = 20
    Friend Const DllDXP_FLog_actBfTmChng As Short = 21
    Friend Const DllDXP_FLog_actBfTmMdfy As Short = 22
    Friend Const DllDXP_FLog_actAtTmSet As Short = 23
    Friend Const DllDXP_FLog_actBlackOut As Short = 24
    Friend Const DllDXP_FLog_actRecover As Short = 25
    Friend Const DllDXP_FLog_actLdOpInf As Short = 26
    Friend Const DllDXP_FLog_actClear1 As Short = 27
    Friend Const DllDXP_FLog_actClear2 As Short = 28
    Friend Const DllDXP_FLog_actClear3 As Short = 29
    Friend Const DllDXP_FLog_actBatNoChg As Short = 30
    Friend Const DllDXP_FLog_actLotNoChg As Short = 31

	Friend Const DllDXP_FLog_actFlPwdFrz As Short = 32

#End Region

#Region "DllDXP Import Function Declarations -- ファイルアクセスDLLインポート関数宣言"

	''' <summary>
	''' The only declaration that produces a handle. It also fills fileType with the packed type
	''' word that the DllDXP_FType masks split apart.
	''' </summary>
	Friend Declare Function DllDXPopenReadFile _
   Lib "DllDXPFileAccess" (ByVal FileName As String, ByRef fileType As Integer, ByRef handle As Integer) As Integer
	''' <summary>
	''' Ends use of a handle from DllDXPopenReadFile. As a Sub it returns no code, so a failed close
	''' cannot be seen here.
	''' </summary>
	Friend Declare Sub DllDXPcloseReadFile _
	Lib "DllDXPFileAccess" (ByVal handle As Integer)
	''' <summary>
	''' Takes only the handle and has no ByRef outputs, so everything it reports is in its Integer
	''' result.
	''' </summary>
	Friend Declare Function DllDXPgetCrcStatus _
	Lib "DllDXPFileAccess" (ByVal handle As Integer) As Integer

	''' <summary>
	''' Connection-level data for the open file: data-number and time ranges, start and end factors,
	''' save numbers and saveType. Each time comes as a whole part plus a separate 125ms part, and
	''' both are needed to rebuild the exact instant.
	''' </summary>
	Friend Declare Function DllDXPgetCnctInfo _
	   Lib "DllDXPFileAccess" _
	  (ByVal handle As Integer, _
	  ByVal serialNo As String, _
	  ByRef startDataNo As Integer, _
	  ByRef endDataNo As Integer, _
	  ByRef startTime As Integer, _
	  ByRef start125ms As Integer, _
	  ByRef endTime As Integer, _
	  ByRef end125ms As Integer, _
	  ByRef fileType As Integer, _
	  ByRef timeChange As Integer, _
	  ByRef startFactor As Integer, _
	  ByRef endFactor As Integer, _
	  ByRef batSerial As Integer, _
	  ByRef dataSaveAbuNo As Integer, _
	  ByRef dataSaveRelaNo As Integer, _
	  ByRef convertFlag As Integer, _
	  ByRef saveType As Integer _
	  ) As Integer


	''' <summary>
	''' Header query with 37 parameters. Most ByRef Integers are counts and settings: channel,
	''' group, alarm, message and loop counts, sample and trigger timing, and CRC status. Declare
	''' binds arguments by position, so their order must match the native signature exactly.
	''' </summary>
	Friend Declare Function DllDXPgetBasicInfo _
	   Lib "DllDXPFileAccess" _
	  (ByVal handle As Integer, _
	  ByVal serialNo As String, _
	  ByVal hostName As String, _
	  ByRef measChNum As Integer, _
	  ByRef mathChNum As Integer, _
	  ByRef validNum As Integer, _
	  ByRef preLastNo As Integer, _
	  ByRef thisLastNo As Integer, _
	  ByRef localLastNo As Integer, _
	  ByRef convertFlag As Integer, _
	  ByVal comment As String, _
	  ByRef timeChange As Integer, _
	  ByRef startFactor As Integer, _
	  ByRef endFactor As Integer, _
	  ByRef tagFlag As Integer, _
	  ByRef smplRate As Integer, _
	  ByRef smplRate125ms As Integer, _
	  ByRef triggerNo As Integer, _
	  ByRef triggerTime As Integer, _
	  ByRef trgTime125ms As Integer, _
	  ByRef alarmLevels As Integer, _
	  ByRef alarmNum As Integer, _
	  ByRef messageNum As Integer, _
	  ByRef batchFlag As Integer, _
	  ByRef userFlag As Integer, _
	  ByRef tmPVEventNum As Integer, _
	  ByRef ctrlModeNum As Integer, _
	  ByRef groupNum As Integer, _
	  ByRef chNumInGrp As Integer, _
	  ByRef loopNum As Integer, _
	  ByRef logDigit As Integer, _
	  ByRef circleTime As Integer, _
	  ByRef circleTime125ms As Integer, _
	  ByVal modelName As String, _
	  ByRef crcStatus As Integer, _
	  ByRef totalNum As Integer, _
	  ByRef fdMode As Integer _
	  ) As Integer

	''' <summary>
	''' Per-channel description selected by chIndx: channel kind, data type, name, tag, unit and
	''' decimal-point position.
	''' </summary>
	Friend Declare Function DllDXPgetChDataInfo _
	   Lib "DllDXPFileAccess" _
	  (ByVal handle As Integer, _
	  ByVal chIndx As Integer, _
	  ByRef chType As Integer, _
	  ByRef dataType As Integer, _
	  ByVal name As String, _
	  ByVal tag As String, _
	  ByVal Unit As String, _
	  ByRef decPnt As Integer _
	  ) As Integer
	''' <summary>
	''' Starts with the same eight parameters as DllDXPgetChDataInfo, then adds display range,
	''' colour, axis, linear/log scale, log limits and cc1_opt. A caller can switch to it without
	''' changing how the first outputs are handled.
	''' </summary>
	Friend Declare Function DllDXPgetChDataInfo2 _
   Lib "DllDXPFileAccess" _
  (ByVal handle As Integer, _
  ByVal chIndx As Integer, _
  ByRef chType As Integer, _
  ByRef dataType As Integer, _
  ByVal name As String, _
  ByVal tag As String, _
  ByVal Unit As String, _
  ByRef decPnt As Integer, _
  ByRef min As Double, _
  ByRef max As Double, _
  ByRef Color As Integer, _
  ByRef yAxis As Integer, _
  ByRef linScl As Integer, _
  ByRef logMin As Integer, _
  ByRef logMax As Integer, _
  ByRef cc1_opt As Integer _
  ) As Integer

	''' <summary>
	''' Batch header: start and end flags with their users, three level texts, batch name and
	''' number, and commentNum. DllDXPgetBatchComment then reads the comments one at a time by
	''' number.
	''' </summary>
	Friend Declare Function DllDXPgetBatchInfo _
	   Lib "DllDXPFileAccess" _
	  (ByVal handle As Integer, _
	  ByRef startFlag As Integer, _
	  ByVal startUser As String, _
	  ByRef endFlag As Integer, _
	  ByVal endUser As String, _
	  ByRef batchFlag As Integer, _
	  ByVal level1 As String, _
	  ByVal level2 As String, _
	  ByVal level3 As String, _
	  ByVal batchName As String, _
	  ByRef batchNo As Integer, _
	  ByRef commentNum As Integer _
	  ) As Integer

	Friend Declare Function DllDXPgetBatchComment _
	   Lib "DllDXPFileAccess" _
	  (ByVal handle As Integer, _
	  ByVal no As Integer, _
	  ByVal inputUser As String, _
	  ByRef time As Integer, _
	  ByRef time125ms As Integer, _
	  ByVal comment As String _
	  ) As Integer

	'v2.00 add From here for DXA 2003/09/01
	Friend Declare Function DllDXPgetChAlarmInfo _
	  Lib "DllDXPFileAccess" _
	(ByVal handle As Integer, _
	ByVal chIndx As Integer, _
	ByRef Effect As Integer, _
	ByRef alarmType As Integer) As Integer
	'v2.00 add Until here for DXA 2003/09/01

	Friend Declare Function DllDXPgetMessageInfo _
	   Lib "DllDXPFileAccess" _
	  (ByVal handle As Integer, _
	  ByVal no As Integer, _
	  ByRef dataNo As Integer, _
	  ByRef messageTime As Integer, _
	  ByRef messageTime125 As Integer, _
	  ByVal message As String, _
	  ByRef mssgGrpNo As Integer, _
	  ByRef mssgNo As Integer, _
	  ByRef inputType As Integer, _
	  ByVal userName As String _
	  ) As Integer

	''' <summary>
	''' Group lookup takes two steps. This call gives a group's name and channelNum.
	''' DllDXPgetGroupChInfo is then called for each position chIndxInGr and maps it back to a file
	''' channel index in chIndx.
	''' </summary>
	Friend Declare Function DllDXPgetGroupInfo _
	   Lib "DllDXPFileAccess" _
	  (ByVal handle As Integer, _
	  ByVal groupIndx As Integer, _
	  ByVal groupName As String, _
	  ByRef channelNum As Integer _
	  ) As Integer

	''' <summary>
	''' Besides chIndx, returns that channel's display range and positions, its two trip switches
	''' and levels, its colour and its axis settings within the group.
	''' </summary>
	Friend Declare Function DllDXPgetGroupChInfo _
	   Lib "DllDXPFileAccess" _
	  (ByVal handle As Integer, _
	  ByVal groupIndx As Integer, _
	  ByVal chIndxInGr As Integer, _
	  ByRef chIndx As Integer, _
	  ByRef show As Integer, _
	  ByRef min As Double, _
	  ByRef max As Double, _
	  ByRef minPos As Integer, _
	  ByRef maxPos As Integer, _
	  ByRef tripASw As Integer, _
	  ByRef tripBSw As Integer, _
	  ByRef tripA As Double, _
	  ByRef tripB As Double, _
	  ByRef Color As Integer, _
	  ByRef yaxisShow As Integer, _
	  ByRef yAxis As Integer _
	  ) As Integer

	''' <summary>
	''' One alarm record by alarmNo: channel, level and type, plus start and end, each as a data
	''' number, a time and a 125ms part. The acknowledge details follow, with ackEffect and
	''' ackDataNo returned separately from the acknowledge time.
	''' </summary>
	Friend Declare Function DllDXPgetAlarmInfo _
	   Lib "DllDXPFileAccess" _
	  (ByVal handle As Integer, _
	  ByVal alarmNo As Integer, _
	  ByRef chIndx As Integer, _
	  ByRef Level As Integer, _
	  ByRef alarmType As Integer, _
	  ByRef startNo As Integer, _
	  ByRef startTime As Integer, _
	  ByRef startTime125 As Integer, _
	  ByRef endNo As Integer, _
	  ByRef endTime As Integer, _
	  ByRef endTime125 As Integer, _
	  ByRef ackEffect As Integer, _
	  ByRef ackDataNo As Integer, _
	  ByVal ackName As String, _
	  ByRef ackUserFlag As Integer, _
	  ByRef ackTime As Integer, _
	  ByRef ackTime125 As Integer _
	  ) As Integer

	''' <summary>
	''' Data is a single ByRef Short, so the DLL receives one address. If it writes dataNum values
	''' there, the argument must be the first element of a Short array with at least dataNum items.
	''' validNum comes back alongside.
	''' </summary>
	Friend Declare Function DllDXPgetMeasData _
	  Lib "DllDXPFileAccess" _
	 (ByVal handle As Integer, _
	 ByVal chIndx As Integer, _
	 ByVal startNo As Integer, _
	 ByVal dataNum As Integer, _
	 ByRef startTime As Integer, _
	 ByRef start125ms As Integer, _
	 ByRef Data As Short, _
	 ByRef validNum As Integer) As Integer

	''' <summary>
	''' Same shape as DllDXPgetMeasData, but math samples are Integer. The two calls need different
	''' buffer element types and cannot share one array.
	''' </summary>
	Friend Declare Function DllDXPgetMathData _
   Lib "DllDXPFileAccess" _
  (ByVal handle As Integer, _
  ByVal chIndx As Integer, _
  ByVal startNo As Integer, _
  ByVal dataNum As Integer, _
  ByRef startTime As Integer, _
  ByRef start125ms As Integer, _
  ByRef Data As Integer, _
  ByRef validNum As Integer _
  ) As Integer

	''' <summary>
	''' Per-sample alarm states come back as Byte through the same single-address pattern, so a Byte
	''' buffer of at least dataNum items is needed if the DLL fills several.
	''' </summary>
	Friend Declare Function DllDXPgetAlarm _
	   Lib "DllDXPFileAccess" _
	  (ByVal handle As Integer, _
	  ByVal chIndx As Integer, _
	  ByVal startNo As Integer, _
	  ByVal dataNum As Integer, _
	  ByRef Data As Byte, _
	  ByRef validNum As Integer) As Integer

	''' <summary>
	''' Times for a run of data numbers starting at dataNo, with the whole part and the 125ms part
	''' as separate outputs.
	''' </summary>
	Friend Declare Function DllDXPgetTimes _
	   Lib "DllDXPFileAccess" _
	  (ByVal handle As Integer, _
	  ByVal dataNo As Integer, _
	  ByVal dataNum As Integer, _
	  ByRef time As Integer, _
	  ByRef time125ms As Integer, _
	  ByRef validNum As Integer) As Integer

	''' <summary>
	''' Converts only the whole time value into calendar fields. The 125ms part is not a parameter,
	''' so sub-second precision must be added by the caller. As a Sub it returns no error code.
	''' </summary>
	Friend Declare Sub DllDXPtoDateTime _
	Lib "DllDXPFileAccess" _
	(ByVal time As Integer, _
	ByRef pYear As Integer, _
	ByRef pMonth As Integer, _
	ByRef pDay As Integer, _
	ByRef pHour As Integer, _
	ByRef pMinute As Integer, _
	ByRef pSecond As Integer)

	''' <summary>
	''' Sign-in data also takes two steps. This call gives userNum and userIdFlag, and
	''' DllDXPgetEachSigninInf then reads one user by number, with flag, level, name, ID and
	''' password status.
	''' </summary>
	Friend Declare Function DllDXPgetSigninInf _
	   Lib "DllDXPFileAccess" _
	  (ByVal handle As Integer, _
	  ByRef userNum As Integer, _
	  ByRef userIdFlag As Integer _
	  ) As Integer

	Friend Declare Function DllDXPgetEachSigninInf _
	   Lib "DllDXPFileAccess" _
	  (ByVal handle As Integer, _
	  ByVal no As Integer, _
	  ByRef flag As Integer, _
	  ByRef Level As Integer, _
	  ByVal userName As String, _
	  ByVal userId As String, _
	  ByRef pwdStatus As Integer, _
	  ByVal password As String _
	  ) As Integer

	'「DllDXPgetSigninSts」はDLLで未使用　'2006/06/27
	Friend Declare Function DllDXPgetSigninSts _
   Lib "DllDXPFileAccess" _
  (ByVal handle As Integer, _
  ByRef levelNum As Integer _
  ) As Integer

	'「DllDXPgetEachSigninSts」はDLLで未使用　'2006/06/27
	Friend Declare Function DllDXPgetEachSigninSts _
 Lib "DllDXPFileAccess" _
(ByVal handle As Integer, _
ByVal levelNo As Integer, _
ByRef signinSts As Integer, _
ByVal signedUserName As String, _
ByVal signedComment As String, _
ByRef signedTime As Integer, _
ByRef signedTime125 As Integer, _
ByVal signedHardwareId As String _
) As Integer


	''' <summary>
	''' The operation log works the same way. This call gives opeLogNum, and DllDXPgetEachOpeLoginf
	''' returns one entry by number with its time, serial numbers, data number, input type,
	''' operation ID, user, error number and file name.
	''' </summary>
	Friend Declare Function DllDXPgetOpeLogInf _
 Lib "DllDXPFileAccess" _
(ByVal handle As Integer, _
ByRef opeLogNum As Integer _
) As Integer

	Friend Declare Function DllDXPgetEachOpeLoginf _
 Lib "DllDXPFileAccess" _
(ByVal handle As Integer, _
ByVal no As Integer, _
ByRef opeLogTime As Integer, _
ByRef opeLogTime125 As Integer, _
ByRef opeLogSerial As Integer, _
ByRef configSerial As Integer, _
ByRef dataNo As Integer, _
ByRef inputType As Integer, _
ByRef operateId As Integer, _
ByVal opeUserName As String, _
ByRef errorNo As Integer, _
ByVal FileName As String _
) As Integer

#End Region


#Region "variables -- 変数"

	''' <summary>
	''' Dim at module level makes every variable here Private to the module but visible to all parts
	''' of this Partial Module. There is one copy for the whole program, so values from one file
	''' stay until the next call overwrites them. handle keeps the value from DllDXPopenReadFile,
	''' and every later query and the close need this same value.
	''' </summary>
	Dim handle As Integer           'ファイルが開かれたハンドル
	''' <summary>
	''' Holds the packed type word, so it must be split with the DllDXP_FType masks as described
	''' above, not compared whole.
	''' </summary>
	Dim fileType As Integer         '開かれたファイルの種類
	Dim chIndex As Integer          'DXPから送られて来たchindex
	Dim minmax As Integer           'NaNの判定に使用
	Dim maxnum As Integer
	''' <summary>
	''' Each time here pairs with a 125ms variable, mirroring the whole-plus-125ms outputs of the
	''' DLL, so the two must be updated and read together.
	''' </summary>
	Dim startTime As Integer        'データ開始時刻
	Dim startTime125ms As Integer  'データ開始時刻
	Dim validNum As Integer         '有効データの数
	Dim decPoint As Integer         'データの小数点位置
	Dim startDataNo As Integer      'データ開始No
	Dim endDataNo As Integer        'データ終了No
	Dim startDataTime As Integer    'データ開始時刻
	Dim endDataTime As Integer      'データ終了時刻
	Dim startDataTime125ms As Integer    'データ開始時刻
	Dim endDataTime125ms As Integer      'データ終了時刻

	Dim saveType As Integer     'データ種別（短時間／長時間）
	Dim timeChange As Integer     '実時間変更の有無
	Dim startFactor As Integer     '開始ファクタ
	Dim endFactor As Integer     '終了ファクタ
	Dim dataSaveAbuNo As Integer     '異常No
	Dim batSerial As Integer	   'バッチシリアル番号（不使用）
	Dim dataSaveRelaNo As Integer '関連ファイルNo
	Dim convertFlag As Integer '変換フラグ	

	''' <summary>
	''' Counts and settings matching DllDXPgetBasicInfo outputs. Being Integer, they can be passed
	''' ByRef straight to those parameters.
	''' </summary>
	Dim groupNum As Integer
	Dim tmPVEventNum As Integer
	Dim alarmNum As Integer
	Dim measChNum As Integer
	Dim mathChNum As Integer
	Dim messageNum As Integer
	Dim ctrlModeNum As Integer
	Dim loopNum As Integer
	Dim totalNum As Integer
	Dim preLastNo As Integer
	Dim thisLastNo As Integer
	Dim localLastNo As Integer
	Dim tagFlag As Integer
	Dim batFlag As Integer
	Dim userFlag As Integer
	Dim sampleRate As Integer                   'サンプルレート(分)
	Dim triggerTime As Integer                  'トリガー時間
	Dim circleTime As Integer                   'サンプル間隔(sec)
	Dim sampleRate125ms As Integer             'サンプルレート(0.125ms単位)
	Dim triggerTime125ms As Integer            'トリガー時間(0.125ms単位)
	Dim circleTime125ms As Integer             'サンプル間隔(0.125ms単位)
	Dim triggerNo As Integer                    'トリガーデータNo
	Dim alarmLevels As Integer                  'アラーム設定可否
	Dim chNumInGrp As Integer               '左記変数の追加　'2006/05/29
	Dim logDigit As Integer                 '左記変数の追加　'2006/05/29
	Dim fdMode As Integer                   '左記変数の追加　'2006/05/29
	''' <summary>
	''' Holds DllDXP_FSts values (-1, 0 or 1), not DllDXP_FRet result codes.
	''' </summary>
	Dim crcStatus As Integer

	Dim startFlag As Integer
	Dim endFlag As Integer
	Dim batNo As Integer
	Dim commentNum As Integer
	Dim timeComment As Integer
	Dim timeComment125ms As Integer

	''' <summary>
	''' Channel fields matching the outputs of DllDXPgetChDataInfo2. minVal and maxVal are Double,
	''' like its min and max parameters.
	''' </summary>
	Dim chType As Integer
	Dim dataType As Integer
	Dim minVal As Double
	Dim maxVal As Double
	Dim Color As Integer
	Dim linScl As Integer
	Dim yAxis As Integer
	Dim logMin As Integer
	Dim logMax As Integer
	Dim cc1_opt As Integer

	Dim dataNo As Integer 'データNo
	Dim messageTime As Integer 'メッセージ時刻
	Dim messageTime125ms As Integer 'メッセージ時刻
	Dim msgGrpNo As Integer 'メッセージグループNo
	Dim msgNo As Integer  'メッセージNo
	Dim inputType As Integer 'メッセージ入力種別
	Dim chnum As Integer 'グループCh数

	''' <summary>
	''' Group-channel display and trip fields matching DllDXPgetGroupChInfo. tripA and tripB are
	''' Double, like its trip levels.
	''' </summary>
	Dim minPos As Integer
	Dim maxPos As Integer
	Dim tripASw As Integer
	Dim show As Integer
	Dim tripBSw As Integer
	Dim yAxisSw As Integer
	Dim tripA As Double
	Dim tripB As Double
	Dim Effect As Integer 'v2.00 add for DXA 2003/09/01
	Dim alrmtype As Integer 'v2.00 add for DXA 2003/09/01

	''' <summary>
	''' Alarm-record fields matching DllDXPgetAlarmInfo, again as time plus 125ms pairs for end and
	''' acknowledge.
	''' </summary>
	Dim Level As Integer
	Dim startNo As Integer '開始No
	Dim endNo As Integer '終了No
	Dim endTime As Integer '終了時刻
	Dim endTime125ms As Integer '終了時刻
	Dim ackUserFlag As Integer '応答時ユーザンフラグ
	Dim ackEffect As Integer '応答時無効
	Dim ackDataNo As Integer '応答時データNo
	Dim ackTime As Integer '応答時刻
	Dim ackTime125ms As Integer '応答時刻

	''' <summary>
	''' iChannel and iChannelCount are Short while the chIndx parameters are Integer, so passing
	''' them ByVal widens them without loss.
	''' </summary>
	Dim iChannel As Short
	Dim j As Integer
	Dim dy_data As String
	Dim num As Integer


	Dim iChannelCount As Short
	Dim userNum As Integer
	Dim userIdFlag As Integer
	Dim flag As Integer
	Dim pwdStatus As Integer
	Dim levelNum As Integer
	Dim signSts As Integer
	Dim signTime As Integer
	Dim signTime125 As Integer

	''' <summary>
	''' Operation-log fields matching the ByRef Integer outputs of DllDXPgetEachOpeLoginf.
	''' </summary>
	Dim opeLogNum As Integer
	Dim logTime As Integer
	Dim logTime125 As Integer
	Dim logSerial As Integer
	Dim configSerial As Integer
	Dim opeID As Integer
	Dim errNo As Integer

	Dim i As Integer
	Dim sTimeDate As String
	Dim sTimeTime As String
	Dim dy_ininame As String
	Dim dy_sTmpString As String

	''' <summary>
	''' An Integer, so it can hold the Integer results of the functions above and be compared with
	''' the DllDXP_FRet codes.
	''' </summary>
	Dim lError As Integer

#End Region

End Module
