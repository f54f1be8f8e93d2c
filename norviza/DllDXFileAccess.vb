' Wraps a native library that reads recorder data files through an integer handle. Declare
' statements expose its calls, and Friend helpers turn the raw numbers and fixed-size text buffers
' into strings, arrays and lists for the rest of the program. Each helper that takes lhandle keeps
' one rule: with 0 it opens sFileName itself and, on its normal path, closes it through
' DXcloseReadFile before returning; otherwise it reads through the caller's handle and leaves it
' open. Library text passes through fkt_StrFilter, and recorder times go through DisplayTime,
' DllDXtoDateTime or DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime. Most helpers catch
' failures and write them to the event log through clsLog.Eventlog, after which ByRef outputs and
' returned lists keep whatever they held at that point.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.Compatibility.VB6

Module DllDXFileAccess

    ''' <summary>
    ''' fkt_ReadDXFileInfo compares the open call's return against DllDX_FILE_OK; any other value
    ''' there is raised as an IOException and ends in that function's handler.
    ''' </summary>
    Friend Const DllDX_FILE_OK As Short = 0
    ''' <summary>
    ''' DXcloseReadFile returns this value, 1, when its outer handler catches an exception instead
    ''' of a result from the library.
    ''' </summary>
    Friend Const DllDX_FILE_ERROR As Short = 1

    Friend Const DllDX_FILE_OFF As Short = 0
    Friend Const DllDX_FILE_ON As Short = 1

    ' error codes 
    Friend Const DllDX_FILE_NOT_EXIST As Short = -1         ' file does not exist
    Friend Const DllDX_FILE_NOT_READ As Short = -2          ' file can not be read
    Friend Const DllDX_FILE_UNCOMPLETE As Short = -3        ' not complete
    Friend Const DllDX_FILE_UNSUPPORT As Short = -4         ' format version untusable
    Friend Const DllDX_FILE_EXIST As Short = -5             ' file aleady exists
    Friend Const DllDX_FILE_DIR_EXIST As Short = -6         ' directory aleady exists
    Friend Const DllDX_FILE_CH_ZERO As Short = -7           ' Channel Number 0
    Friend Const DllDX_FILE_DATA_ZERO As Short = -8         ' data Number 0
    Friend Const DllDX_FILE_TIME_ILLEGAL As Short = -9

    '   データファイル Channel type
    '   zu iChannelType Pruefen

    Friend Const DllDX_FILE_MEAS_CH As Short = 0
    Friend Const DllDX_FILE_MATH_CH As Short = 1

    ' zu iChannelDataType Pruefen
    '   data File Channel data Type
    Friend Const DllDX_FILE_SHORT_DATA As Short = 0
    Friend Const DllDX_FILE_LONG_DATA As Short = 1
    Friend Const DllDX_FILE_CHAR_DATA As Short = 2
    Friend Const DllDX_FILE_FLOAT_DATA As Short = 3
    Friend Const DllDX_FILE_DOUBLE_DATA As Short = 4

    ' Alarm Definition
    Friend Const DllDX_FILE_ALARM_OFF As Short = 0              '; Alarm OFF
    ''' <summary>
    ''' DXGetAlarmInfo and DXGetAlarmInfoEx match the alarm type read from the file against these
    ''' values, 0 to 8, to pick the long and short labels; a type outside that range gives empty
    ''' labels.
    ''' </summary>
    Friend Const DllDX_FILE_ALARM_HIGH As Short = 1             '; Absolute value High
    Friend Const DllDX_FILE_ALARM_LOW As Short = 2              '; Absolute value LOW
    Friend Const DllDX_FILE_ALARM_DHIGH As Short = 3            '; Difference High
    Friend Const DllDX_FILE_ALARM_DLOW As Short = 4             '; Difference LOW
    Friend Const DllDX_FILE_ALARM_RHIGH As Short = 5            '; Rate of Change High
    Friend Const DllDX_FILE_ALARM_RLOW As Short = 6             '; Rate of Change LOW
    Friend Const DllDX_FILE_ALARM_DELAY_H As Short = 7          '; Delay High
    Friend Const DllDX_FILE_ALARM_DELAY_L As Short = 8          '; Delay LOW

    ''' <summary>
    ''' Character counts for the FixedLengthString buffers that each helper creates and passes as
    ''' the string arguments of the native calls; the text is read back through .Value after each
    ''' call, so a buffer's size sets how many characters can come back.
    ''' </summary>
    Friend Const DllDX_FILE_NAME_BUF_NUM As Short = 256         'Dateiname
    Friend Const DllDX_FILE_HARDNAME_BUF_NUM As Short = 32      'Geraetename
    Friend Const DllDX_FILE_CHID_BUF_NUM As Short = 6           'Channel-ID
    Friend Const DllDX_FILE_TAG_BUF_NUM As Short = 16           'Tag-Name
    Friend Const DllDX_FILE_TAGID_BUF_NUM As Short = 8          'Tag-ID
    Friend Const DllDX_FILE_UNIT_BUF_NUM As Short = 8           'Einheitenname
    Friend Const DllDX_FILE_EVENT_BUF_NUM As Short = 16         'Eventtext
    Friend Const DllDX_FILE_GRPNAME_BUF_NUM As Short = 16       'Gruppenname
    Friend Const DllDX_FILE_ID_NUM As Short = 16                'Zeichenpuffer-Anzahl (ID )
    Friend Const DllDX_FILE_MODIFY_SOFT_NUM As Short = 24       'Zeichenpuffer-Anzahl ( Update Software )
    Friend Const DllDX_FILE_NAME_NUM As Short = 16              'Zeichenpuffer-Anzahl ( User,Application ..usw. )
    Friend Const DllDX_FILE_COMMENT_NUM As Short = 32           'Zeichenpufferanzahl fuer Mitteilungen

    Friend Const DllDX_FILE_DATA_SEQ As Short = 0               'Sequenzielle Daten
    Friend Const DllDX_FILE_DATA_RING As Short = 1              'Ringpuffer

    '   CRC判定
    Friend Const DllDX_FILE_CRC_UNKNOWN As Short = -1           '未調査
    Friend Const DllDX_FILE_CRC_OK As Short = 0
    ''' <summary>
    ''' fkt_ReadDXFileInfo adds its damaged-file row for any CRC status above 0, which covers the
    ''' bad status; 0 and the unknown status add no row.
    ''' </summary>
    Friend Const DllDX_FILE_CRC_BAD As Short = 1

    'getTypeFile
    Friend Const DllDX_FILE_NOT_YOKOGAWA As Short = 0
    ''' <summary>
    ''' DXgetTypeFile turns these codes into labels; only the two display kinds, 49 and 65, set
    ''' bEventfile to False, and any code not listed here, including 0, falls to its Case Else.
    ''' </summary>
    Friend Const DllDX_FILE_DARWIN16 As Short = 16                  '; DARWIN16 file 
    Friend Const DllDX_FILE_DARWIN32 As Short = 17                  '; DARWIN32 file 
    Friend Const DllDX_FILE_DAQ32_R2 As Short = 18                  '; DAQ32 R2 file 
    Friend Const DllDX_FILE_YOKOGAWA_DARWIN As Short = 32           '; YOKOGAWA DARWIN file
    Friend Const DllDX_FILE_EVENT_DX_EXTCH As Short = 64            '; Evnt file extended 
    Friend Const DllDX_FILE_DISPLAY_DX_EXTCH As Short = 65          '; Display file extended 
    Friend Const DllDX_FILE_EVENT_DX As Short = 48                  '; Event file 
    Friend Const DllDX_FILE_DISPLAY_DX As Short = 49                ' Display File 

    '   check方式
    Friend Const DllDX_FILE_CHECK_OFF As Short = 0
    Friend Const DllDX_FILE_CHECK_SUM16 As Short = 1
    Friend Const DllDX_FILE_CHECK_SUM32 As Short = 2
    Friend Const DllDX_FILE_CHECK_CRC16 As Short = 4
    Friend Const DllDX_FILE_CHECK_CRC32 As Short = 8

    'FILE change macro( aCHANGE_ value is defined first bit )
    Friend Const DllDX_FILE_SECURE_OFF As Short = 0                 ' 超高速解析を利用しない
    Friend Const DllDX_FILE_SECURE_ON As Short = 1                  ' 超高速解析を利用する

    'FILE change macro( aCHANGE_ value is defined first bit )
    Friend Const DllDX_FILE_CHANGE_NONE As Short = 0
    Friend Const DllDX_FILE_CHANGE_DIVIDE As Short = 1              ' 複数の DXファイルが存在する場合に、そのうち指定されたもののみを対象として解析する 
    Friend Const DllDX_FILE_CHANGE_COMBINE As Short = 2             ' ３枚以上のディスクに跨がる時で、結合ファイル作成が完了していな場合に、 指定されたディスク上で自動的に結合ファイル作成を実行し、直ちに解析する
    Friend Const DllDX_FILE_CHANGE_RECONSTRUCT_TIME As Short = 4    ' パラサイトの時間データの不整合が発生している場合に、自動的に再構成処理を実行し、直ちに解析する
    Friend Const DllDX_FILE_CHANGE_RECONSTRUCT_CHANNEL As Short = 8 ' 保存データ中のチャンネル構成項目に不整合が発生している場合に、自動的に再構成処理を実行し、直ちに解析する

    Friend Const DllDX_FILE_SCANDATA_HEAD_NUM As Short = 16         ' クイック・ファイル・アクセス用の定数
    Friend Const DllDX_FILE_TOP_HEAD_NUM As Short = 16              ' クイック・ファイル・アクセス用の定数

    '   データファイル　Scale and Color定義
    Friend Const DllDX_FILE_SCALE_OFF As Short = 0                  ' Scale OFF
    Friend Const DllDX_FILE_SCALE_ON As Short = 1                   ' Scale ON

    Friend Const DllDX_FILE_LOGCH As Short = 3                      ' Log channel 用パラメータ
    Friend Const DllDX_FILE_Y_LIN As Short = 0                      ' リニア表示用パラメータ
    Friend Const DllDX_FILE_Y_LOG As Short = 1                      ' LOG表示用パラメータ

    Friend Const DllDX_FILE_NO_LOG As Short = 0                     ' LOGフォーマット表示用パラメータ
    Friend Const DllDX_FILE_DIGIT2 As Short = 1                     ' Log Format が3桁である事を示す　定数
    Friend Const DllDX_FILE_DIGIT3 As Short = 2                     ' Log Format が4桁である事を示す　定数

    ''' <summary>
    ''' Character sets for fkt_StrFilter. cLetters adds the German umlauts and ß to the ASCII
    ''' letters, so names that use them survive filtering, while any other accented or special
    ''' letter is dropped.
    ''' </summary>
    Friend Const cLetters As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß"
    Friend Const cNumbers As String = "0123456789"
    ''' <summary>
    ''' Used in place of cSigns for ti_F, ti_S and ti_B in DXGetFileElements, so those values keep
    ''' signs, decimal point and comma but lose spaces, parentheses, slashes, percent signs and @.
    ''' </summary>
    Friend Const cNumbersSigns As String = "-+.,"
    ''' <summary>
    ''' Contains a space, so filtered text keeps the padding spaces of a buffer and callers Trim
    ''' where they need to; the degree and percent signs let units such as °C or % pass.
    ''' </summary>
    Friend Const cSigns As String = "° _%()/*-+.@ "
    Friend Const cWhiteSpaces As String = " " & vbNewLine & vbTab

    ''' <summary>
    ''' Identifies the file kind from its path alone, without a handle; the returned code is matched
    ''' in DXgetTypeFile against the type constants above.
    ''' </summary>
    Friend Declare Function DllDXgetTypeFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetTypeFile" (ByVal FileName As String) As Short

    ''' <summary>
    ''' By-name form of DllDXgetFileCnctInfoHandle; the helpers in this module read connection info
    ''' through the handle form instead.
    ''' </summary>
    Friend Declare Function DllDXgetFileConnectInfo Lib "DllDXFileAccess32.dll" Alias "DllDXgetFileConnectInfo" (ByVal FileName As String, ByRef fileId As Byte, ByRef startDataNo As Integer, ByRef endDataNo As Integer, ByRef stratDataTime As Integer, ByRef start125ms As Integer, ByRef endDataTime As Integer, ByRef end125ms As Integer, ByRef timeChange As Integer, ByRef startFactor As Integer, ByRef endFactor As Integer) As Short
    ''' <summary>
    ''' The handle comes back through the ByRef argument. fkt_ReadDXFileInfo turns a failed open
    ''' into its error rows; the other wrappers ignore the return value, and DXcloseReadFile
    ''' skips a handle of 0 or less.
    ''' </summary>
    Friend Declare Function DllDXopenReadFile Lib "DllDXFileAccess32.dll" Alias "DllDXopenReadFile" (ByVal FileName As String, ByRef handle As Integer) As Integer
    Friend Declare Function DllDXcloseReadFile Lib "DllDXFileAccess32.dll" Alias "DllDXcloseReadFile" (ByVal handle As Integer) As Integer
    ''' <summary>
    ''' Reads start and end data numbers and times of the file behind a handle; each time comes as
    ''' whole seconds plus a separate 125 ms count, and timeChange lands in the timeAdjust variables
    ''' that the helpers pass on to the time conversions.
    ''' </summary>
    Friend Declare Function DllDXgetFileCnctInfoHandle Lib "DllDXFileAccess32.dll" Alias "DllDXgetFileCnctInfoHandle" (ByVal handle As Integer, ByRef fileId As Byte, ByRef startDataNo As Integer, ByRef endDataNo As Integer, ByRef startDataTime As Integer, ByRef start125ms As Integer, ByRef endDataTime As Integer, ByRef end125ms As Integer, ByRef timeChange As Integer, ByRef startFactor As Integer, ByRef endFactor As Integer) As Short
    ''' <summary>
    ''' Header counts: measured, math and extended channels, valid samples, blocks, alarms and
    ''' events, plus trigger data and the device name buffer; the helpers size their loops and
    ''' arrays from these counts.
    ''' </summary>
    Friend Declare Function DllDXgetInfoFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetInfoFile" (ByVal handle As Integer, ByRef measChNum As Integer, ByRef mathChNum As Integer, ByRef validNum As Integer, ByRef blockNum As Integer, ByRef rate As Integer, ByRef rate125ms As Integer, ByRef triggerNo As Integer, ByRef triggerTime As Integer, ByRef trigTime125ms As Integer, ByRef alarmON As Integer, ByRef alarmLevels As Integer, ByRef eventNum As Integer, ByVal hardName As String, ByRef crcStatus As Integer, ByRef alarmNum As Integer, ByRef extChNum As Integer) As Integer
    ''' <summary>
    ''' Second header call carrying serial number, comment, start and stop flags and users, batch
    ''' fields and batch comments; every string argument is a FixedLengthString buffer sized from
    ''' the constants above.
    ''' </summary>
    Friend Declare Function DllDXgetInfo2File Lib "DllDXFileAccess32.dll" Alias "DllDXgetInfo2File" (ByVal handle As Integer, ByRef fileType As Short, ByVal serialNo As String, ByRef preLastNo As Integer, ByRef thisLastNo As Integer, ByRef localLastNo As Integer, ByRef convertFlag As Integer, ByVal comment As String, ByRef timeChange As Integer, ByRef startFactor As Integer, ByRef stopFactor As Integer, ByRef userInfo As Integer, ByRef startFlag As Integer, ByVal startUser As String, ByRef stopFlag As Integer, ByVal stopUser As String, ByRef batchFlag As Integer, ByVal application As String, ByVal supervisor As String, ByVal manager As String, ByVal batchName As String, ByRef batchNo As Integer, ByVal btCmmntUser As String, ByRef btCmmntTime As Integer, ByRef btCmmntTime125ms As Integer, ByVal btComment1 As String, ByVal btComment2 As String, ByVal btComment3 As String, ByRef tagFlag As Integer, ByRef logDigit As Integer, ByRef circleTime As Integer, ByRef circleTime125ms As Integer) As Integer
    ''' <summary>
    ''' Channel identity by zero-based index, counted across measured, math and extended channels:
    ''' type, data type, ID, tag, tag ID, unit and decimal point count.
    ''' </summary>
    Friend Declare Function DllDXgetChDataInfoFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetChDataInfoFile" (ByVal handle As Integer, ByVal chIndx As Integer, ByRef chType As Integer, ByRef dataType As Integer, ByVal ChId As String, ByVal tag As String, ByVal TagID As String, ByVal Unit As String, ByRef decPnt As Integer) As Integer
    ''' <summary>
    ''' Same fields as DllDXgetChDataInfoFile plus scale min and max, color, axis and log range;
    ''' DXGetChDataInfo and DXGetChDataInfoEx call both in turn on the same buffers.
    ''' </summary>
    Friend Declare Function DllDXgetChDataInfo2File Lib "DllDXFileAccess32.dll" Alias "DllDXgetChDataInfo2File" (ByVal handle As Integer, ByVal chIndx As Integer, ByRef chType As Integer, ByRef dataType As Integer, ByVal ChId As String, ByVal tag As String, ByVal TagID As String, ByVal Unit As String, ByRef decPnt As Integer, ByRef min As Double, ByRef max As Double, ByRef Color As Integer, ByRef yAxis As Integer, ByRef linScl As Integer, ByRef logMin As Integer, ByRef logMax As Integer) As Integer
    Friend Declare Function DllDXgetChAlarmInfoFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetChAlarmInfoFile" (ByVal handle As Integer, ByVal chIndx As Integer, ByRef Effect As Integer, ByRef alarmType As Integer, ByRef valid As Integer, ByRef alarmSetVal As Double) As Integer
    Friend Declare Function DllDXgetBlockInfoFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetBlockInfoFile" (ByVal handle As Integer, ByVal blockNo As Integer, ByRef startTime As Integer, ByRef start125ms As Integer, ByRef startNo As Integer, ByRef dataNum As Integer, ByRef validNum As Integer) As Integer
    Friend Declare Function DllDXgetAlarmFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetAlarmFile" (ByVal handle As Integer, ByVal chIndx As Integer, ByVal startNo As Integer, ByVal dataNum As Integer, ByRef Data As Byte, ByRef validNum As Integer) As Integer
    Friend Declare Function DllDXgetTimeFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetTimeFile" (ByVal handle As Integer, ByVal dataNo As Integer, ByRef time As Integer, ByRef time125ms As Integer) As Integer
    ''' <summary>
    ''' Writes times from the element passed ByRef onward, so the arrays handed in must hold at
    ''' least dataNum slots; DXGetMeasDataEx passes one variable as both the requested count and
    ''' validNum.
    ''' </summary>
    Friend Declare Function DllDXgetTimesFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetTimesFile" (ByVal handle As Integer, ByVal dataNo As Integer, ByVal dataNum As Integer, ByRef time As Integer, ByRef time125ms As Integer, ByRef validNum As Integer) As Integer
    Friend Declare Function DllDXgetEventInfoFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetEventInfoFile" (ByVal handle As Integer, ByVal EventNo As Integer, ByRef dataNo As Integer, ByRef eventTime As Integer, ByRef eventTime125 As Integer, ByVal eventStr As String, ByRef mssgNo As Integer, ByRef userInfo As Integer, ByVal userName As String) As Integer
    Friend Declare Function DllDXgetGroupNumFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetGroupNumFile" (ByVal handle As Integer, ByRef groupNum As Integer, ByRef chNumInGro As Integer) As Integer
    ''' <summary>
    ''' groupIndx is zero-based; DXGetInfo reads groups 0 to groupNum - 1 through the Function
    ''' DXGetGroupInfo.
    ''' </summary>
    Friend Declare Function DllDXgetGroupInfoFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetGroupInfoFile" (ByVal handle As Integer, ByVal groupIndx As Integer, ByVal groupName As String, ByRef channelNum As Integer) As Integer
    ''' <summary>
    ''' chIndxInGr is a slot within the group; the Sub DXGetGroupInfo treats a negative chIndx as an
    ''' empty slot and skips it.
    ''' </summary>
    Friend Declare Function DllDXgetGroupChInfoFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetGroupChInfoFile" (ByVal handle As Integer, ByVal groupIndx As Integer, ByVal chIndxInGr As Integer, ByRef chIndx As Integer, ByRef show As Integer, ByRef min As Double, ByRef max As Double, ByRef minPos As Integer, ByRef maxPos As Integer, ByRef tripASw As Integer, ByRef tripBSw As Integer, ByRef tripA As Double, ByRef tripB As Double, ByRef Color As Integer, ByRef yaxisShow As Integer, ByRef yAxis As Integer) As Integer
    ''' <summary>
    ''' Reads one alarm by zero-based index; both alarm helpers add 1 to the level it returns, and
    ''' DXGetAlarmInfo also adds 1 to chNo.
    ''' </summary>
    Friend Declare Function DllDXgetAlarmInfoFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetAlarmInfoFile" (ByVal handle As Integer, ByVal alarmNo As Integer, ByRef chNo As Integer, ByRef Level As Integer, ByRef kind As Integer, ByRef startNo As Integer, ByRef startTime As Integer, ByRef startTime125 As Integer, ByRef endNo As Integer, ByRef endTime As Integer, ByRef endTime125 As Integer) As Integer

    ''' <summary>
    ''' Data is the first element of a Short array passed ByRef, so the library writes consecutive
    ''' samples into that array; the callers size it with ReDim (count), which gives count + 1
    ''' slots.
    ''' </summary>
    Friend Declare Function DllDXgetMeasDataFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetMeasDataFile" (ByVal handle As Integer, ByVal chIndx As Integer, ByVal startNo As Integer, ByVal dataNum As Integer, ByRef startTime As Integer, ByRef start125ms As Integer, ByRef Data As Short, ByRef validNum As Integer) As Integer
    ''' <summary>
    ''' Math samples come back as 32-bit Integer values, which is why the helpers read channel
    ''' numbers above 30 through this call into separate Integer arrays.
    ''' </summary>
    Friend Declare Function DllDXgetMathDataFile Lib "DllDXFileAccess32.dll" Alias "DllDXgetMathDataFile" (ByVal handle As Integer, ByVal chIndx As Integer, ByVal startNo As Integer, ByVal dataNum As Integer, ByRef startTime As Integer, ByRef start125ms As Integer, ByRef Data As Integer, ByRef validNum As Integer) As Integer

    ''' <summary>
    ''' Splits a recorder time in seconds into calendar parts; DisplayTime and DXGetFileElements
    ''' build their date and time strings from these.
    ''' </summary>
    Friend Declare Sub DllDXtoDateTime Lib "DllDXFileAccess32.dll" Alias "DllDXtoDateTime" (ByVal time As Integer, ByRef pYear As Integer, ByRef pMonth As Integer, ByRef pDay As Integer, ByRef pHour As Integer, ByRef pMinute As Integer, ByRef pSecond As Integer)

    ''' <summary>
    ''' Closes a handle and returns the library's close result, or DllDX_FILE_ERROR when the outer
    ''' handler catches an exception. dy_sbErrorInfo collects a trace of the handle, group counts
    ''' and close result that is written to the event log only when one of the two handlers runs.
    ''' </summary>
    Friend Function DXcloseReadFile(ByRef handle As Integer) As Integer
        Dim dy_sbErrorInfo As StringBuilder

        Const cFunctionName As String = "DllDXFileAccess.DllDXcloseReadFile"
        Dim intLocalErrLine As Integer = 10

        dy_sbErrorInfo = New StringBuilder
        intLocalErrLine = 20
        dy_sbErrorInfo.Append(cFunctionName).AppendLine()
        intLocalErrLine = 30
        dy_sbErrorInfo.Append("handle: " & CStr(handle)).AppendLine()
        intLocalErrLine = 40
        Dim dy_iHandle As Integer = handle
        intLocalErrLine = 50
        Dim dy_iHandleReturn As Integer = 0
        intLocalErrLine = 60
        Try
            intLocalErrLine = 70
            ' The group counts are queried first only to add them to the trace; a failure here is
            ' logged by the inner handler and does not stop the close below.
            Try
                intLocalErrLine = 130
                Dim groupNum As Integer = 0
                intLocalErrLine = 140
                Dim chNumInGrp As Integer = 0
                intLocalErrLine = 150
                dy_iHandleReturn = DllDXgetGroupNumFile(dy_iHandle, groupNum, chNumInGrp)
                intLocalErrLine = 160
                dy_sbErrorInfo.Append("groupNum: " & CStr(groupNum)).AppendLine()
                intLocalErrLine = 170
                dy_sbErrorInfo.Append("chNumInGrp: " & CStr(chNumInGrp)).AppendLine()
                intLocalErrLine = 180
            Catch ex As Exception
                intLocalErrLine = 190
                dy_sbErrorInfo.Append("Datei öffnen Error line: " & CStr(Err.Erl)).AppendLine()
                intLocalErrLine = 200
                dy_sbErrorInfo.Append(ex.ToString).AppendLine()
                intLocalErrLine = 210
                clsLog.Eventlog(dy_sbErrorInfo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
                intLocalErrLine = 220
            End Try
            ' Handles of 0 or less skip the close call, and the function then returns the value
            ' the group query stored in dy_iHandleReturn.
            If dy_iHandle > 0 Then
                intLocalErrLine = 80
                dy_iHandleReturn = DllDXcloseReadFile(dy_iHandle)
                intLocalErrLine = 90
                dy_sbErrorInfo.Append("dy_iHandle: " & CStr(dy_iHandle)).AppendLine()
                intLocalErrLine = 100
                dy_sbErrorInfo.Append("dy_iHandleReturn: " & CStr(dy_iHandleReturn)).AppendLine()
                intLocalErrLine = 110
            End If
            intLocalErrLine = 120
            intLocalErrLine = 230
            DXcloseReadFile = dy_iHandleReturn

        Catch ex As Exception
            intLocalErrLine = 250
            dy_sbErrorInfo.Append("Error line: " & CStr(Err.Erl)).AppendLine()
            intLocalErrLine = 260
            dy_sbErrorInfo.Append(ex.ToString).AppendLine()
            intLocalErrLine = 270
            clsLog.Eventlog(dy_sbErrorInfo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            DXcloseReadFile = DllDX_FILE_ERROR
        End Try
    End Function

    ''' <summary>
    ''' Fills one entry per group index from 0 to groupNum - 1 with the group name, its
    ''' channel count and a comma-separated list of channel numbers. The three ByRef arrays are
    ''' resized with ReDim Preserve at each step and end with groupNum elements.
    ''' </summary>
    Friend Sub DXGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)

        Dim handle As Integer
        Dim intLocalErrLine As Integer = 20
        intLocalErrLine = 10

        Try
            intLocalErrLine = 30

            Dim dy_iChannelNo As Short
            Dim dy_sChannelName As String

            Dim dy_iChannelType As Integer
            Dim dy_iChannelDataType As Integer

            intLocalErrLine = 40
            intLocalErrLine = 50
            Dim deciPos As Integer
            intLocalErrLine = 60
            intLocalErrLine = 70
            intLocalErrLine = 80
            intLocalErrLine = 90
            ' These channel buffers are created once and reused for every slot of every group, so
            ' each library call writes over the previous channel's text.
            Dim sChId As New FixedLengthString(DllDX_FILE_CHID_BUF_NUM)
            intLocalErrLine = 100
            Dim sTag As New FixedLengthString(DllDX_FILE_TAG_BUF_NUM)
            intLocalErrLine = 110
            Dim sUnit As New FixedLengthString(DllDX_FILE_UNIT_BUF_NUM)
            intLocalErrLine = 120
            Dim sTagID As New FixedLengthString(DllDX_FILE_TAGID_BUF_NUM)
            intLocalErrLine = 130

            intLocalErrLine = 140
            ' lhandle is a Long copied into the Integer handle; 0 means this Sub opens sFileName
            ' itself and must also close it, which both the normal end and the handler do.
            handle = lhandle
            intLocalErrLine = 150
            If lhandle = 0 Then
                Call DllDXopenReadFile(sFileName, handle)
            End If
            intLocalErrLine = 160
            'Groups
            Dim groupNum As Integer
            Dim chNumInGrp As Integer
            ' The group count read here bounds the outer loop; a file reporting 0 groups leaves
            ' the three arrays as the caller passed them.
            Call DllDXgetGroupNumFile(handle, groupNum, chNumInGrp)

            'Group
            Dim dy_iGroupChannels As Integer
            Dim chNo As Integer

            intLocalErrLine = 170

            intLocalErrLine = 180
            Dim GroupName As New FixedLengthString(DllDX_FILE_GRPNAME_BUF_NUM)

            intLocalErrLine = 190
            intLocalErrLine = 200
            Dim show As Integer
            intLocalErrLine = 210
            Dim min As Double
            intLocalErrLine = 220
            Dim max As Double
            intLocalErrLine = 230
            Dim minPos As Integer
            intLocalErrLine = 240
            Dim maxPos As Integer
            intLocalErrLine = 250
            Dim tripASw As Integer
            intLocalErrLine = 260
            Dim tripBSw As Integer
            intLocalErrLine = 270
            Dim tripA As Double
            intLocalErrLine = 280
            Dim tripB As Double
            intLocalErrLine = 290
            Dim Color As Integer
            intLocalErrLine = 300
            Dim yaxisShow As Integer
            intLocalErrLine = 310
            Dim yAxis As Integer
            intLocalErrLine = 320
            intLocalErrLine = 330
            intLocalErrLine = 340
            intLocalErrLine = 350
            For iGroup As Integer = 0 To groupNum - 1
                intLocalErrLine = 360
                ' The group's name and channel count are read before the arrays grow, so a failure
                ' in this call leaves the arrays one slot short of iGroup.
                Call DllDXgetGroupInfoFile(handle, iGroup, GroupName.Value, dy_iGroupChannels)
                intLocalErrLine = 370
                ' ReDim Preserve grows each array to iGroup + 1 slots, keeping earlier entries; a
                ' new slot of arGroupChannel starts as Nothing, which &= below treats as empty
                ' text, but a slot the caller already filled keeps its text and gets the numbers
                ' appended.
                ReDim Preserve arGroupName(iGroup)
                intLocalErrLine = 380
                ReDim Preserve arGroupChannelCount(iGroup)
                intLocalErrLine = 390
                ReDim Preserve arGroupChannel(iGroup)
                intLocalErrLine = 400
                arGroupName(iGroup) = Trim(GroupName.Value)
                intLocalErrLine = 410
                arGroupChannelCount(iGroup) = dy_iGroupChannels

                intLocalErrLine = 420
                ' Each group is probed at ten fixed slots, 0 to 9, whatever dy_iGroupChannels
                ' holds; only slots whose channel index comes back at 0 or above add a number.
                For iChannel As Integer = 0 To 9

                    intLocalErrLine = 430
                    intLocalErrLine = 440
                    Call DllDXgetGroupChInfoFile(handle, iGroup, iChannel, chNo, show, min, max, minPos, maxPos, tripASw, tripBSw, tripA, tripB, Color, yaxisShow, yAxis)
                    intLocalErrLine = 450
                    ' chNo is the zero-based index of a channel in the file, used to read that
                    ' channel's ID text.
                    If chNo >= 0 Then

                        intLocalErrLine = 460
                        intLocalErrLine = 470
                        Call DllDXgetChDataInfoFile(handle, chNo, dy_iChannelType, dy_iChannelDataType, sChId.Value, sTag.Value, sTagID.Value, sUnit.Value, deciPos)

                        intLocalErrLine = 480
                        ' The ID is first filtered to printable characters; the next step keeps
                        ' digits only, so an ID such as 'A012' gives '012' and channel number 12,
                        ' while an ID without digits gives Val of '' and so 0.
                        dy_sChannelName = fkt_StrFilter(sChId.Value, cNumbers & cLetters & cSigns, True)

                        intLocalErrLine = 490
                        dy_iChannelNo = Val(fkt_StrFilter(dy_sChannelName, cNumbers, True))

                        intLocalErrLine = 500
                        ' Appends the number and a comma, so a group with channels 1, 2 and 5 ends
                        ' as '1,2,5,' with a trailing comma that readers of arGroupChannel must
                        ' split around.
                        arGroupChannel(iGroup) &= dy_iChannelNo & ","

                        intLocalErrLine = 510
                    End If
                    intLocalErrLine = 520
                Next
                intLocalErrLine = 530
            Next
            intLocalErrLine = 540
            ' Only a handle opened by this Sub is closed; a handle passed in stays open for the
            ' caller.
            If lhandle = 0 Then
                Call DXcloseReadFile(handle)
            End If
            intLocalErrLine = 550
        Catch ex As Exception
            If lhandle = 0 Then
                Call DXcloseReadFile(handle)
            End If
            intLocalErrLine = 560
            dy_sErrorMessage = "Error line: " & CStr(Err.Erl)
            intLocalErrLine = 570
            clsLog.Eventlog("AdvRptExcelV2.DllDXADVFileAccess.DXADVGetGroupInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            intLocalErrLine = 580
        End Try
    End Sub

    ''' <summary>
    ''' Fills every ByRef output with the header data of one file: channel counts, start, end and
    ''' trigger times, sample rate, start and stop reasons, group names, alarm, event and block
    ''' counts and batch fields. It calls DllDXgetFileCnctInfoHandle, DllDXgetInfoFile,
    ''' DllDXgetInfo2File and DllDXgetGroupNumFile in that order on one handle and then derives the
    ''' strings. On an exception, outputs already set keep their values and the rest stay as passed.
    ''' </summary>
    Friend Sub DXGetInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String,
                         ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer,
                         ByRef lMathChannelCount As Integer, ByRef lExtChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sStartTime As String,
                         ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String,
                         ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer,
                         ByRef sStartUser As String, ByRef sStopUser As String, ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef sStartingCond As String,
                         ByRef sDividingCond As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String,
                         ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer,
                         ByRef lAlarmLevels As Integer, ByRef lBatchFlag As Integer, ByRef sBatchApplication As String, ByRef sBatchSupervisor As String,
                         ByRef sBatchManager As String, ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchCommentUser As String,
                         ByRef sBatchCommentTime As String, ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String,
                         Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "")

        Dim handle As Integer
        Dim intLocalErrLine As Integer = 20
        intLocalErrLine = 10

        Try
            intLocalErrLine = 30
            intLocalErrLine = 40
            intLocalErrLine = 50
            intLocalErrLine = 60
            intLocalErrLine = 70
            intLocalErrLine = 80
            intLocalErrLine = 90
            intLocalErrLine = 100
            intLocalErrLine = 110
            intLocalErrLine = 120
            intLocalErrLine = 130

            'Groups
            Dim groupNum As Integer
            Dim chNumInGrp As Integer
            Dim groupChannelNum As Integer
            ' *****************************************************
            intLocalErrLine = 140
            intLocalErrLine = 150
            ' The device name buffer is filled by the header call below and filtered into
            ' sDeviceType.
            Dim tHardName As New FixedLengthString(DllDX_FILE_HARDNAME_BUF_NUM)
            Dim crcStatus As Integer

            Dim blockNum As Integer
            Dim rate As Integer
            Dim rate125ms As Integer
            Dim triggerNo As Integer
            Dim triggerTime As Integer
            Dim trigTime125ms As Integer
            Dim alarmON As Integer
            Dim alarmLevels As Integer
            Dim eventNum As Integer
            Dim alarmNum As Integer

            handle = lhandle
            If lhandle = 0 Then
                Call DllDXopenReadFile(sFileName, handle)
            End If
            intLocalErrLine = 170
            intLocalErrLine = 180
            intLocalErrLine = 190
            intLocalErrLine = 200
            intLocalErrLine = 210
            intLocalErrLine = 220
            intLocalErrLine = 230
            intLocalErrLine = 240
            intLocalErrLine = 250
            intLocalErrLine = 260
            intLocalErrLine = 270

            Dim fileType As Short
            Dim lastNoBefore As Integer
            Dim lastNoAfter As Integer
            Dim lastNoLocal As Integer
            Dim convertDone As Integer
            Dim startFlag As Integer
            Dim stopFlag As Integer
            Dim batchNo As Integer
            Dim tBtCmmntTime As Integer
            Dim tBtCmmntTime125ms As Integer
            Dim tagEnabled As Integer
            Dim logDigit As Integer
            Dim circleTime As Integer
            Dim circleMilSec As Integer
            Dim startFactor As Integer
            Dim endFactor As Integer
            Dim timeAdjust As Integer
            Dim fileId As Byte
            Dim startDataNo As Integer
            Dim endDataNo As Integer
            Dim startDataTime As Integer
            Dim start125ms As Integer
            Dim endDataTime As Integer
            Dim end125ms As Integer
            Dim tiTimeStr As String
            Dim tiDateStr As String

            Dim dystartDataTime_Time As DateTime

            ' Start and end times come from the connection info, not from the header call, and
            ' both go through the same conversion with the timeAdjust read here.
            Call DllDXgetFileCnctInfoHandle(handle, fileId, startDataNo, endDataNo, startDataTime, start125ms, endDataTime, end125ms, timeAdjust, startFactor, endFactor)
            intLocalErrLine = 280
            intLocalErrLine = 290
            intLocalErrLine = 300
            intLocalErrLine = 310
            intLocalErrLine = 320
            intLocalErrLine = 330

            Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(startDataTime, start125ms, dystartDataTime_Time, 0, timeAdjust, tiDateStr, tiTimeStr, sStartTimeEasy, sStartTime, "", 0)
            intLocalErrLine = 380

            Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(endDataTime, end125ms, dystartDataTime_Time, 0, timeAdjust, tiDateStr, tiTimeStr, sEndTimeEasy, sEndTime, "", 0)
            intLocalErrLine = 430

            ' The channel counts, valid data count and extended channel count are written straight
            ' into the caller's variables by this call.
            Call DllDXgetInfoFile(handle, lMeasChannelCount, lMathChannelCount, lValidDataCount, blockNum, rate, rate125ms, triggerNo, triggerTime, trigTime125ms, alarmON, alarmLevels, eventNum, tHardName.Value, crcStatus, alarmNum, lExtChannelCount)
            intLocalErrLine = 440
            ' A negative extended-channel count is clamped to 0, so callers can add it to the
            ' other channel counts without lowering the total.
            lExtChannelCount = IIf(lExtChannelCount >= 0, lExtChannelCount, 0)
            intLocalErrLine = 450

            ' The serial number buffer is sized with a literal 16 rather than one of the buffer
            ' constants.
            Dim tSerialNo As New FixedLengthString(16)

            intLocalErrLine = 460
            intLocalErrLine = 470
            intLocalErrLine = 480
            intLocalErrLine = 490
            intLocalErrLine = 500
            Dim sComment32 As New FixedLengthString(DllDX_FILE_COMMENT_NUM)
            intLocalErrLine = 510
            intLocalErrLine = 520
            Dim tStartUser As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 530
            Dim tStopUser As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 540
            Dim tBatchApplication As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 550
            Dim tBatchSupervisor As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 560
            Dim tBatchManager As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 570
            Dim tBatchName As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 580
            Dim tBtCmmntUser As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 590
            Dim tBtComment1 As New FixedLengthString(DllDX_FILE_COMMENT_NUM)
            intLocalErrLine = 600
            Dim tBtComment2 As New FixedLengthString(DllDX_FILE_COMMENT_NUM)
            intLocalErrLine = 610
            Dim tBtComment3 As New FixedLengthString(DllDX_FILE_COMMENT_NUM)
            intLocalErrLine = 620
            intLocalErrLine = 630
            intLocalErrLine = 640
            intLocalErrLine = 650
            intLocalErrLine = 660
            intLocalErrLine = 670
            intLocalErrLine = 680
            intLocalErrLine = 690
            intLocalErrLine = 700
            tBtComment1.Value = ""
            intLocalErrLine = 710
            tBtComment2.Value = ""
            intLocalErrLine = 720
            tBtComment3.Value = ""
            intLocalErrLine = 730

            ' timeAdjust, startFactor and endFactor are passed again to this second call, so the
            ' values used below are the ones left after it.
            Call DllDXgetInfo2File(handle, fileType, tSerialNo.Value, lastNoBefore, lastNoAfter, lastNoLocal, convertDone, sComment32.Value, timeAdjust, startFactor, endFactor, lUserInfo, startFlag, tStartUser.Value, stopFlag, tStopUser.Value, lBatchFlag, tBatchApplication.Value, tBatchSupervisor.Value, tBatchManager.Value, tBatchName.Value, batchNo, tBtCmmntUser.Value, tBtCmmntTime, tBtCmmntTime125ms, tBtComment1.Value, tBtComment2.Value, tBtComment3.Value, tagEnabled, logDigit, circleTime, circleMilSec)

            intLocalErrLine = 740
            Call DllDXgetGroupNumFile(handle, groupNum, chNumInGrp)
            intLocalErrLine = 750
            lCRCStatus = crcStatus
            Dim bEventfile As Boolean = False
            intLocalErrLine = 760
            ' The type label is looked up by file name, not by the handle, so it describes the
            ' file at sFileName even when the caller passed a handle.
            sFileType = DXgetTypeFile(sFileName, bEventfile)
            intLocalErrLine = 770
            ' Device type and file message are filtered but not trimmed, so padding spaces let
            ' through by cSigns remain; the serial number is trimmed as well.
            sDeviceType = fkt_StrFilter(tHardName.Value, cNumbers & cLetters & cSigns, True)

            intLocalErrLine = 780
            sSerialNo = Trim(fkt_StrFilter(tSerialNo.Value, cNumbers & cLetters & cSigns, True))

            intLocalErrLine = 790
            sFileMessage = fkt_StrFilter(sComment32.Value, cNumbers & cLetters & cSigns, True)

            intLocalErrLine = 800
            ' Builds the sample interval from whole seconds and the 125 ms count: rate 1 and
            ' rate125ms 4 give '1', the separator, '500' and ' sec', so '1.500 sec' when
            ' gl_sDecSeparator is '.'; rate125ms 0 gives '1.0 sec'.
            sSampleRate = Trim(Str(rate)) & gl_sDecSeparator & Trim(Str(rate125ms * 125)) & " sec"

            intLocalErrLine = 810
            ' Any non-zero time adjustment value reads as 'YES'; only 0 reads 'None'.
            sTimeCorrect = IIf(timeAdjust = 0, "None", "YES")

            intLocalErrLine = 820
            lTriggerNo = triggerNo

            intLocalErrLine = 830
            Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(triggerTime, trigTime125ms, dystartDataTime_Time, 0, timeAdjust, sTriggerDate, "", sTriggerTime, sTriggerDateTime, "", 0)

            intLocalErrLine = 870
            ' Start and stop user names are filtered but not trimmed.
            sStartUser = fkt_StrFilter(tStartUser.Value, cNumbers & cLetters & cSigns, True)
            intLocalErrLine = 880
            sStopUser = fkt_StrFilter(tStopUser.Value, cNumbers & cLetters & cSigns, True)

            intLocalErrLine = 890
            Dim sStartFlg As String = ""
            intLocalErrLine = 900
            Dim sStopFlg As String = ""
            intLocalErrLine = 910
            Dim sStartFac As String = ""
            intLocalErrLine = 920
            Dim sEndFac As String = ""
            intLocalErrLine = 930
            ' GetStartStopReason maps the raw flags and factors to labels; the stop label also
            ' depends on endFactor when the stop flag is 0.
            Call GetStartStopReason(startFlag, stopFlag, startFactor, endFactor, sStartFlg, sStopFlg, sStartFac, sEndFac)
            intLocalErrLine = 940
            sStartedBy = sStartFlg
            intLocalErrLine = 950
            sStoppedBy = sStopFlg
            intLocalErrLine = 960
            sStartingCond = sStartFac
            intLocalErrLine = 970
            sDividingCond = sEndFac

            intLocalErrLine = 980
            lGroupNum = groupNum

            intLocalErrLine = 990
            lChInGrpNum = chNumInGrp

            intLocalErrLine = 1000
            sGroupName = ""

            intLocalErrLine = 1010
            ' Calls the Function overload of DXGetGroupInfo (handle, index, ByRef count), which
            ' returns the trimmed name of one group and never opens or closes the file;
            ' groupChannelNum is overwritten on each call.
            sGroupName = DXGetGroupInfo(handle, 0, groupChannelNum)

            intLocalErrLine = 1020
            intLocalErrLine = 1030
            Dim iCh As Integer
            ' Later groups are appended in brackets with a space on each side, so groups A, B and
            ' C give 'A [B]  [C] ', with two spaces between bracket pairs and one at the end; with
            ' groupNum of 0 or 1 only group 0 is read.
            For iCh = 1 To groupNum - 1

                intLocalErrLine = 1040
                sGroupName = sGroupName & " [" & DXGetGroupInfo(handle, iCh, groupChannelNum) & "] "

                intLocalErrLine = 1050
            Next iCh

            intLocalErrLine = 1060
            lBlockNum = blockNum

            intLocalErrLine = 1070
            lAlarmNum = alarmNum

            intLocalErrLine = 1080
            lAlarmON = alarmON

            intLocalErrLine = 1090
            lAlarmLevels = alarmLevels

            intLocalErrLine = 1100
            lEventNum = eventNum

            intLocalErrLine = 1110
            sBatchApplication = fkt_StrFilter(tBatchApplication.Value, cNumbers & cLetters & cSigns, True)
            intLocalErrLine = 1120
            sBatchSupervisor = fkt_StrFilter(tBatchSupervisor.Value, cNumbers & cLetters & cSigns, True)
            intLocalErrLine = 1130
            sBatchManager = fkt_StrFilter(tBatchManager.Value, cNumbers & cLetters & cSigns, True)
            intLocalErrLine = 1140
            sBatchName = fkt_StrFilter(tBatchName.Value, cNumbers & cLetters & cSigns, True)
            lBatchNo = batchNo
            intLocalErrLine = 1150
            sBatchCommentUser = fkt_StrFilter(tBtCmmntUser.Value, cNumbers & cLetters & cSigns, True)
            intLocalErrLine = 1160
            ' DisplayTime formats the batch comment time into sBatchCommentTime and its returned
            ' number is discarded; a time string it can't parse raises an exception that ends in
            ' this method's handler.
            Call DisplayTime(tBtCmmntTime, tBtCmmntTime125ms, sBatchCommentTime, "", "", "", "")
            intLocalErrLine = 1170
            sBatchComment1 = ""
            intLocalErrLine = 1180
            sBatchComment2 = ""
            intLocalErrLine = 1190
            sBatchComment3 = ""
            intLocalErrLine = 1200
            ' Each batch comment is filtered to the allowed characters and trimmed of the padding
            ' spaces that cSigns lets through.
            sBatchComment1 = Trim(fkt_StrFilter(tBtComment1.Value, cNumbers & cLetters & cSigns, True))
            intLocalErrLine = 1210
            sBatchComment2 = Trim(fkt_StrFilter(tBtComment2.Value, cNumbers & cLetters & cSigns, True))
            intLocalErrLine = 1220
            sBatchComment3 = Trim(fkt_StrFilter(tBtComment3.Value, cNumbers & cLetters & cSigns, True))
            intLocalErrLine = 1230

            ' Closed only when opened here; fkt_ReadDXFileInfo passes its own handle and closes it
            ' itself afterwards.
            If lhandle = 0 Then
                Call DXcloseReadFile(handle)
            End If
            intLocalErrLine = 1240

        Catch ex As Exception
            If lhandle = 0 Then
                Call DXcloseReadFile(handle)
            End If
            intLocalErrLine = 1250
            dy_sErrorMessage = "Error line: " & CStr(Err.Erl)
            intLocalErrLine = 1260
            clsLog.Eventlog("AdvRptExcelV2.DllDXFileAccess.DXGetInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            intLocalErrLine = 1270
        End Try

    End Sub

    ''' <summary>
    ''' Returns a text label for the file kind reported by DllDXgetTypeFile and sets bEventfile to
    ''' False only for the two display file kinds; every other code, including unknown ones, sets it
    ''' True. On an exception the label is '' and bEventfile keeps the value it had on entry.
    ''' </summary>
    Friend Function DXgetTypeFile(ByRef sFileName As String, ByRef bEventfile As Boolean) As String
        Dim intLocalErrLine As Integer = 10

        Dim iRet As Integer

        intLocalErrLine = 20
        Try
            intLocalErrLine = 30
            intLocalErrLine = 40
            iRet = DllDXgetTypeFile(sFileName)
            intLocalErrLine = 50
            Select Case iRet
                Case DllDX_FILE_DARWIN16
                    DXgetTypeFile = "DARWIN16 file"
                    bEventfile = True
                    intLocalErrLine = 60
                Case DllDX_FILE_DARWIN32
                    DXgetTypeFile = "DARWIN32 file"
                    bEventfile = True
                    intLocalErrLine = 70
                Case DllDX_FILE_DAQ32_R2
                    DXgetTypeFile = "DAQ32 R2 file"
                    bEventfile = True
                    intLocalErrLine = 80
                Case DllDX_FILE_YOKOGAWA_DARWIN
                    DXgetTypeFile = "YOKOGAWA DARWIN file"
                    bEventfile = True
                    intLocalErrLine = 90
                Case DllDX_FILE_EVENT_DX
                    DXgetTypeFile = "Event file"
                    bEventfile = True
                    intLocalErrLine = 100
                Case DllDX_FILE_DISPLAY_DX
                    DXgetTypeFile = "Display File"
                    bEventfile = False
                    intLocalErrLine = 110
                Case DllDX_FILE_EVENT_DX_EXTCH
                    DXgetTypeFile = "Event file extended"
                    bEventfile = True
                    intLocalErrLine = 120
                Case DllDX_FILE_DISPLAY_DX_EXTCH
                    DXgetTypeFile = "Display file extended"
                    bEventfile = False
                    intLocalErrLine = 130
                Case Else
                    DXgetTypeFile = "NOT YOKOGAWA FILE"
                    bEventfile = True
                    intLocalErrLine = 140
            End Select
            intLocalErrLine = 150
        Catch ex As Exception
            intLocalErrLine = 160
            dy_sErrorMessage = "Error line: " & CStr(Err.Erl)
            intLocalErrLine = 170
            clsLog.Eventlog("AdvRptExcelV2.DllDXFileAccess.DXgetTypeFile", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            intLocalErrLine = 180
            DXgetTypeFile = ""
            intLocalErrLine = 190
        End Try
        intLocalErrLine = 200

    End Function

    ''' <summary>
    ''' Turns a recorder time (seconds plus a 125 ms count) into date and time strings through
    ''' DllDXtoDateTime, then parses the combined string back into a Date and returns what
    ''' cls_convert.DateTimeToUnixTimestamp gives for it. All string outputs are optional ByRef
    ''' arguments, so callers pass '' for the ones they don't need.
    ''' </summary>
    Friend Function DisplayTime(ByVal timeSec As Integer, ByVal time125ms As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "", Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "") As Integer
        Dim timeHour As Integer
        Dim timeMin As Integer
        Dim timeSecond As Integer
        Dim iDay As Integer
        Dim iMonth As Integer
        Dim iYear As Integer

        DllDXtoDateTime(timeSec, iYear, iMonth, iDay, timeHour, timeMin, timeSecond)

        ' String.Format receives the assembled text as its format string, which has no
        ' placeholders, so the text comes back unchanged and 'Short Date' is never applied: 7 May
        ' 2023 gives '2023/5/7' without zero padding.
        sDate = String.Format(CStr(iYear) & "/" & CStr(iMonth) & "/" & CStr(iDay), "Short Date")
        ' The same holds here: count 4 gives '500' and count 0 gives '0', not '000'.
        sTimeMsec = String.Format(CStr(time125ms * 125), "000")

        ' Hours, minutes and seconds are unpadded as well, so 08:05:03 becomes '8:5:3', and with
        ' count 4 sTime becomes '8:5:3.500'.
        sTimeEasy = String.Format(CStr(timeHour) & ":" & CStr(timeMin) & ":" & CStr(timeSecond), "Long Time")
        sTime = sTimeEasy & "." & sTimeMsec

        sDateTime = sDate & " " & sTime

        Dim dtStartDate As Date
        ' Convert.ToDateTime parses with the current culture; text it can't read raises
        ' FormatException, which this function does not catch, so it reaches the caller's handler.
        dtStartDate = Convert.ToDateTime(sDateTime)

        DisplayTime = cls_convert.DateTimeToUnixTimestamp(dtStartDate)

    End Function

    ''' <summary>
    ''' Filters sText against the character list Chars. With PassThru True it keeps only the
    ''' characters found in Chars, in their order; with False it replaces each character listed in
    ''' Chars with a space. On an exception it logs the input and returns ''.
    ''' </summary>
    Friend Function fkt_StrFilter(ByVal sText As String, ByVal Chars As String, Optional ByVal PassThru As Boolean = False) As String

        Dim sbErrorInfo As StringBuilder

        Dim Start As Integer
        Dim dy_intLocalErrLine As Integer = 10

        sbErrorInfo = New StringBuilder
        dy_intLocalErrLine = 20
        sbErrorInfo.Append("DllDXFileAccess.fkt_StrFilter").AppendLine()
        dy_intLocalErrLine = 30
        sbErrorInfo.Append(sText).AppendLine()

        dy_intLocalErrLine = 60
        fkt_StrFilter = ""
        dy_intLocalErrLine = 40
        Try
            dy_intLocalErrLine = 50

            dy_intLocalErrLine = 70
            fkt_StrFilter = ""
            dy_intLocalErrLine = 80

            If PassThru Then

                dy_intLocalErrLine = 90
                ' For example 'Ch 01' followed by a null character, filtered with cNumbers,
                ' cLetters and cSigns, gives 'Ch 01': the null is dropped and the space kept.
                For Start = 1 To Len(sText)
                    dy_intLocalErrLine = 100
                    ' InStr returns 0 when the character is absent from Chars; an empty sText
                    ' skips the loop and returns ''.
                    If InStr(1, Chars, Mid(sText, Start, 1)) <> 0 Then
                        dy_intLocalErrLine = 110
                        fkt_StrFilter &= Mid(sText, Start, 1)
                        dy_intLocalErrLine = 120

                        dy_intLocalErrLine = 130
                    End If
                    dy_intLocalErrLine = 140
                Next
                dy_intLocalErrLine = 150
            Else
                dy_intLocalErrLine = 160
                ' The backslash before Chars escapes its first character inside the regex class;
                ' each matched character becomes one space, so the text keeps its length.
                fkt_StrFilter = Regex.Replace(sText, "[\" & Chars & "]", " ")
                dy_intLocalErrLine = 170
            End If
            dy_intLocalErrLine = 180
        Catch ex As Exception
            dy_intLocalErrLine = 190
            sbErrorInfo.Append("Error line: " & CStr(Err.Erl)).AppendLine()
            dy_intLocalErrLine = 200
            sbErrorInfo.Append(ex.ToString).AppendLine()
            dy_intLocalErrLine = 210
            clsLog.Eventlog(sbErrorInfo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            fkt_StrFilter = ""
            dy_intLocalErrLine = 220
        End Try
        dy_intLocalErrLine = 230

    End Function

    ''' <summary>
    ''' Shortens the leading zeros of a number string that contains gl_sDecSeparator, keeping a
    ''' leading minus; the result starts one position before the first non-zero digit it finds. An
    ''' empty string gives '0', and text without a separator and without a leading minus comes back
    ''' unchanged. DXGetMeasData uses it after padding values with twenty zeros.
    ''' </summary>
    Friend Function fkt_TrimNull(ByRef sValue As String) As String

        Dim sTrimedValue As String
        Dim i As Short
        Dim j As Short
        Dim iMax As Short
        Dim [cchar] As String

        If sValue.Length = 0 Then
            fkt_TrimNull = "0"
            Exit Function
        End If

        ' A leading minus is kept aside here; the loop below starts at the second character, so
        ' the minus itself is never tested as a digit.
        sTrimedValue = IIf(Left$(sValue, 1) = "-", "-", "")
        iMax = Len(sValue)
        ' i is the 1-based position of the separator; the loop tests 0-based positions 1 to i - 2
        ' and so never reaches the digit just before the separator.
        i = InStr(1, sValue, gl_sDecSeparator)

        ' Examples: '0012.34' has the separator at 5, the loop stops at j = 2 on '1', and Right(7
        ' - 2 + 1) gives '012.34'; '0000.05' runs through all zeros, ends with j = 4 and gives
        ' '0.05'.
        For j = 1 To i - 2
            [cchar] = sValue.Substring(j, 1)

            If [cchar] <> "0" And [cchar] <> "-" Then Exit For
        Next

        fkt_TrimNull = sTrimedValue & Right$(sValue, iMax - j + 1)

    End Function

    ''' <summary>
    ''' Reads the name and channel count of one group through an open handle and returns the name
    ''' trimmed; it never opens or closes the file. If the library call throws, the error is logged
    ''' and the trimmed contents of the name buffer are still returned.
    ''' </summary>
    Friend Function DXGetGroupInfo(ByVal handle As Integer, ByVal groupIndex As Integer, ByRef lGroupChannelNum As Integer) As String
        Dim groupChannelNum As Integer

        Dim intLocalErrLine As Integer = 10
        Dim GroupName As New FixedLengthString(DllDX_FILE_GRPNAME_BUF_NUM)
        intLocalErrLine = 20
        intLocalErrLine = 30
        Try
            intLocalErrLine = 40
            Call DllDXgetGroupInfoFile(handle, groupIndex, GroupName.Value, groupChannelNum)
            intLocalErrLine = 50
            lGroupChannelNum = groupChannelNum
            intLocalErrLine = 60

        Catch ex As Exception
            intLocalErrLine = 70
            dy_sErrorMessage = "Error line: " & CStr(Err.Erl)
            intLocalErrLine = 80
            clsLog.Eventlog("AdvRptExcelV2.DllDXFileAccess.DXGetGroupInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            intLocalErrLine = 90
        End Try
        intLocalErrLine = 100

        DXGetGroupInfo = GroupName.Value.Trim

    End Function

    ''' <summary>
    ''' Maps raw start and stop flags and start and end factors to display text. Unknown flags come
    ''' back as the number in brackets, e.g. flag 1 gives '[1]', and unknown factors between dashes,
    ''' e.g. 7 gives '-7-'; Str adds a leading space for non-negative numbers, which Trim removes.
    ''' </summary>
    Friend Sub GetStartStopReason(ByVal lStartFlg As Integer, ByVal lStopFlg As Integer, ByVal lStartFac As Integer, ByVal lEndFac As Integer, ByRef sStartFlg As String, ByRef sStopFlg As String, ByRef sStartFac As String, ByRef sEndFac As String)
        Dim intLocalErrLine As Integer = 10
        Try
            intLocalErrLine = 20
            'String to comment start
            Select Case lStartFlg
                Case -1
                    sStartFlg = "[None]"
                    intLocalErrLine = 30
                Case 0
                    sStartFlg = "[Key In]"
                    intLocalErrLine = 40
                Case 2
                    sStartFlg = "[Remote In]"
                    intLocalErrLine = 50
                Case 3
                    sStartFlg = "[Comm. In]"
                    intLocalErrLine = 60
                Case Else
                    sStartFlg = "[" & Trim(Str(lStartFlg)) & "]"
                    intLocalErrLine = 70
            End Select

            intLocalErrLine = 80
            Select Case lStopFlg
                Case -1
                    sStopFlg = "[None]"
                    intLocalErrLine = 90
                Case 0
                    intLocalErrLine = 100
                    ' For a stop flag of 0 the label comes from lEndFac, so the same end factor
                    ' drives both sStopFlg and sEndFac below.
                    Select Case lEndFac
                        Case 2
                            sStopFlg = "[Running]"
                            intLocalErrLine = 110
                        Case 3
                            sStopFlg = "[Data Count]"
                            intLocalErrLine = 120
                        Case Else
                            sStopFlg = "[Key In]"
                            intLocalErrLine = 130
                    End Select
                    intLocalErrLine = 140
                Case 2
                    sStopFlg = "[Remote In]"
                    intLocalErrLine = 150
                Case 3
                    sStopFlg = "[Comm. In]"
                    intLocalErrLine = 160
                Case Else
                    sStopFlg = "[" & Trim(Str(lStopFlg)) & "]"
                    intLocalErrLine = 170
            End Select

            intLocalErrLine = 180
            ' Start and end factors share the labels for codes 0 to 2 and differ only for 3, where
            ' the start reads 'Triggered Restart' and the end 'Data Count'.
            Select Case lStartFac
                Case 0
                    sStartFac = "Manual"
                    intLocalErrLine = 190
                Case 1
                    sStartFac = "Restart after Black Out"
                    intLocalErrLine = 200
                Case 2
                    sStartFac = "Auto"
                    intLocalErrLine = 210
                Case 3
                    sStartFac = "Triggered Restart"
                    intLocalErrLine = 220
                Case Else
                    sStartFac = "-" & Trim(Str(lStartFac)) & "-"
                    intLocalErrLine = 230
            End Select
            intLocalErrLine = 240
            Select Case lEndFac
                Case 0
                    sEndFac = "Manual"
                    intLocalErrLine = 250
                Case 1
                    sEndFac = "Restart after Black Out"
                    intLocalErrLine = 260
                Case 2
                    sEndFac = "Auto"
                    intLocalErrLine = 270
                Case 3
                    sEndFac = "Data Count"
                    intLocalErrLine = 280
                Case Else
                    sEndFac = "-" & Trim(Str(lEndFac)) & "-"
                    intLocalErrLine = 290
            End Select
            intLocalErrLine = 300
        Catch ex As Exception
            intLocalErrLine = 310
            dy_sErrorMessage = "Error line: " & CStr(Err.Erl)
            intLocalErrLine = 320
            clsLog.Eventlog("AdvRptExcelV2.DllDXFileAccess.GetStartStopReason", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            intLocalErrLine = 330
        End Try
    End Sub

    ''' <summary>
    ''' Resets the ti_ tag fields, fills those it can from the file header and returns every tag as
    ''' a {name, value} row of a two-column String array with 56 rows in fixed order. Only ti_B,
    ''' ti_C1 to ti_C3, ti_L to ti_LLLL, ti_F, the date and time tags, ti_S, ti_1 to ti_4 and ti_R
    ''' are set here; the others keep the empty value from sub_clearFormatTags. On an exception only
    ''' the ti_O and ti_B rows are returned.
    ''' </summary>
    Friend Function DXGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array

        Dim arTagValues(,) As String
        Dim handle As Integer

        Dim intLocalErrLine As Integer = 10
        intLocalErrLine = 20

        Try
            intLocalErrLine = 30
            intLocalErrLine = 40
            Dim sStartTime As String = ""
            intLocalErrLine = 50
            Dim sEndTime As String = ""
            intLocalErrLine = 60
            ' Clearing first means a tag not set below reads '' instead of a value left over from
            ' an earlier file.
            Call sub_clearFormatTags()
            intLocalErrLine = 80
            intLocalErrLine = 90
            intLocalErrLine = 100
            intLocalErrLine = 110
            intLocalErrLine = 120
            intLocalErrLine = 130
            intLocalErrLine = 140
            intLocalErrLine = 150
            intLocalErrLine = 160
            intLocalErrLine = 170
            intLocalErrLine = 180
            intLocalErrLine = 190
            intLocalErrLine = 200
            intLocalErrLine = 210
            intLocalErrLine = 220
            intLocalErrLine = 230
            intLocalErrLine = 240
            intLocalErrLine = 250
            intLocalErrLine = 260
            Dim tHardName As New FixedLengthString(DllDX_FILE_HARDNAME_BUF_NUM)

            Dim measChNum As Integer
            Dim mathChNum As Integer
            Dim validNum As Integer
            Dim blockNum As Integer
            Dim rate As Integer
            Dim rate125ms As Integer
            Dim triggerNo As Integer
            Dim triggerTime As Integer
            Dim trigTime125ms As Integer
            Dim alarmON As Integer
            Dim alarmLevels As Integer
            Dim eventNum As Integer
            Dim crcStatus As Integer
            Dim alarmNum As Integer
            Dim extChNum As Integer

            Dim fileId As Byte
            Dim startDataNo As Integer
            Dim endDataNo As Integer
            Dim startDataTime As Integer
            Dim start125ms As Integer
            Dim endDataTime As Integer
            Dim end125ms As Integer
            Dim timeAdjust As Integer
            Dim startFactor As Integer
            Dim stopFactor As Integer

            Dim fileType As Short
            Dim lastNoBefore As Integer
            Dim lastNoAfter As Integer
            Dim lastNoLocal As Integer
            Dim convertDone As Integer
            Dim userInfo As Integer
            Dim startFlag As Integer
            Dim stopFlag As Integer
            Dim batchFlag As Integer
            Dim batchNo As Integer
            Dim tBtCmmntTime As Integer
            Dim tBtCmmntTime125ms As Integer
            Dim tagEnabled As Integer
            Dim logDigit As Integer
            Dim circleTime As Integer
            Dim circleMilSec As Integer

            Dim groupChannelNum As Integer

            Dim tiYear As Integer
            Dim tiMonth As Integer
            Dim tiDay As Integer
            Dim tiHour As Integer
            Dim tiMin As Integer
            Dim tiSec As Integer

            handle = lhandle
            If lhandle = 0 Then
                Call DllDXopenReadFile(sFileName, handle)
            End If
            intLocalErrLine = 280
            intLocalErrLine = 290
            intLocalErrLine = 300
            intLocalErrLine = 310
            intLocalErrLine = 320
            intLocalErrLine = 330
            intLocalErrLine = 340
            intLocalErrLine = 350
            ' The connection info supplies the start time that the date and time tags are built
            ' from.
            Call DllDXgetFileCnctInfoHandle(handle, fileId, startDataNo, endDataNo, startDataTime, start125ms, endDataTime, end125ms, timeAdjust, startFactor, stopFactor)
            intLocalErrLine = 360
            ' The start time in seconds is kept aside for the calendar split further down.
            Dim dyStartTimeInSec As Integer = startDataTime
            intLocalErrLine = 370
            ' DisplayTime also parses its result, so a start or end time it can't parse ends this
            ' method in the handler with the two-row result.
            Call DisplayTime(startDataTime, start125ms, sStartTime, "", "", "", "")
            intLocalErrLine = 380
            Call DisplayTime(endDataTime, end125ms, sEndTime, "", "", "", "")
            intLocalErrLine = 390
            ' The header call fills tHardName, which becomes ti_R.
            Call DllDXgetInfoFile(handle, measChNum, mathChNum, validNum, blockNum, rate, rate125ms, triggerNo, triggerTime, trigTime125ms, alarmON, alarmLevels, eventNum, tHardName.Value, crcStatus, alarmNum, extChNum)
            intLocalErrLine = 400
            Dim tSerialNo As New FixedLengthString(16)
            intLocalErrLine = 410
            intLocalErrLine = 420
            intLocalErrLine = 430
            intLocalErrLine = 440
            intLocalErrLine = 450
            intLocalErrLine = 460
            Dim sComment32 As New FixedLengthString(DllDX_FILE_COMMENT_NUM)
            intLocalErrLine = 470
            intLocalErrLine = 480
            intLocalErrLine = 490
            Dim tStartUser As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 500
            Dim tStopUser As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 510
            Dim tBatchApplication As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 520
            Dim tBatchSupervisor As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 530
            Dim tBatchManager As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 540
            Dim tBatchName As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 550
            Dim tBtCmmntUser As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 560
            Dim tBtComment1 As New FixedLengthString(DllDX_FILE_COMMENT_NUM)
            intLocalErrLine = 570
            Dim tBtComment2 As New FixedLengthString(DllDX_FILE_COMMENT_NUM)
            intLocalErrLine = 580
            Dim tBtComment3 As New FixedLengthString(DllDX_FILE_COMMENT_NUM)
            intLocalErrLine = 590
            intLocalErrLine = 600
            intLocalErrLine = 610
            intLocalErrLine = 620
            intLocalErrLine = 630
            intLocalErrLine = 640
            intLocalErrLine = 650
            ' The second header call supplies the comment, serial number, batch flag, batch name,
            ' batch number and batch comments used for the tags.
            Call DllDXgetInfo2File(handle, fileType, tSerialNo.Value, lastNoBefore, lastNoAfter, lastNoLocal, convertDone, sComment32.Value, timeAdjust, startFactor, stopFactor, userInfo, startFlag, tStartUser.Value, stopFlag, tStopUser.Value, batchFlag, tBatchApplication.Value, tBatchSupervisor.Value, tBatchManager.Value, tBatchName.Value, batchNo, tBtCmmntUser.Value, tBtCmmntTime, tBtCmmntTime125ms, tBtComment1.Value, tBtComment2.Value, tBtComment3.Value, tagEnabled, logDigit, circleTime, circleMilSec)
            intLocalErrLine = 660
            ' ti_F and ti_S use cNumbersSigns instead of cSigns, so spaces are dropped from inside
            ' the text as well: a serial ' AB 12 ' becomes 'AB12'.
            ti_F = Trim(fkt_StrFilter(sComment32.Value, cNumbers & cLetters & cNumbersSigns, True))
            intLocalErrLine = 670
            ti_S = Trim(fkt_StrFilter(tSerialNo.Value, cNumbers & cLetters & cNumbersSigns, True))
            intLocalErrLine = 680
            ' Only the first four group names reach ti_1 to ti_4, and the library is asked for
            ' indexes 0 to 3 whatever the file's group count is.
            ti_1 = DXGetGroupInfo(handle, 0, groupChannelNum)
            intLocalErrLine = 690
            ti_2 = DXGetGroupInfo(handle, 1, groupChannelNum)
            intLocalErrLine = 700
            ti_3 = DXGetGroupInfo(handle, 2, groupChannelNum)
            intLocalErrLine = 710
            ti_4 = DXGetGroupInfo(handle, 3, groupChannelNum)
            intLocalErrLine = 720
            ti_R = fkt_StrFilter(tHardName.Value, cNumbers & cLetters & cSigns, True)
            intLocalErrLine = 730
            intLocalErrLine = 740
            intLocalErrLine = 750
            intLocalErrLine = 760
            intLocalErrLine = 770
            intLocalErrLine = 780
            intLocalErrLine = 790
            ' The start time is split into calendar parts directly, and each part is padded to two
            ' digits, so 7 becomes '07'.
            DllDXtoDateTime(dyStartTimeInSec, tiYear, tiMonth, tiDay, tiHour, tiMin, tiSec)
            intLocalErrLine = 800
            ti_DD = tiDay.ToString("00")
            intLocalErrLine = 810
            ti_MM = tiMonth.ToString("00")
            intLocalErrLine = 820
            ' Keeps the last two digits of the year: 2023 gives '2023' and then '23'; ti_YYYY
            ' below rebuilds four digits from them.
            ti_YY = Right(tiYear.ToString("00"), 2)
            intLocalErrLine = 830
            ti_HH = tiHour.ToString("00")
            intLocalErrLine = 840
            ti__mm = tiMin.ToString("00")
            intLocalErrLine = 850
            ti_SS = tiSec.ToString("00")
            intLocalErrLine = 860
            ' Two-digit years 70 to 99 map to 19xx and 00 to 69 to 20xx, so '85' gives '1985' and
            ' '23' gives '2023'.
            ti_YYYY = IIf(Val(ti_YY) >= 70, "19" & ti_YY, "20" & ti_YY)
            intLocalErrLine = 870
            ' Batch tags are filled only when the batch flag is positive; otherwise the number
            ' tags get zero strings of their width and the others ''.
            If batchFlag > 0 Then
                intLocalErrLine = 880
                ti_B = fkt_StrFilter(tBatchName.Value, cNumbers & cLetters & cNumbersSigns, True)
                intLocalErrLine = 890
                ' batchNo 7 gives '7', '07', '007' and '0007'; a number wider than a format keeps
                ' all its digits, so 123 gives '123' for ti_LL.
                ti_L = Trim(Str(batchNo))
                intLocalErrLine = 900
                ti_LL = batchNo.ToString("00")
                intLocalErrLine = 910
                ti_LLL = batchNo.ToString("000")
                intLocalErrLine = 920
                ti_LLLL = batchNo.ToString("0000")
                intLocalErrLine = 930
                ti_C1 = ""
                intLocalErrLine = 940
                ti_C2 = ""
                intLocalErrLine = 950
                ti_C3 = ""
                intLocalErrLine = 960
                ' Unlike DXGetInfo, the batch comments here are only trimmed, not filtered, so
                ' every character of the buffer except leading and trailing white space is kept.
                ti_C1 = tBtComment1.Value.Trim
                intLocalErrLine = 970
                ti_C2 = tBtComment2.Value.Trim
                intLocalErrLine = 980
                ti_C3 = tBtComment3.Value.Trim
                intLocalErrLine = 990
            Else
                intLocalErrLine = 1000
                ti_B = ""
                intLocalErrLine = 1010
                ti_L = ""
                intLocalErrLine = 1020
                ti_LL = "00"
                intLocalErrLine = 1030
                ti_LLL = "000"
                intLocalErrLine = 1040
                ti_LLLL = "0000"
                intLocalErrLine = 1050
                ti_C1 = ""
                intLocalErrLine = 1060
                ti_C2 = ""
                intLocalErrLine = 1070
                ti_C3 = ""
                intLocalErrLine = 1080
            End If
            intLocalErrLine = 1090
            ' The file is closed before the array is built, since only the ti_ fields are read
            ' from here on.
            If lhandle = 0 Then
                Call DXcloseReadFile(handle)
            End If
            intLocalErrLine = 1100
            arTagValues = {
                {"ti_O", ti_O},
                {"ti_B", ti_B},
                {"ti_C", ti_C},
                {"ti_C1", ti_C1},
                {"ti_C2", ti_C2},
                {"ti_C3", ti_C3},
                {"ti_L", ti_L},
                {"ti_LL", ti_LL},
                {"ti_LLL", ti_LLL},
                {"ti_LLLL", ti_LLLL},
                {"ti_F", ti_F},
                {"ti_DD", ti_DD},
                {"ti_MM", ti_MM},
                {"ti_YY", ti_YY},
                {"ti_YYYY", ti_YYYY},
                {"ti_HH", ti_HH},
                {"ti__mm", ti__mm},
                {"ti_SS", ti_SS},
                {"ti_S", ti_S},
                {"ti_1", ti_1},
                {"ti_2", ti_2},
                {"ti_3", ti_3},
                {"ti_4", ti_4},
                {"ti_5", ti_5},
                {"ti_6", ti_6},
                {"ti_7", ti_7},
                {"ti_8", ti_8},
                {"ti_9", ti_9},
                {"ti_10", ti_10},
                {"ti_11", ti_11},
                {"ti_12", ti_12},
                {"ti_13", ti_13},
                {"ti_14", ti_14},
                {"ti_15", ti_15},
                {"ti_16", ti_16},
                {"ti_17", ti_17},
                {"ti_18", ti_18},
                {"ti_19", ti_19},
                {"ti_20", ti_20},
                {"ti_21", ti_21},
                {"ti_22", ti_22},
                {"ti_23", ti_23},
                {"ti_24", ti_24},
                {"ti_25", ti_25},
                {"ti_26", ti_26},
                {"ti_27", ti_27},
                {"ti_28", ti_28},
                {"ti_29", ti_29},
                {"ti_30", ti_30},
                {"ti_31", ti_31},
                {"ti_32", ti_32},
                {"ti_33", ti_33},
                {"ti_34", ti_34},
                {"ti_35", ti_35},
                {"ti_36", ti_36},
                {"ti_R", ti_R}}
            intLocalErrLine = 1110
        Catch ex As Exception
            If lhandle = 0 Then
                Call DXcloseReadFile(handle)
            End If
            intLocalErrLine = 1120
            dy_sErrorMessage = "Error line: " & CStr(Err.Erl)
            intLocalErrLine = 1130
            clsLog.Eventlog("AdvRptExcelV2.DllDXFileAccess.DXGetFileElements", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            intLocalErrLine = 1140
            ' The error result holds only two rows, so callers can't look up the other tags by
            ' position after a failure.
            arTagValues = {{"ti_O", ti_O}, {"ti_B", ti_B}}
            intLocalErrLine = 1150
        End Try
        intLocalErrLine = 1160
        Return arTagValues
    End Function

    ''' <summary>
    ''' Reads one alarm by zero-based index and returns its channel, level, start and end data
    ''' numbers, dates and times and a type label. Channel and level are raised by 1 to 1-based
    ''' numbers. An alarm with an end time of 0 or less counts as having no end: lAlarmEndNo is 0
    ''' and the end date and time outputs are left as passed.
    ''' </summary>
    Friend Sub DXGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef lAlarmEndNo As Integer, ByRef sAlarmEndDate As String, ByRef sAlarmEndTime As String, ByRef sAlarmType As String, ByRef lAlarmLevel As Integer)

        Dim handle As Integer
        Dim intLocalErrLine As Integer = 20
        intLocalErrLine = 10

        Dim FileId As Byte
        Dim startDataNo As Integer
        Dim endDataNo As Integer
        Dim startDataTime As Integer
        Dim start125ms As Integer
        Dim endDataTime As Integer
        Dim end125ms As Integer
        Dim timeAdjust As Integer
        Dim startFactor As Integer
        Dim stopFactor As Integer

        Dim alarmChNo As Integer
        Dim alarmLevel As Integer
        Dim alarmType As Integer
        Dim alarmStartNo As Integer
        Dim alarmStartTime As Integer
        Dim alarmStartTime125 As Integer
        Dim alarmEndNo As Integer
        Dim alarmEndTime As Integer
        Dim alarmEndTime125 As Integer

        Dim sStartTimeEasy As String
        Dim sStartDateTime As String
        Dim dystartDataDateTime_Date As Date
        Dim sEndTimeEasy As String
        Dim sEndDateTime As String

        Try

            handle = lhandle
            If lhandle = 0 Then
                Call DllDXopenReadFile(sFileName, handle)
            End If
            intLocalErrLine = 40
            intLocalErrLine = 50
            intLocalErrLine = 60
            intLocalErrLine = 70
            intLocalErrLine = 80
            intLocalErrLine = 90
            intLocalErrLine = 100
            intLocalErrLine = 110
            intLocalErrLine = 120
            intLocalErrLine = 130
            intLocalErrLine = 140
            ' The connection info is read for timeAdjust, which both time conversions below take.
            Call DllDXgetFileCnctInfoHandle(handle, FileId, startDataNo, endDataNo, startDataTime, start125ms, endDataTime, end125ms, timeAdjust, startFactor, stopFactor)
            intLocalErrLine = 150
            intLocalErrLine = 160
            intLocalErrLine = 170
            intLocalErrLine = 180
            intLocalErrLine = 190
            intLocalErrLine = 200
            intLocalErrLine = 210
            Call DllDXgetAlarmInfoFile(handle, alarmNo, alarmChNo, alarmLevel, alarmType, alarmStartNo, alarmStartTime, alarmStartTime125, alarmEndNo, alarmEndTime, alarmEndTime125)
            intLocalErrLine = 220
            ' The file is closed as soon as the alarm is read; everything after this works on
            ' local values only.
            If lhandle = 0 Then
                Call DXcloseReadFile(handle)
            End If
            intLocalErrLine = 230
            lAlarmChannelNo = alarmChNo + 1
            intLocalErrLine = 240
            lAlarmLevel = alarmLevel + 1
            intLocalErrLine = 250
            lAlarmStartNo = alarmStartNo
            intLocalErrLine = 260
            intLocalErrLine = 270
            intLocalErrLine = 280
            ' The 125 ms count is turned into milliseconds before conversion, so count 2 gives
            ' 250.
            Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(alarmStartTime, alarmStartTime125 * 125, dystartDataDateTime_Date, 0, timeAdjust, sAlarmStartDate, sAlarmStartTime, sStartTimeEasy, sStartDateTime, "", 0)
            intLocalErrLine = 290
            sAlarmType = ""
            intLocalErrLine = 300
            lAlarmEndNo = 0
            intLocalErrLine = 310
            ' A type outside the nine alarm constants leaves sAlarmType empty.
            Select Case alarmType
                Case DllDX_FILE_ALARM_OFF
                    sAlarmType = "OFF"
                    intLocalErrLine = 320
                Case DllDX_FILE_ALARM_HIGH
                    sAlarmType = "Absolute value High"
                    intLocalErrLine = 330
                Case DllDX_FILE_ALARM_LOW
                    sAlarmType = "Absolute value Low"
                    intLocalErrLine = 340
                Case DllDX_FILE_ALARM_DHIGH
                    sAlarmType = "Difference High"
                    intLocalErrLine = 350
                Case DllDX_FILE_ALARM_DLOW
                    sAlarmType = "Difference Low"
                    intLocalErrLine = 360
                Case DllDX_FILE_ALARM_RHIGH
                    sAlarmType = "Rate of change High"
                    intLocalErrLine = 370
                Case DllDX_FILE_ALARM_RLOW
                    sAlarmType = "Rate of change Low"
                    intLocalErrLine = 380
                Case DllDX_FILE_ALARM_DELAY_H
                    sAlarmType = "Delay High"
                    intLocalErrLine = 390
                Case DllDX_FILE_ALARM_DELAY_L
                    sAlarmType = "Delay Low"
                    intLocalErrLine = 400
                Case Else
                    sAlarmType = ""
                    intLocalErrLine = 410
            End Select
            intLocalErrLine = 420
            ' An end time of 0 or less returns here, after the start fields and type are already
            ' set.
            If alarmEndTime <= 0 Then
                Exit Sub
            End If
            intLocalErrLine = 430
            lAlarmEndNo = alarmEndNo
            intLocalErrLine = 440
            intLocalErrLine = 450
            ' As for the start, the end count is multiplied to milliseconds, so count 6 gives 750.
            Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(alarmEndTime, alarmEndTime125 * 125, dystartDataDateTime_Date, 0, timeAdjust, sAlarmEndDate, sAlarmEndTime, sEndTimeEasy, sEndDateTime, "", 0)
            intLocalErrLine = 460
        Catch ex As Exception
            If lhandle = 0 Then
                Call DXcloseReadFile(handle)
            End If
            intLocalErrLine = 470
            dy_sErrorMessage = "Error line: " & CStr(Err.Erl)
            intLocalErrLine = 480
            clsLog.Eventlog("AdvRptExcelV2.DllDXFileAccess.DXGetAlarmInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            intLocalErrLine = 490
        End Try

    End Sub

    ''' <summary>
    ''' Builds one cls_ListAlarmValues per alarm counted in the header, in index order, with channel
    ''' name and number, level, start and end numbers, dates and times and long and short type
    ''' labels. bDemoVersion defaults to True, which masks every alarm whose index ends in 0 or 5.
    ''' There is no handler here, so an exception from any call goes straight to the caller.
    ''' </summary>
    Friend Function DXGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
        Dim acls As cls_ListAlarmValues
        Dim larr_ListAlarmValues As New List(Of cls_ListAlarmValues)
        Dim iAlarmCount As Integer

        Dim SAlarmType As String
        Dim sAlarmTypeShort As String

        Dim measChNum As Integer
        Dim mathChNum As Integer
        Dim iValidNum As Integer
        Dim blockNum As Integer
        Dim eventNum As Integer
        Dim alarmNum As Integer
        Dim extChNum As Integer
        Dim triggerNo As Integer
        Dim rate As Integer
        Dim rate125ms As Integer
        Dim triggerTime As Integer
        Dim trigTime125ms As Integer
        Dim alarmON As Integer
        Dim alarmLevels As Integer
        Dim crcStatus As Integer

        Dim tHardName As New FixedLengthString(DllDX_FILE_HARDNAME_BUF_NUM)
        Dim sTimeStr As String = ""
        Dim sTimeEasyStr As String = ""

        Dim handle As Integer = lhandle
        If lhandle = 0 Then
            Call DllDXopenReadFile(sFileName, handle)
        End If

        Dim fileId As Byte
        Dim startDataNo As Integer
        Dim endDataNo As Integer
        Dim startDataTime As Integer
        Dim start125ms As Integer
        Dim endDataTime As Integer
        Dim end125ms As Integer
        Dim timeAdjust As Integer
        Dim startFactor As Integer
        Dim stopFactor As Integer

        Dim alarmChNo As Integer
        Dim alarmLevel As Integer
        Dim alarmType As Integer
        Dim alarmStartNo As Integer
        Dim alarmStartTime As Integer
        Dim alarmStartTime125 As Integer
        Dim alarmEndNo As Integer
        Dim alarmEndTime As Integer
        Dim alarmEndTime125 As Integer
        Dim lChannelType As Integer
        Dim lChannelDataType As Integer

        Dim iDecPoint As Integer
        Dim sStartDateTime As String
        Dim sStartTime As String
        Dim sStartDate As String
        Dim sStartTimeWithMsec As String
        Dim dystartDataDateTime_Date As Date

        ' The alarm count comes from the header; a count of 0 or less returns an empty list.
        Call DllDXgetInfoFile(handle, measChNum, mathChNum, iValidNum, blockNum, rate, rate125ms, triggerNo, triggerTime, trigTime125ms, alarmON, alarmLevels, eventNum, tHardName.Value, crcStatus, alarmNum, extChNum)
        iAlarmCount = alarmNum

        Call DllDXgetFileCnctInfoHandle(handle, fileId, startDataNo, endDataNo, startDataTime, start125ms, endDataTime, end125ms, timeAdjust, startFactor, stopFactor)

        Dim sChId As New FixedLengthString(DllDX_FILE_CHID_BUF_NUM)
        Dim sTag As New FixedLengthString(DllDX_FILE_TAG_BUF_NUM)
        Dim sUnit As New FixedLengthString(DllDX_FILE_UNIT_BUF_NUM)
        Dim sTagID As New FixedLengthString(DllDX_FILE_TAGID_BUF_NUM)

        larr_ListAlarmValues.Clear()
        For iAlarmNo As Integer = 0 To iAlarmCount - 1

            acls = New cls_ListAlarmValues

            ' alarmChNo is preset to the alarm index before the ByRef call that reports the
            ' alarm's channel; the channel's ID is then read with the index held in alarmChNo
            ' after that call.
            alarmChNo = iAlarmNo
            Call DllDXgetAlarmInfoFile(handle, iAlarmNo, alarmChNo, alarmLevel, alarmType, alarmStartNo, alarmStartTime, alarmStartTime125, alarmEndNo, alarmEndTime, alarmEndTime125)

            Call DllDXgetChDataInfoFile(handle, alarmChNo, lChannelType, lChannelDataType, sChId.Value, sTag.Value, sTagID.Value, sUnit.Value, iDecPoint)

            acls.sAlarmChannelName = fkt_StrFilter(sChId.Value, cNumbers & cLetters & cSigns, True)

            ' The channel number is the last two characters of the filtered ID: '012' gives '12'
            ' and 12, while 'A1' gives 'A1' and Val stops at the letter, giving 0.
            acls.lAlarmChannelNo = Val(Right(acls.sAlarmChannelName, 2))

            acls.lAlarmLevel = alarmLevel + 1
            acls.lAlarmStartNo = alarmStartNo

            Call DisplayTime(alarmStartTime, alarmStartTime125, "", "", sTimeStr, sTimeEasyStr, "")

            ' The stored start fields come from this conversion, which gets the count as
            ' milliseconds, so count 6 gives 750.
            Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(alarmStartTime, alarmStartTime125 * 125, dystartDataDateTime_Date, 0, timeAdjust, sStartDate, sStartTimeWithMsec, sStartTime, sStartDateTime, "", 0)

            acls.sAlarmStartTime = sStartTime
            acls.sAlarmStartTimeWithMsec = sStartTimeWithMsec
            acls.sAlarmStartDate = sStartDate

            Select Case alarmType
                Case DllDX_FILE_ALARM_OFF
                    SAlarmType = "OFF"
                    sAlarmTypeShort = "O"
                Case DllDX_FILE_ALARM_HIGH
                    SAlarmType = "Absolute value High"
                    sAlarmTypeShort = "H"
                Case DllDX_FILE_ALARM_LOW
                    SAlarmType = "Absolute value Low"
                    sAlarmTypeShort = "L"
                Case DllDX_FILE_ALARM_DHIGH
                    SAlarmType = "Difference High"
                    sAlarmTypeShort = "dH"
                Case DllDX_FILE_ALARM_DLOW
                    SAlarmType = "Difference Low"
                    sAlarmTypeShort = "dL"
                Case DllDX_FILE_ALARM_RHIGH
                    SAlarmType = "Rate of change High"
                    sAlarmTypeShort = "rH"
                Case DllDX_FILE_ALARM_RLOW
                    SAlarmType = "Rate of change Low"
                    sAlarmTypeShort = "rL"
                Case DllDX_FILE_ALARM_DELAY_H
                    SAlarmType = "Delay High"
                    sAlarmTypeShort = "tH"
                Case DllDX_FILE_ALARM_DELAY_L
                    SAlarmType = "Delay Low"
                    sAlarmTypeShort = "tL"
                Case Else
                    SAlarmType = ""
                    sAlarmTypeShort = ""
            End Select

            acls.sAlarmType = SAlarmType
            acls.sAlarmTypeShort = sAlarmTypeShort

            ' An end time of 0 or less marks an alarm without end; its end number is 0 and its end
            ' date and time are ''.
            If alarmEndTime > 0 Then
                acls.lAlarmEndNo = alarmEndNo
                Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(alarmEndTime, alarmEndTime125 * 125, dystartDataDateTime_Date, 0, timeAdjust, acls.sAlarmEndDate, acls.sAlarmEndTimeWithMsec, acls.sAlarmEndTime, "", "", 0)
            Else
                acls.lAlarmEndNo = 0
                acls.sAlarmEndDate = ""
                acls.sAlarmEndTime = ""
            End If

            acls.sAlarmAction = ""

            ' Str gives a leading space for non-negative numbers and Right takes the last digit,
            ' so with bDemoVersion alarms 0, 5, 10, 15 and so on get channel name, action, type
            ' labels and start and end dates and times set to 'DEMO', while the numbers and the
            ' times with milliseconds keep their values.
            If bDemoVersion And (Right(Str(iAlarmNo), 1) = "0" Or Right(Str(iAlarmNo), 1) = "5") Then
                acls.sAlarmAction = "DEMO"
                acls.sAlarmChannelName = "DEMO"
                acls.sAlarmEndDate = "DEMO"
                acls.sAlarmEndTime = "DEMO"
                acls.sAlarmStartDate = "DEMO"
                acls.sAlarmStartTime = "DEMO"
                acls.sAlarmType = "DEMO"
                acls.sAlarmTypeShort = "DEMO"
            End If

            larr_ListAlarmValues.Add(acls)

        Next

        If lhandle = 0 Then
            Call DXcloseReadFile(handle)
        End If

        Return larr_ListAlarmValues

    End Function

    ''' <summary>
    ''' Reads one event by zero-based index and returns its scan number, 1-based message number,
    ''' filtered text and user, an entry-kind label and date and time strings.
    ''' </summary>
    Friend Sub DXGetEventInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, ByRef sEventStr As String, ByRef sEventUser As String)

        Dim handle As Integer
        Dim intLocalErrLine As Integer = 20
        intLocalErrLine = 10

        Dim fileId As Byte
        Dim startDataNo As Integer
        Dim endDataNo As Integer
        Dim startDataTime As Integer
        Dim start125ms As Integer
        Dim endDataTime As Integer
        Dim end125ms As Integer
        Dim timeAdjust As Integer
        Dim startFactor As Integer
        Dim stopFactor As Integer

        Dim eventDataTime As Integer
        Dim eventTime125 As Integer
        Dim eventScanNo As Integer
        Dim mssgNo As Integer
        Dim userInfo As Integer

        Dim sEventTimeWithMsec As String
        Dim sEventTimeEasy As String
        Dim dystartDataDateTime_Date As Date

        Try

            handle = lhandle
            If lhandle = 0 Then
                Call DllDXopenReadFile(sFileName, handle)
            End If
            intLocalErrLine = 40
            intLocalErrLine = 50
            intLocalErrLine = 60
            intLocalErrLine = 70
            intLocalErrLine = 80
            intLocalErrLine = 90
            intLocalErrLine = 100
            intLocalErrLine = 110
            intLocalErrLine = 120
            intLocalErrLine = 130
            intLocalErrLine = 140
            ' The connection info is read for timeAdjust, which the time conversion at the end
            ' takes.
            Call DllDXgetFileCnctInfoHandle(handle, fileId, startDataNo, endDataNo, startDataTime, start125ms, endDataTime, end125ms, timeAdjust, startFactor, stopFactor)
            intLocalErrLine = 150
            intLocalErrLine = 160
            intLocalErrLine = 170
            intLocalErrLine = 180
            intLocalErrLine = 190
            Dim eventStr_16 As New FixedLengthString(DllDX_FILE_EVENT_BUF_NUM)
            intLocalErrLine = 200
            Dim userName_16 As New FixedLengthString(DllDX_FILE_NAME_NUM)
            intLocalErrLine = 210

            Call DllDXgetEventInfoFile(handle, EventNo, eventScanNo, eventDataTime, eventTime125, eventStr_16.Value, mssgNo, userInfo, userName_16.Value)
            intLocalErrLine = 220
            lEventScanNo = eventScanNo
            intLocalErrLine = 230
            ' The library's message number is zero-based; adding 1 makes it 1-based, so 0 becomes
            ' 1.
            lEventMessageNo = mssgNo + 1
            intLocalErrLine = 240
            ' Event text and user name are filtered and then trimmed of the padding spaces that
            ' cSigns lets through.
            sEventStr = Trim(fkt_StrFilter(eventStr_16.Value, cNumbers & cLetters & cSigns, True))
            intLocalErrLine = 250
            sEventUser = Trim(fkt_StrFilter(userName_16.Value, cNumbers & cLetters & cSigns, True))
            intLocalErrLine = 260
            lEventUserInfo = userInfo
            intLocalErrLine = 270
            ' User info 0 and 1 both read 'Key entry'; negative values and values above 3 read
            ' 'unknown'.
            Select Case userInfo
                Case 0
                    sEventDataType = "Key entry"
                    intLocalErrLine = 280
                Case 1
                    sEventDataType = "Key entry" ' setProt key
                    intLocalErrLine = 290
                Case 2
                    sEventDataType = "Remote entry"
                    intLocalErrLine = 300
                Case 3
                    sEventDataType = "Communication entry"
                    intLocalErrLine = 310
                Case Else
                    sEventDataType = "unknown"
                    intLocalErrLine = 320
            End Select
            intLocalErrLine = 330
            intLocalErrLine = 340
            intLocalErrLine = 350
            ' Unlike the alarm helpers, this passes the event's 125 ms count to the conversion
            ' without multiplying it by 125.
            Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(eventDataTime, eventTime125, dystartDataDateTime_Date, 0, timeAdjust, sEventDate, sEventTimeWithMsec, sEventTimeEasy, sEventTime, "", 0)
            intLocalErrLine = 360
            If lhandle = 0 Then
                Call DXcloseReadFile(handle)
            End If
            intLocalErrLine = 370
        Catch ex As Exception
            If lhandle = 0 Then
                Call DXcloseReadFile(handle)
            End If
            intLocalErrLine = 380
            dy_sErrorMessage = "Error line: " & CStr(Err.Erl)
            intLocalErrLine = 390
            clsLog.Eventlog("AdvRptExcelV2.DllDXFileAccess.DXGetEventInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            intLocalErrLine = 400
        End Try

    End Sub

    ''' <summary>
    ''' Lists every event counted in the header as cls_ListEvents entries, in index order, with
    ''' times in two forms. Every entry gets group 0, group name 'ALL' and message serial 0. On an
    ''' exception the events collected so far are returned, and when this function opened the file
    ''' it closes it after the handler in either case.
    ''' </summary>
    Friend Function DXGetEventInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        Dim acls As cls_ListEvents
        Dim larr_ListEvents As List(Of cls_ListEvents)
        Dim sb_errorInfo As StringBuilder

        Dim iHandle As Integer
        Dim eventTimeInSec As Integer
        Dim eventTimeInMSec As Integer
        Dim eventScanNo As Integer
        Dim mssgNo As Integer
        Dim userInfo As Integer

        Dim measChNum As Integer
        Dim mathChNum As Integer
        Dim validNum As Integer
        Dim blockNum As Integer
        Dim eventNum As Integer
        Dim alarmNum As Integer
        Dim extChNum As Integer
        Dim triggerNo As Integer
        Dim rate As Integer
        Dim rate125ms As Integer
        Dim triggerTime As Integer
        Dim trigTime125ms As Integer
        Dim alarmON As Integer
        Dim alarmLevels As Integer
        Dim crcStatus As Integer

        Dim intLocalErrLine As Integer = 10
        intLocalErrLine = 20
        larr_ListEvents = New List(Of cls_ListEvents)
        intLocalErrLine = 30
        sb_errorInfo = New StringBuilder
        intLocalErrLine = 40
        sb_errorInfo.Append("DLLDXFileAccess.DXGetEventInfoEx").AppendLine()
        intLocalErrLine = 50
        sb_errorInfo.Append(sFileName).AppendLine()
        intLocalErrLine = 60
        intLocalErrLine = 70
        intLocalErrLine = 80
        intLocalErrLine = 90
        intLocalErrLine = 100
        intLocalErrLine = 110
        Dim sEventStr As New FixedLengthString(DllDX_FILE_EVENT_BUF_NUM)
        intLocalErrLine = 120
        Dim sEventUser As New FixedLengthString(DllDX_FILE_NAME_NUM)
        intLocalErrLine = 130
        intLocalErrLine = 140
        intLocalErrLine = 150
        intLocalErrLine = 160
        intLocalErrLine = 170
        intLocalErrLine = 180
        intLocalErrLine = 190
        intLocalErrLine = 200
        intLocalErrLine = 210
        intLocalErrLine = 220
        intLocalErrLine = 230
        intLocalErrLine = 240
        intLocalErrLine = 250
        intLocalErrLine = 260
        intLocalErrLine = 270
        intLocalErrLine = 280
        Dim tHardName As New FixedLengthString(DllDX_FILE_HARDNAME_BUF_NUM)
        intLocalErrLine = 290

        Dim iEventNum As Integer
        Dim fileId As Byte
        Dim startDataNo As Integer
        Dim endDataNo As Integer
        Dim startDataTime As Integer
        Dim start125ms As Integer
        Dim endDataTime As Integer
        Dim end125ms As Integer
        Dim timeAdjust As Integer
        Dim startFactor As Integer
        Dim stopFactor As Integer
        Dim dystartDataDateTime_Date As Date

        Try
            intLocalErrLine = 300
            iEventNum = 0
            intLocalErrLine = 310
            iHandle = lhandle
            intLocalErrLine = 320
            If lhandle = 0 Then
                Call DllDXopenReadFile(sFileName, iHandle)
            End If
            intLocalErrLine = 330
            intLocalErrLine = 340
            intLocalErrLine = 350
            intLocalErrLine = 360
            intLocalErrLine = 370
            intLocalErrLine = 380
            intLocalErrLine = 390
            intLocalErrLine = 400
            intLocalErrLine = 410
            intLocalErrLine = 420
            intLocalErrLine = 430
            Call DllDXgetFileCnctInfoHandle(iHandle, fileId, startDataNo, endDataNo, startDataTime, start125ms, endDataTime, end125ms, timeAdjust, startFactor, stopFactor)
            intLocalErrLine = 440
            Call DllDXgetInfoFile(iHandle, measChNum, mathChNum, validNum, blockNum, rate, rate125ms,
                                  triggerNo, triggerTime, trigTime125ms, alarmON, alarmLevels,
                                  eventNum, tHardName.Value, crcStatus, alarmNum, extChNum)
            intLocalErrLine = 450
            ' The event count from the header bounds the loop; 0 or less yields an empty list.
            iEventNum = eventNum
            intLocalErrLine = 460
            larr_ListEvents.Clear()
            intLocalErrLine = 470
            For i As Integer = 0 To iEventNum - 1

                intLocalErrLine = 480
                acls = New cls_ListEvents
                ' Both buffers are reset before each event, so each library call starts from an
                ' empty buffer.
                sEventStr.Value = ""
                sEventUser.Value = ""

                intLocalErrLine = 490
                Call DllDXgetEventInfoFile(iHandle, i, eventScanNo, eventTimeInSec, eventTimeInMSec, sEventStr.Value, mssgNo,
                                           userInfo, sEventUser.Value)
                ' The library counts the part below the second in 125 ms units (0 to 7).
                eventTimeInMSec = eventTimeInMSec * 125

                intLocalErrLine = 500
                acls.EventNo = i

                intLocalErrLine = 510
                acls.lEventScanNo = eventScanNo

                intLocalErrLine = 520
                ' The zero-based message number becomes 1-based, as in DXGetEventInfo.
                acls.lEventMessageNo = mssgNo + 1

                intLocalErrLine = 530
                acls.sEventStr = Trim(fkt_StrFilter(sEventStr.Value, cNumbers & cLetters & cSigns, True))
                intLocalErrLine = 540
                acls.sEventUser = Trim(fkt_StrFilter(sEventUser.Value, cNumbers & cLetters & cSigns, True))

                intLocalErrLine = 550
                acls.lEventUserInfo = userInfo
                intLocalErrLine = 560
                ' Same entry-kind mapping as DXGetEventInfo: 0 and 1 read 'Key entry', negative
                ' values and values above 3 'unknown'.
                Select Case userInfo
                    Case 0
                        acls.sEventActDataType = "Key entry"
                        intLocalErrLine = 570
                    Case 1
                        acls.sEventActDataType = "Key entry"
                        intLocalErrLine = 580
                    Case 2
                        acls.sEventActDataType = "Remote entry"
                        intLocalErrLine = 590
                    Case 3
                        acls.sEventActDataType = "Communication entry"
                        intLocalErrLine = 600
                    Case Else
                        acls.sEventActDataType = "unknown"
                        intLocalErrLine = 610
                End Select

                intLocalErrLine = 620
                acls.lEventMsgSerial = 0

                intLocalErrLine = 630
                intLocalErrLine = 640
                ' eventTimeInMSec already holds milliseconds at this point, because it was
                ' multiplied right after the read.
                Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(eventTimeInSec, eventTimeInMSec, dystartDataDateTime_Date, 0, timeAdjust, acls.sEventDate, acls.sEventTimeWithMsec, acls.sEventTime, "", "", 0)
                intLocalErrLine = 650
                ' The seconds, and for the milliseconds field the seconds followed by the
                ' milliseconds padded to three digits. For example, 1000 s and count 4 give
                ' 1000 and "1000500".
                acls.lTimeInSec = eventTimeInSec
                intLocalErrLine = 660
                acls.lTimeInMSec = eventTimeInSec.ToString & eventTimeInMSec.ToString("000")
                intLocalErrLine = 670
                ' DisplayTimeDXA fills the second form, sEventActDate and sEventActTime, from the
                ' same seconds and milliseconds.
                Call DllDXADVFileAccess.DisplayTimeDXA(eventTimeInSec, eventTimeInMSec, "", acls.sEventActDate, acls.sEventActTime, "", "")
                intLocalErrLine = 680
                ' Appends the same three-digit milliseconds as a fraction, so count 4 gives
                ' ".500".
                acls.sEventActTime = acls.sEventActTime & "." & eventTimeInMSec.ToString("000")
                intLocalErrLine = 690
                acls.lEventGroupID = 0
                intLocalErrLine = 700
                acls.sEventGroupName = "ALL"
                intLocalErrLine = 710
                larr_ListEvents.Add(acls)
                intLocalErrLine = 720
            Next
            intLocalErrLine = 730

        Catch ex As Exception
            intLocalErrLine = 740
            sb_errorInfo.Append("Error line: " & CStr(Err.Erl)).AppendLine()
            intLocalErrLine = 750
            sb_errorInfo.Append(ex.ToString).AppendLine()
            intLocalErrLine = 760
            clsLog.Eventlog(sb_errorInfo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            intLocalErrLine = 770
        End Try

        intLocalErrLine = 780
        If lhandle = 0 Then
            Call DXcloseReadFile(iHandle)
        End If
        intLocalErrLine = 790
        Return larr_ListEvents

    End Function

    ''' <summary>
    ''' Reads one channel by zero-based index through both channel info calls and copies the results
    ''' into the ByRef outputs. iChannelNo comes from the last two characters of the filtered
    ''' channel ID.
    ''' </summary>
    Friend Sub DXGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short,
                               ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String,
                               ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer,
                               ByRef dChannelMinVal As Double, ByRef dChannelMaxVal As Double, ByRef lChannelyAxis As Integer,
                               ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer)

        Dim handle As Integer
        Dim intLocalErrLine As Integer = 140
        intLocalErrLine = 10

        Dim iChannelType As Integer
        Dim iDataType As Integer
        Dim iDecPoint As Integer
        'DXGetChDataInfo2
        Dim dMaxVal As Double
        Dim dMinVal As Double
        Dim iColor As Integer
        Dim iLogMin As Integer
        Dim iLogMax As Integer
        Dim iYAxis As Integer
        Dim ilinScl As Integer
        Try
            intLocalErrLine = 20
            intLocalErrLine = 30
            intLocalErrLine = 40
            Dim sChName As New FixedLengthString(DllDX_FILE_CHID_BUF_NUM)
            intLocalErrLine = 50
            Dim sTag As New FixedLengthString(DllDX_FILE_TAG_BUF_NUM)
            intLocalErrLine = 60
            Dim sUnit As New FixedLengthString(DllDX_FILE_UNIT_BUF_NUM)
            intLocalErrLine = 70
            Dim sTagID As New FixedLengthString(DllDX_FILE_TAGID_BUF_NUM)
            intLocalErrLine = 80
            intLocalErrLine = 90
            intLocalErrLine = 100
            intLocalErrLine = 110
            intLocalErrLine = 120
            intLocalErrLine = 130

            handle = lhandle
            If lhandle = 0 Then
                Call DllDXopenReadFile(sFileName, handle)
            End If

            intLocalErrLine = 160
            Call DllDXgetChDataInfoFile(handle, chIndex, iChannelType, iDataType, sChName.Value, sTag.Value,
                                        sTagID.Value, sUnit.Value, iDecPoint)

            intLocalErrLine = 170
            lChannelType = iChannelType
            intLocalErrLine = 180
            sChannelName = fkt_StrFilter(sChName.Value, cNumbers & cLetters & cSigns, True)

            intLocalErrLine = 190
            ' Right on '012' gives '12', so channel 12; a one-character ID gives just that
            ' character. Val returns a Double, which is narrowed into the Short iChannelNo.
            iChannelNo = Val(Right(sChannelName, 2))

            intLocalErrLine = 200
            sChannelTag = fkt_StrFilter(sTag.Value, cNumbers & cLetters & cSigns, True)

            intLocalErrLine = 210
            sChannelUnit = fkt_StrFilter(sUnit.Value, cNumbers & cLetters & cSigns, True)

            intLocalErrLine = 220
            lChannelDecPoint = iDecPoint

            intLocalErrLine = 230
            ' The second call re-reads ID, tag and unit into the same buffers and adds scale,
            ' color, axis and log fields; the text outputs above were taken from the first call.
            Call DllDXgetChDataInfo2File(handle, chIndex, iChannelType, iDataType, sChName.Value, sTag.Value, sTagID.Value, sUnit.Value, iDecPoint, dMinVal, dMaxVal, iColor, iYAxis, ilinScl, iLogMin, iLogMax)

            intLocalErrLine = 240
            dChannelMinVal = dMinVal

            intLocalErrLine = 250
            dChannelMaxVal = dMaxVal

            intLocalErrLine = 260
            lChannelColor = iColor

            intLocalErrLine = 270
            lChannelyAxis = iYAxis

            intLocalErrLine = 280
            lChannellinScl = ilinScl

            intLocalErrLine = 290
            lChannellogMin = iLogMin

            intLocalErrLine = 300
            lChannellogMax = iLogMax

            intLocalErrLine = 310
            ' A handle passed in by the caller is left open; only a file opened here is closed.
            If lhandle = 0 Then
                Call DXcloseReadFile(handle)
            End If

            intLocalErrLine = 320

        Catch ex As Exception
            If lhandle = 0 Then
                Call DXcloseReadFile(handle)
            End If
            intLocalErrLine = 330
            dy_sErrorMessage = "Error line: " & CStr(Err.Erl)
            intLocalErrLine = 340
            clsLog.Eventlog("AdvRptExcelV2.DllDXFileAccess.DXGetChDataInfo", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            intLocalErrLine = 350

        End Try

    End Sub

    'Channel information for array selection
    Friend Function DXGetChDataInfoEx(ByVal lhandle As Long, ByVal sFileName As String) As List(Of cls_ListChannelInfo)

        ' Returns one cls_ListChannelInfo per channel, for indexes 0 to measured + math + extended
        ' count - 1 as reported by the header. Each entry merges both channel info calls, and a
        ' blank tag falls back to the channel name. On an exception the entries built so far are
        ' returned, and a file opened here is closed after the handler.
        Dim sbErrorInfo As StringBuilder
        Dim acls As cls_ListChannelInfo
        Dim larr_ListChannelInfo As List(Of cls_ListChannelInfo)
        Dim iHandle As Integer

        Dim intLocalErrLine As Integer = 10
        sbErrorInfo = New StringBuilder
        intLocalErrLine = 20
        sbErrorInfo.Append("DLLDXFileAccessFkt.DXGetChDataInfoEx").AppendLine()
        intLocalErrLine = 30
        sbErrorInfo.Append(sFileName).AppendLine()

        intLocalErrLine = 40
        intLocalErrLine = 50
        larr_ListChannelInfo = New List(Of cls_ListChannelInfo)
        intLocalErrLine = 60
        intLocalErrLine = 70

        Dim dy_iChannelType As Integer
        Dim dy_iChannelDataType As Integer
        Dim iDecPoint As Integer

        Dim measChNum As Integer
        Dim mathChNum As Integer
        Dim validNum As Integer
        Dim blockNum As Integer
        Dim eventNum As Integer
        Dim extChNum As Integer
        Dim triggerNo As Integer
        Dim rate As Integer
        Dim rate125ms As Integer
        Dim triggerTime As Integer
        Dim trigTime125ms As Integer
        Dim alarmON As Integer
        Dim alarmLevels As Integer

        'DXGetChDataInfo2
        Dim dMaxVal As Double
        Dim dMinVal As Double
        Dim iColor As Integer
        Dim iLogMin As Integer
        Dim iLogMax As Integer
        Dim iYAxis As Integer
        Dim ilinScl As Integer
        Dim dy_iChannelCount As Integer
        Try
            intLocalErrLine = 80
            intLocalErrLine = 90
            iHandle = lhandle
            intLocalErrLine = 100
            If lhandle = 0 Then
                Call DllDXopenReadFile(sFileName, iHandle)
            End If
            intLocalErrLine = 110
            intLocalErrLine = 120
            intLocalErrLine = 130
            ' These buffers are created once and reused for every channel, so each call writes
            ' over the previous channel's text.
            Dim sChId As New FixedLengthString(DllDX_FILE_CHID_BUF_NUM)
            intLocalErrLine = 140
            Dim sTag As New FixedLengthString(DllDX_FILE_TAG_BUF_NUM)
            intLocalErrLine = 150
            Dim sUnit As New FixedLengthString(DllDX_FILE_UNIT_BUF_NUM)
            intLocalErrLine = 160
            Dim sTagID As New FixedLengthString(DllDX_FILE_TAGID_BUF_NUM)
            intLocalErrLine = 170
            intLocalErrLine = 180
            intLocalErrLine = 190
            intLocalErrLine = 200
            intLocalErrLine = 210
            intLocalErrLine = 220
            intLocalErrLine = 230
            intLocalErrLine = 240
            intLocalErrLine = 250
            intLocalErrLine = 260
            intLocalErrLine = 270
            intLocalErrLine = 280
            intLocalErrLine = 290
            intLocalErrLine = 300
            intLocalErrLine = 310
            intLocalErrLine = 320
            intLocalErrLine = 330
            intLocalErrLine = 340
            intLocalErrLine = 350
            intLocalErrLine = 360
            intLocalErrLine = 370
            Dim tHardName As New FixedLengthString(DllDX_FILE_HARDNAME_BUF_NUM)
            intLocalErrLine = 380

            ' CRC status and alarm count go to DllGXFileAccess.crcStatus and
            ' DllGXFileAccess.alarmNum as ByRef targets rather than locals, so this call can
            ' overwrite those fields of that module.
            Call DllDXgetInfoFile(iHandle, measChNum, mathChNum, validNum, blockNum, rate, rate125ms, triggerNo, triggerTime, trigTime125ms, alarmON, alarmLevels, eventNum, tHardName.Value, DllGXFileAccess.crcStatus, DllGXFileAccess.alarmNum, extChNum)

            intLocalErrLine = 390
            Dim iMeasChannels As Integer = measChNum
            intLocalErrLine = 400
            Dim iMathChannels As Integer = mathChNum
            intLocalErrLine = 410
            ' A negative extended-channel count is clamped to 0 so it can't lower the channel
            ' total.
            Dim iExtChannels As Integer = IIf(extChNum >= 0, extChNum, 0)
            intLocalErrLine = 420
            intLocalErrLine = 430
            dy_iChannelCount = iMeasChannels + iMathChannels + iExtChannels
            intLocalErrLine = 440
            ' A total of 0 returns an empty list.
            For i As Integer = 0 To dy_iChannelCount - 1

                intLocalErrLine = 450
                acls = New cls_ListChannelInfo

                intLocalErrLine = 460
                intLocalErrLine = 470

                Call DllDXgetChDataInfoFile(iHandle, i, dy_iChannelType, dy_iChannelDataType, sChId.Value, sTag.Value,
                                            sTagID.Value, sUnit.Value, iDecPoint)

                intLocalErrLine = 480
                Call DllDXgetChDataInfo2File(iHandle, i, dy_iChannelType, dy_iChannelDataType, sChId.Value, sTag.Value, sTagID.Value, sUnit.Value, iDecPoint, dMinVal, dMaxVal, iColor, iYAxis, ilinScl, iLogMin, iLogMax)

                intLocalErrLine = 490
                acls.iChannelType = dy_iChannelType

                intLocalErrLine = 500
                acls.iChannelDataType = dy_iChannelDataType

                intLocalErrLine = 510
                acls.iChannelDecPoint = iDecPoint

                intLocalErrLine = 520
                acls.dChannelMin = dMinVal

                intLocalErrLine = 530
                acls.dChannelMax = dMaxVal

                intLocalErrLine = 540
                acls.iChannelColor = iColor

                intLocalErrLine = 550
                acls.sChannelName = fkt_StrFilter(sChId.Value, cNumbers & cLetters & cSigns, True)

                intLocalErrLine = 560
                ' All digits of the filtered ID form the number here, so 'A012' gives 12, whereas
                ' DXGetChDataInfo and the alarm helpers take only the last two characters.
                acls.iChannelNo = Val(fkt_StrFilter(acls.sChannelName, cNumbers, True))

                intLocalErrLine = 570
                acls.sChannelTag = fkt_StrFilter(sTag.Value, cNumbers & cLetters & cSigns, True)

                intLocalErrLine = 580
                ' An empty or all-space tag falls back to the channel name.
                If acls.sChannelTag.Trim.Length = 0 Then acls.sChannelTag = acls.sChannelName

                intLocalErrLine = 590
                ' The tag comment is filtered from the same tag buffer as sChannelTag, so it
                ' matches the tag text, and when the tag was blank both end as the channel name.
                acls.sChannelTagComment = fkt_StrFilter(sTag.Value, cNumbers & cLetters & cSigns, True)

                intLocalErrLine = 600
                If acls.sChannelTagComment.Trim.Length = 0 Then acls.sChannelTagComment = acls.sChannelTag

                intLocalErrLine = 610
                acls.sChannelUnit = fkt_StrFilter(sUnit.Value, cNumbers & cLetters & cSigns, True)

                intLocalErrLine = 620
                acls.iChannellogMin = iLogMin

                intLocalErrLine = 630
                acls.iChannellogMax = iLogMax

                intLocalErrLine = 640
                acls.iChannellinScl = ilinScl

                intLocalErrLine = 650
                acls.iChannelyAxis = iYAxis

                intLocalErrLine = 660
                larr_ListChannelInfo.Add(acls)
                intLocalErrLine = 670

            Next
            intLocalErrLine = 680
        Catch ex As Exception
            intLocalErrLine = 690
            sbErrorInfo.Append("Error line: " & CStr(Err.Erl)).AppendLine()
            intLocalErrLine = 700
            sbErrorInfo.Append(ex.ToString).AppendLine()
            intLocalErrLine = 710
            clsLog.Eventlog(sbErrorInfo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            intLocalErrLine = 720
        End Try

        intLocalErrLine = 730
        If lhandle = 0 Then
            Call DXcloseReadFile(iHandle)
        End If
        intLocalErrLine = 740

        Return larr_ListChannelInfo
    End Function

    ''' <summary>
    ''' Reads the samples of the channels listed in sChIndex into the caller's two-dimensional
    ''' arrays, column i for sChIndex(i), row 0 for the channel number and rows from 1 for samples.
    ''' Normal files give each channel a min and a max series at data indexes (n - 1) * 2 and (n -
    ''' 1) * 2 + 1; event files read only n - 1. Values of channels with a positive decimal point
    ''' count are then rewritten with the separator inserted, and sDate, sTime, sTimeEasy and
    ''' sTimeMsec get one entry per sample time.
    ''' </summary>
    Friend Sub DXGetMeasData(ByVal lhandle As Long, ByVal sFileName As String,
                             ByRef sChIndex() As String, ByRef iValidNum As Integer,
                             ByRef iDecPoint() As Integer, ByRef sDate() As String,
                             ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String,
                             ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, Optional ByRef bEventFile As Boolean = False)
        Dim handle As Integer
        Dim intLocalErrLine As Integer = 10

        Dim iChIndx As Short
        Dim i As Integer
        Dim j As Integer
        Dim iChN As Integer
        Dim sValue As String
        Dim iDataNum As Integer
        Dim iStartTime As Integer
        Dim iStart125ms As Integer
        Dim iDataChIndx As Short
        Dim chDataMin() As Integer
        Dim chDataMax() As Integer
        Dim chData() As Short
        Dim stimeSec() As Integer
        Dim stime125() As Integer
        Dim iChNr As Short
        Dim fileId As Byte
        Dim startDataNo As Integer
        Dim endDataNo As Integer
        Dim startDataTime As Integer
        Dim start125ms As Integer
        Dim endDataTime As Integer
        Dim end125ms As Integer
        Dim timeAdjust As Integer
        Dim startFactor As Integer
        Dim stopFactor As Integer
        Dim sSign As String
        Dim dystartDataDateTime_Date As Date
        Dim iValidRead As Integer

        Try
            intLocalErrLine = 20
            intLocalErrLine = 40
            intLocalErrLine = 50
            intLocalErrLine = 60
            intLocalErrLine = 70
            intLocalErrLine = 80
            intLocalErrLine = 90
            intLocalErrLine = 100
            intLocalErrLine = 110
            intLocalErrLine = 120
            ' Channels are taken from sChIndex(1) up to sChIndex(UBound - 1); entry 0 and the last
            ' entry are not read, so an array with upper bound 4 yields the channels in entries 1
            ' to 3.
            iDataChIndx = UBound(sChIndex) - 1
            intLocalErrLine = 130
            ' iValidNum is an input: it sets the number of samples requested per channel and the
            ' size of the work arrays, each with iValidNum + 1 slots.
            iDataNum = iValidNum
            intLocalErrLine = 140
            intLocalErrLine = 150
            ReDim chDataMin(iDataNum)
            intLocalErrLine = 160
            intLocalErrLine = 170
            ReDim chDataMax(iDataNum)
            intLocalErrLine = 180
            intLocalErrLine = 190
            ReDim chData(iDataNum)
            intLocalErrLine = 200
            intLocalErrLine = 210
            ReDim stimeSec(iDataNum)
            intLocalErrLine = 220
            intLocalErrLine = 230
            ReDim stime125(iDataNum)
            intLocalErrLine = 240
            handle = lhandle
            If lhandle = 0 Then
                Call DllDXopenReadFile(sFileName, handle)
            End If

            intLocalErrLine = 260
            iValidRead = iValidNum
            intLocalErrLine = 270
            intLocalErrLine = 280
            intLocalErrLine = 290
            intLocalErrLine = 300
            intLocalErrLine = 310
            intLocalErrLine = 320
            intLocalErrLine = 330
            intLocalErrLine = 340
            intLocalErrLine = 350
            intLocalErrLine = 360
            intLocalErrLine = 370
            ' The connection info is read for timeAdjust, which the time conversion below takes.
            Call DllDXgetFileCnctInfoHandle(handle, fileId, startDataNo, endDataNo, startDataTime, start125ms, endDataTime, end125ms, timeAdjust, startFactor, stopFactor)
            intLocalErrLine = 380

            For i = 1 To iDataChIndx
                intLocalErrLine = 390
                iChNr = Val(sChIndex(i))
                intLocalErrLine = 400
                ' Channel number 3 maps to data index 4 for the min series and 5 for the max in a
                ' normal file, and to index 2 in an event file.
                iChIndx = IIf(bEventFile, iChNr - 1, (iChNr - 1) * 2 + 0)
                intLocalErrLine = 410
                ' Numbers up to 30 are read as measured channels into the Short buffer, higher
                ' ones as math channels into an Integer buffer.
                If iChNr <= 30 Then
                    intLocalErrLine = 420
                    ' iValidRead comes back from the library and bounds the copy, so rows beyond
                    ' it keep the values they held.
                    Call DllDXgetMeasDataFile(handle, iChIndx, 0, iDataNum, iStartTime, iStart125ms, chData(0), iValidRead)
                    intLocalErrLine = 430
                    For j = 0 To iValidRead - 1
                        intLocalErrLine = 440
                        dDatamin(j + 1, i) = chData(j)
                        intLocalErrLine = 450
                    Next
                    intLocalErrLine = 460
                Else
                    intLocalErrLine = 470
                    'Math Data Channel only has one data set(Same as Meas Max data 
                    Call DllDXgetMathDataFile(handle, iChIndx, 0, iDataNum, iStartTime, iStart125ms, chDataMin(0), iValidRead)
                    intLocalErrLine = 480
                    For j = 0 To iValidRead - 1
                        intLocalErrLine = 490
                        dDatamin(j + 1, i) = chDataMin(j)
                        intLocalErrLine = 500
                    Next j
                    intLocalErrLine = 510
                End If

                intLocalErrLine = 520
                ' Wenn Alarmfile 
                If bEventFile = False Then

                    intLocalErrLine = 530

                    If iChNr <= 30 Then
                        intLocalErrLine = 540
                        Call DllDXgetMeasDataFile(handle, (iChNr - 1) * 2 + 1, 0, iDataNum, iStartTime, iStart125ms, chData(0), iValidRead)
                        intLocalErrLine = 550
                        For j = 0 To iValidRead - 1
                            intLocalErrLine = 560
                            dDatamax(j + 1, i) = chData(j)
                            intLocalErrLine = 570
                        Next
                        intLocalErrLine = 580
                    Else
                        intLocalErrLine = 590
                        'Math Data Channel only has one data set(Same as Meas Max data
                        Call DllDXgetMathDataFile(handle, (iChNr - 1) * 2 + 1, 0, iDataNum, iStartTime, iStart125ms, chDataMax(0), iValidRead)
                        intLocalErrLine = 600
                        For j = 0 To iValidRead - 1
                            intLocalErrLine = 610
                            dDatamax(j + 1, i) = chDataMax(j)
                            intLocalErrLine = 620
                        Next
                        intLocalErrLine = 630
                    End If
                    intLocalErrLine = 640
                End If
                intLocalErrLine = 650
                ' Row 0 of each column holds the channel number, which is why sample rows start at
                ' 1.
                dDatamin(0, i) = Val(sChIndex(i))
                intLocalErrLine = 660
                dDatamax(0, i) = Val(sChIndex(i))
                intLocalErrLine = 670
            Next
            intLocalErrLine = 680
            iValidRead = iValidNum
            intLocalErrLine = 690
            ' All sample times are read once, starting at data number 0, into the work arrays
            ' sized above.
            Call DllDXgetTimesFile(handle, 0, iDataNum, stimeSec(0), stime125(0), iValidRead)
            intLocalErrLine = 700
            intLocalErrLine = 710
            iValidRead = iValidNum
            intLocalErrLine = 720
            intLocalErrLine = 730
            ' j runs from 0 to iValidNum inclusive, one step more than the samples read, so sDate
            ' and the other string arrays need iValidNum + 1 slots and dDatamin and dDatamax need
            ' rows up to iValidNum + 1.
            For j = 0 To iValidRead
                intLocalErrLine = 740
                Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(stimeSec(j), stime125(j) * 125, dystartDataDateTime_Date, 0, timeAdjust, sDate(j), sTimeMsec(j), sTimeEasy(j), sTime(j), "", 0)
                intLocalErrLine = 750

                For iChN = 1 To iDataChIndx

                    intLocalErrLine = 760
                    ' Values of channels with a decimal point count of 0 stay as the raw integers.
                    If iDecPoint(iChN) > 0 Then

                        intLocalErrLine = 770
                        ' Left converts the Double to text first; a negative value has its sign
                        ' split off so that only digits get padded.
                        If Left(dDatamin(j + 1, iChN), 1) = "-" Then

                            intLocalErrLine = 780
                            sSign = "-"
                            intLocalErrLine = 790
                            ' Str gives '-1234' for -1234, and dropping the first character leaves
                            ' '1234' to pad.
                            sValue = "00000000000000000000" & Trim(Right(Str(dDatamin(j + 1, iChN)), Len(Str(dDatamin(j + 1, iChN))) - 1))

                            intLocalErrLine = 800
                        Else

                            intLocalErrLine = 810
                            sSign = ""
                            intLocalErrLine = 820
                            sValue = "00000000000000000000" & Trim(Str(dDatamin(j + 1, iChN)))

                            intLocalErrLine = 830
                        End If
                        intLocalErrLine = 840
                        ' Raw 1234 with 2 decimals becomes twenty zeros and '12', the separator,
                        ' then '34'; fkt_TrimNull shortens that to '012.34', and with the sign put
                        ' back -12.34 is stored. Raw 5 with 2 decimals gives '0.05'.
                        sValue = Left(sValue, Len(sValue) - iDecPoint(iChN)) & gl_sDecSeparator & Right(sValue, iDecPoint(iChN))

                        intLocalErrLine = 850
                        sValue = fkt_TrimNull(sValue)

                        intLocalErrLine = 860
                        dDatamin(j + 1, iChN) = sSign & sValue

                        intLocalErrLine = 870
                        ' The max series gets the same padding, separator and trimming as the min
                        ' series above.
                        If Left(dDatamax(j + 1, iChN), 1) = "-" Then

                            intLocalErrLine = 880
                            sSign = "-"
                            intLocalErrLine = 890
                            sValue = "00000000000000000000" & Trim(Right(Str(dDatamax(j + 1, iChN)), Len(Str(dDatamax(j + 1, iChN))) - 1))

                            intLocalErrLine = 900
                        Else
                            intLocalErrLine = 910
                            sSign = ""
                            intLocalErrLine = 920
                            sValue = "00000000000000000000" & Trim(Str(dDatamax(j + 1, iChN)))
                            intLocalErrLine = 930
                        End If
                        intLocalErrLine = 940
                        sValue = Left(sValue, Len(sValue) - iDecPoint(iChN)) & gl_sDecSeparator & Right(sValue, iDecPoint(iChN))
                        intLocalErrLine = 950
                        sValue = fkt_TrimNull(sValue)

                        intLocalErrLine = 960
                        dDatamax(j + 1, iChN) = sSign & sValue

                        intLocalErrLine = 970
                    End If
                    intLocalErrLine = 980
                Next
                intLocalErrLine = 990
            Next
            intLocalErrLine = 1000
            ' Only a file opened here is closed; a handle passed in stays open.
            If lhandle = 0 Then
                Call DXcloseReadFile(handle)
            End If
            intLocalErrLine = 1010
        Catch ex As Exception
            If lhandle = 0 Then
                Call DXcloseReadFile(handle)
            End If
            intLocalErrLine = 1020
            dy_sErrorMessage = "Error line: " & CStr(Err.Erl)
            intLocalErrLine = 1030
            clsLog.Eventlog("AdvRptExcelV2.DllDXFileAccess.DXGetMeasData", dy_sErrorMessage & vbNewLine & ex.ToString, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            intLocalErrLine = 1040
        End Try
    End Sub

    ''' <summary>
    ''' Reads the header of sFileName, lists it as tab-separated lines in obj_lstbox and
    ''' returns the same values as a {name, value} array. On error it lists the log text line by
    ''' line in the list box and returns Nothing.
    ''' </summary>
    Friend Function fkt_ReadDXFileInfo(ByRef sFileName As String, ByRef obj_lstbox As ListBox) As Array

        Dim sbErrorInfo As StringBuilder
        Dim iHandle As Integer
        Dim crcStatus As Integer

        Dim sFileType As String
        Dim sDeviceType As String
        Dim sSerialNo As String
        Dim sFileMessage As String
        Dim lMeasChannelCount As Integer
        Dim lMathChannelCount As Integer
        Dim lExtChannelCount As Integer
        Dim lValidDataCount As Integer
        Dim sStartTime As String
        Dim sEndTime As String
        Dim sStartTimeEasy As String
        Dim sEndTimeEasy As String
        Dim sSampleRate As String
        Dim sTimeCorrect As String
        Dim sTriggerDateTime As String
        Dim sTriggerDate As String
        Dim sTriggerTime As String
        Dim lTriggerNo As Integer
        Dim lUserInfo As Integer
        Dim sStartUser As String
        Dim sStopUser As String
        Dim sStartedBy As String
        Dim sStoppedBy As String
        Dim sStartingCond As String
        Dim sDividingCond As String
        Dim lGroupNum As Integer
        Dim lChInGrpNum As Integer
        Dim sGroupName As String
        Dim lAlarmNum As Integer
        Dim lEventNum As Integer
        Dim lBlockNum As Integer
        Dim lAlarmON As Integer
        Dim lAlarmLevels As Integer
        Dim lBatchFlag As Integer
        Dim sBatchApplication As String
        Dim sBatchSupervisor As String
        Dim sBatchManager As String
        Dim sBatchName As String
        Dim lBatchNo As Integer
        Dim sBatchCommentUser As String
        Dim sBatchCommentTime As String
        Dim sBatchComment1 As String
        Dim sBatchComment2 As String
        Dim sBatchComment3 As String

        Dim intLocalErrLine As Integer = 10
        sbErrorInfo = New StringBuilder
        intLocalErrLine = 20
        sbErrorInfo.Append("DllDXFileAccess.fkt_ReadDXFileInfo").AppendLine()
        intLocalErrLine = 30
        sbErrorInfo.Append(sFileName).AppendLine()
        intLocalErrLine = 40

        'File Info
        intLocalErrLine = 50
        intLocalErrLine = 60
        ' Every string output is set to '' before the Try, so the rows built after DXGetInfo show
        ' '' for any value it did not set.
        sFileType = ""
        intLocalErrLine = 70
        sDeviceType = ""
        intLocalErrLine = 80
        sSerialNo = ""
        intLocalErrLine = 90
        sFileMessage = ""
        intLocalErrLine = 100
        intLocalErrLine = 110
        intLocalErrLine = 120
        intLocalErrLine = 130
        intLocalErrLine = 140
        sStartTime = ""
        intLocalErrLine = 150
        sEndTime = ""
        intLocalErrLine = 160
        sStartTimeEasy = ""
        intLocalErrLine = 170
        sEndTimeEasy = ""
        intLocalErrLine = 180
        sSampleRate = ""
        intLocalErrLine = 190
        sTimeCorrect = ""
        intLocalErrLine = 200
        sTriggerDateTime = ""
        intLocalErrLine = 210
        sTriggerDate = ""
        intLocalErrLine = 220
        sTriggerTime = ""
        intLocalErrLine = 230
        intLocalErrLine = 240
        intLocalErrLine = 250
        sStartUser = ""
        intLocalErrLine = 260
        sStopUser = ""
        intLocalErrLine = 270
        sStartedBy = ""
        intLocalErrLine = 280
        sStoppedBy = ""
        intLocalErrLine = 290
        sStartingCond = ""
        intLocalErrLine = 300
        sDividingCond = ""
        intLocalErrLine = 310
        intLocalErrLine = 320
        intLocalErrLine = 330
        sGroupName = ""
        intLocalErrLine = 340
        intLocalErrLine = 350
        intLocalErrLine = 360
        intLocalErrLine = 370
        intLocalErrLine = 380
        intLocalErrLine = 390
        intLocalErrLine = 400
        sBatchApplication = ""
        intLocalErrLine = 410
        sBatchSupervisor = ""
        intLocalErrLine = 420
        sBatchManager = ""
        intLocalErrLine = 430
        sBatchName = ""
        intLocalErrLine = 440
        intLocalErrLine = 450
        sBatchCommentUser = ""
        intLocalErrLine = 460
        sBatchCommentTime = ""
        intLocalErrLine = 470
        sBatchComment1 = ""
        intLocalErrLine = 480
        sBatchComment2 = ""
        intLocalErrLine = 490
        sBatchComment3 = ""
        intLocalErrLine = 500
        Try
            intLocalErrLine = 510
            ' The file is opened once here and the handle passed on, so DXGetInfo reads through it
            ' without opening or closing; a return other than DllDX_FILE_OK is raised as an
            ' IOException and handled below.
            Dim iRet As Integer = DllDXopenReadFile(sFileName, iHandle)
            If iRet <> DllDX_FILE_OK Then Throw New IO.IOException("DllDXopenReadFile returned " & CStr(iRet))

            intLocalErrLine = 520
            Call DXGetInfo(iHandle, sFileName, crcStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, lBatchFlag, sBatchApplication, sBatchSupervisor, sBatchManager, sBatchName, lBatchNo, sBatchCommentUser, sBatchCommentTime, sBatchComment1, sBatchComment2, sBatchComment3, sStartTimeEasy, sEndTimeEasy)

            intLocalErrLine = 530
            ' The handle is closed before the list box is filled, as everything after works on the
            ' returned strings.
            Call DXcloseReadFile(iHandle)

            intLocalErrLine = 540

            Dim arInfoValues(,) As String
            Dim objListItems As ListBox.ObjectCollection
            objListItems = obj_lstbox.Items

            intLocalErrLine = 550
            ' The list is cleared only on this success path; on a failure the error lines are
            ' added after any items already shown.
            objListItems.Clear()
            intLocalErrLine = 560

            ' Any CRC status above 0 adds the damaged-file row first; 0 and the unknown status -1
            ' add none.
            If crcStatus > 0 Then
                intLocalErrLine = 570
                objListItems.Add("" & vbTab & "File damaged!")
                intLocalErrLine = 580
            End If
            intLocalErrLine = 590
            objListItems.Add("File Type: " & vbTab & sFileType)
            intLocalErrLine = 600
            objListItems.Add("Device Type: " & vbTab & sDeviceType)
            intLocalErrLine = 610
            objListItems.Add("Serial No: " & vbTab & sSerialNo)
            intLocalErrLine = 620
            objListItems.Add("File Message: " & vbTab & sFileMessage)
            intLocalErrLine = 630
            objListItems.Add("Meas. Ch. Count: " & vbTab & lMeasChannelCount.ToString)
            intLocalErrLine = 640
            objListItems.Add("Math. Ch. Count: " & vbTab & lMathChannelCount.ToString)
            intLocalErrLine = 650
            objListItems.Add("Data Count: " & vbTab & lValidDataCount.ToString)
            intLocalErrLine = 660
            objListItems.Add("Start Time: " & vbTab & sStartTime)
            intLocalErrLine = 670
            objListItems.Add("End Time: " & vbTab & sEndTime)
            intLocalErrLine = 680
            ' Rows for the extended channel count, the start and stop users and the batch block
            ' appear only when their count or flag is positive, while the returned array always
            ' carries all 36 entries.
            If lExtChannelCount > 0 Then
                objListItems.Add("Ext. Channel: " & vbTab & lExtChannelCount.ToString)
            End If
            intLocalErrLine = 690
            objListItems.Add("Alarm Num.: " & vbTab & lAlarmNum.ToString)
            intLocalErrLine = 700
            objListItems.Add("Event Num.: " & vbTab & lEventNum.ToString)
            intLocalErrLine = 710
            objListItems.Add("Sampling Int.: " & vbTab & sSampleRate)
            intLocalErrLine = 720
            objListItems.Add("Time Correct.: " & vbTab & sTimeCorrect)
            intLocalErrLine = 730
            objListItems.Add("Trigger Time: " & vbTab & sTriggerTime)
            intLocalErrLine = 740
            objListItems.Add("Trigger No: " & vbTab & lTriggerNo.ToString)
            intLocalErrLine = 750
            If lUserInfo > 0 Then

                intLocalErrLine = 760
                objListItems.Add("Start User: " & vbTab & sStartUser)
                intLocalErrLine = 770
                objListItems.Add("Stop User: " & vbTab & sStopUser)
                intLocalErrLine = 780
            End If

            intLocalErrLine = 790
            objListItems.Add("Started by: " & vbTab & sStartedBy)
            intLocalErrLine = 800
            objListItems.Add("Stopped by: " & vbTab & sStoppedBy)
            intLocalErrLine = 810
            objListItems.Add("Starting Cond.: " & vbTab & sStartingCond)
            intLocalErrLine = 820
            objListItems.Add("Dividing Cond.: " & vbTab & sDividingCond)
            intLocalErrLine = 830
            objListItems.Add("Group Name: " & vbTab & sGroupName)

            intLocalErrLine = 840
            If lBatchFlag > 0 Then
                intLocalErrLine = 850
                objListItems.Add("")
                intLocalErrLine = 860
                objListItems.Add("Application : " & vbTab & sBatchApplication)
                intLocalErrLine = 870
                objListItems.Add("Supervisor : " & vbTab & sBatchSupervisor)
                intLocalErrLine = 880
                objListItems.Add("Manager : " & vbTab & sBatchManager)
                intLocalErrLine = 890
                objListItems.Add("Batch Name: " & vbTab & sBatchName)
                intLocalErrLine = 900
                objListItems.Add("Batch No: " & vbTab & vbTab & lBatchNo.ToString)
                intLocalErrLine = 910
                objListItems.Add("Comment User: " & vbTab & sBatchCommentUser)
                intLocalErrLine = 920
                objListItems.Add("Comment Time: " & vbTab & sBatchCommentTime)
                intLocalErrLine = 930
                objListItems.Add("Comment 1: " & vbTab & sBatchComment1)
                intLocalErrLine = 940
                objListItems.Add("Comment 2: " & vbTab & sBatchComment2)
                intLocalErrLine = 950
                objListItems.Add("Comment 3: " & vbTab & sBatchComment3)
                intLocalErrLine = 960
                objListItems.Add("")
                intLocalErrLine = 970
            End If

            intLocalErrLine = 980
            objListItems = Nothing

            intLocalErrLine = 990
            ' Row keys are the local variable names except 'blockNum' and 'alarmLevels', which
            ' lack the l prefix; callers look values up by these exact strings.
            arInfoValues = {
                {"sFileType", sFileType},
                {"sDeviceType", sDeviceType},
                {"sSerialNo", sSerialNo},
                {"sFileMessage", sFileMessage},
                {"lMeasChannelCount", lMeasChannelCount.ToString},
                {"lMathChannelCount", lMathChannelCount.ToString},
                {"lValidDataCount", lValidDataCount.ToString},
                {"sStartTime", sStartTime},
                {"sEndTime", sEndTime},
                {"sStartTimeEasy", sStartTimeEasy},
                {"sEndTimeEasy", sEndTimeEasy},
                {"blockNum", lBlockNum.ToString},
                {"lAlarmNum", lAlarmNum.ToString},
                {"alarmLevels", lAlarmLevels.ToString},
                {"lEventNum", lEventNum.ToString},
                {"sSampleRate", sSampleRate},
                {"sTimeCorrect", sTimeCorrect},
                {"sTriggerTime", sTriggerTime},
                {"lTriggerNo", lTriggerNo.ToString},
                {"sStartUser", sStartUser},
                {"sStopUser", sStopUser},
                {"sStartedBy", sStartedBy},
                {"sStoppedBy", sStoppedBy},
                {"sStartingCond", sStartingCond},
                {"sDividingCond", sDividingCond},
                {"sGroupName", sGroupName},
                {"sBatchApplication", sBatchApplication},
                {"sBatchSupervisor", sBatchSupervisor},
                {"sBatchManager", sBatchManager},
                {"sBatchName", sBatchName},
                {"lBatchNo", lBatchNo.ToString},
                {"sBatchCommentUser", sBatchCommentUser},
                {"sBatchCommentTime", sBatchCommentTime},
                {"sBatchComment1", sBatchComment1},
                {"sBatchComment2", sBatchComment2},
                {"sBatchComment3", sBatchComment3}}

            intLocalErrLine = 1000
            Return arInfoValues
        Catch ex As Exception
            intLocalErrLine = 1020
            If iHandle = 0 Then
                Call DXcloseReadFile(iHandle)
            End If
            intLocalErrLine = 1030
            sbErrorInfo.Append("Error line: " & CStr(Err.Erl)).AppendLine()
            intLocalErrLine = 1040
            sbErrorInfo.Append(ex.ToString).AppendLine()
            intLocalErrLine = 1050
            clsLog.Eventlog(sbErrorInfo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

            intLocalErrLine = 1060
            Dim objListItems As ListBox.ObjectCollection
            objListItems = obj_lstbox.Items
            intLocalErrLine = 1070
            Dim arErrormsg() As String
            ' AppendLine ends each log line with a carriage return and line feed, so splitting on
            ' the line feed leaves each item with a trailing carriage return and adds a final
            ' empty item.
            arErrormsg = Split(sbErrorInfo.ToString(), vbLf)
            intLocalErrLine = 1080
            For Each sline As String In arErrormsg
                intLocalErrLine = 1090
                objListItems.Add(sline)
                intLocalErrLine = 1100
            Next
            intLocalErrLine = 1110
            objListItems = Nothing

            intLocalErrLine = 1120
            Return Nothing
        End Try

    End Function

#Region "Old File Access Sub"

    ''' <summary>
    ''' Sets every ti_ tag field except ti_R to an empty string; DXGetFileElements calls it first,
    ''' so tags it does not fill come out empty, and ti_R is set by that method on its own.
    ''' </summary>
    Friend Sub sub_clearFormatTags()

        ti_O = ""

        ti_B = ""
        ti_C = ""
        ti_C1 = ""
        ti_C2 = ""
        ti_C3 = ""
        ti_L = ""
        ti_LL = ""
        ti_LLL = ""
        ti_LLLL = ""
        ti_F = ""
        ti_DD = ""
        ti_MM = ""
        ti_YY = ""
        ti_YYYY = ""
        ti_HH = ""
        ti__mm = ""
        ti_SS = ""
        ti_S = ""
        ti_1 = ""
        ti_2 = ""
        ti_3 = ""
        ti_4 = ""
        ti_5 = ""
        ti_6 = ""
        ti_7 = ""
        ti_8 = ""
        ti_9 = ""
        ti_10 = ""
        ti_11 = ""
        ti_12 = ""
        ti_13 = ""
        ti_14 = ""
        ti_15 = ""
        ti_16 = ""
        ti_17 = ""
        ti_18 = ""
        ti_19 = ""
        ti_20 = ""
        ti_21 = ""
        ti_22 = ""
        ti_23 = ""
        ti_24 = ""
        ti_25 = ""
        ti_26 = ""
        ti_27 = ""
        ti_28 = ""
        ti_29 = ""
        ti_30 = ""
        ti_31 = ""
        ti_32 = ""
        ti_33 = ""
        ti_34 = ""
        ti_35 = ""
        ti_36 = ""
    End Sub

#End Region

#Region "not clear functions."
    ''' <summary>
    ''' Converts milliseconds since midnight of dy_sStartDate into date and time strings and returns
    ''' them parsed as a Date. A value of a full day, 86400000, or more is not split: it resets the
    ''' ByRef milliseconds to 0, moves dy_sStartDate to the next day and yields midnight of that
    ''' day, whatever the excess.
    ''' </summary>
    Friend Function fkt_MsecToTime(ByRef dy_lTimeInMsec As Integer, ByRef dy_sStartDate As String, Optional ByRef sDate As String = "", Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "", Optional ByRef sDateTime As String = "") As Date

        Dim dy_iHour As Integer
        Dim dy_iMin As Integer
        Dim dy_iSekond As Integer
        Dim sHour As String
        Dim sMin As String
        Dim sSec As String
        Dim iMsec As Short
        Dim dDate_Date As Date

        Dim dy_lRestMs As Integer

        If dy_lTimeInMsec >= 86400000 Then

            dy_lTimeInMsec = 0
            sHour = "00"
            sMin = "00"
            sSec = "00"
            iMsec = 0
            ' The start date is parsed with CDate, one day is added through its OLE Automation
            ' value, and the new date text replaces dy_sStartDate for the caller.
            dDate_Date = Date.FromOADate(CDate(dy_sStartDate).ToOADate + 1)
            sDate = String.Format(CStr(dDate_Date), "Short Date")
            dy_sStartDate = sDate
        Else

            ' Example: 3723004 ms gives 1 hour with 123004 ms left, then 2 minutes with 3004 ms
            ' left, then 3 seconds and 4 ms, so '01:02:03.004'.
            dy_iHour = dy_lTimeInMsec \ 3600000

            dy_lRestMs = dy_lTimeInMsec Mod 3600000

            sHour = dy_iHour.ToString("0#")

            dy_iMin = dy_lRestMs \ 60000

            dy_lRestMs = dy_lRestMs Mod 60000

            sMin = dy_iMin.ToString("0#")

            dy_iSekond = dy_lRestMs \ 1000

            dy_lRestMs = dy_lRestMs Mod 1000

            sSec = dy_iSekond.ToString("0#")

            iMsec = dy_lRestMs
            sDate = dy_sStartDate
        End If

        sTimeMsec = iMsec.ToString("000")
        ' As in DisplayTime, String.Format returns the text unchanged; here the parts are already
        ' zero-padded by the '0#' format.
        sTimeEasy = String.Format(sHour & ":" & sMin & ":" & sSec, "Long Time")
        sTime = sTimeEasy & "." & sTimeMsec
        ' CDate parses with the current culture and raises InvalidCastException for text it can't
        ' read.
        fkt_MsecToTime = CDate(sDate & " " & sTime)

    End Function

#End Region

#Region "DXGetMeasDataEx"

    ''' <summary>
    ''' Returns one cls_ListMeasurementValues per channel and sample, ordered by channel and then
    ''' sample index, for all channels or for those chosen by sIncludeChannel or sExcludeChannel. It
    ''' also resizes sDate, sTime, sTimeEasy and sTimeMsec to iValidNum + 1 slots and fills the
    ''' first iValidNum from the sample times. Values are scaled by mod_function.AddDecimal with the
    ''' channel's decimal point count and, for normal files, split into min and max series. With
    ''' bDemoVersion, which defaults to True, every fifth sample from the first on is masked.
    ''' </summary>
    Friend Function DXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String,
                                    ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String,
                                    Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing,
                                    Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)

        Dim sb_errorInfo As StringBuilder
        Dim acls As cls_ListMeasurementValues
        Dim larr_ListMeasurementValues As List(Of cls_ListMeasurementValues)
        Dim handle As Integer
        Dim iValidNum As Integer
        Dim iChannelIndex As Integer
        Dim i As Integer
        Dim j As Integer
        Dim iStartTime As Integer
        Dim iStart125ms As Integer
        Dim iChannelCount As Short

        Dim measChNum As Integer
        Dim mathChNum As Integer
        Dim validNum As Integer
        Dim blockNum As Integer
        Dim eventNum As Integer
        Dim alarmNum As Integer
        Dim extChNum As Integer
        Dim triggerNo As Integer
        Dim rate As Integer
        Dim rate125ms As Integer
        Dim triggerTime As Integer
        Dim trigTime125ms As Integer
        Dim alarmON As Integer
        Dim alarmLevels As Integer
        Dim crcStatus As Integer
        Dim tHardName As FixedLengthString

        Dim intLocalErrLine As Integer = 10
        sb_errorInfo = New StringBuilder
        intLocalErrLine = 20
        sb_errorInfo.Append("DllDXFileAccess.DXGetMeasDataEx").AppendLine()
        intLocalErrLine = 30
        sb_errorInfo.Append(sFileName).AppendLine()
        intLocalErrLine = 40
        intLocalErrLine = 50
        larr_ListMeasurementValues = New List(Of cls_ListMeasurementValues)
        intLocalErrLine = 60
        intLocalErrLine = 70
        intLocalErrLine = 80
        intLocalErrLine = 90
        intLocalErrLine = 100
        intLocalErrLine = 110
        intLocalErrLine = 120
        intLocalErrLine = 130
        intLocalErrLine = 140
        intLocalErrLine = 150
        intLocalErrLine = 160
        intLocalErrLine = 170
        intLocalErrLine = 180
        intLocalErrLine = 190
        intLocalErrLine = 200
        intLocalErrLine = 210
        intLocalErrLine = 220
        intLocalErrLine = 230
        intLocalErrLine = 240
        intLocalErrLine = 250
        intLocalErrLine = 260
        intLocalErrLine = 270
        intLocalErrLine = 280
        intLocalErrLine = 290
        intLocalErrLine = 300
        tHardName = New FixedLengthString(DllDX_FILE_HARDNAME_BUF_NUM)
        intLocalErrLine = 310

        Dim bEventFile As Boolean
        Dim arChIndex() As String
        Dim arDecPoint() As Integer
        Dim arChType() As Integer
        Dim arChannelName() As String
        Dim arChannelTag() As String
        Dim arChannelTagComment() As String
        Dim arChannelUnit() As String
        Dim sChannelName As String
        Dim iChannelNo As Integer
        Dim iChCounter As Integer
        Dim fileId As Byte
        Dim startDataNo As Integer
        Dim endDataNo As Integer
        Dim startDataTime As Integer
        Dim start125ms As Integer
        Dim endDataTime As Integer
        Dim end125ms As Integer
        Dim timeAdjust As Integer
        Dim startFactor As Integer
        Dim stopFactor As Integer
        Dim iMeasChannels As Integer
        Dim iMathChannels As Integer
        Dim iExtChannels As Integer
        Dim lstChannels As List(Of String)
        Dim arChannelNo() As Integer
        Dim iChannelType As Integer
        Dim iChannelDataType As Integer
        Dim sChId As FixedLengthString
        Dim sTag As FixedLengthString
        Dim sUnit As FixedLengthString
        Dim sTagID As FixedLengthString
        Dim iDecPoint As Integer
        Dim dDataMin() As Double
        Dim dDataMax() As Double
        Dim chDataLongMin() As Integer
        Dim chDataLongMax() As Integer
        Dim chData() As Short
        Dim stimeSec() As Integer
        Dim lTimeInSec() As Integer
        Dim stime125() As Integer
        Dim sDateTime() As String
        Dim iValidRead As Integer
        Dim dystartDataDateTime_Date As Date
        Dim iDataChIndx As Integer
        Dim iChNr As Short

        Try
            handle = lhandle
            If lhandle = 0 Then
                Call DllDXopenReadFile(sFileName, handle)
            End If
            intLocalErrLine = 330
            bEventFile = False
            intLocalErrLine = 400
            ' Only bEventFile is taken from the type check; event files hold one series per
            ' channel, normal files two.
            Call DXgetTypeFile(sFileName, bEventFile)
            intLocalErrLine = 460
            ' The selection arrays start with one slot each before any channel is chosen.
            ReDim arChIndex(0)
            intLocalErrLine = 470
            ReDim arDecPoint(0)
            intLocalErrLine = 480
            ReDim arChType(0)
            intLocalErrLine = 490
            ReDim arChannelName(0)
            intLocalErrLine = 500
            ReDim arChannelTag(0)
            intLocalErrLine = 510
            ReDim arChannelTagComment(0)
            intLocalErrLine = 520
            ReDim arChannelUnit(0)
            intLocalErrLine = 530
            intLocalErrLine = 540
            intLocalErrLine = 550
            iChCounter = -1
            intLocalErrLine = 560
            intLocalErrLine = 570
            intLocalErrLine = 580
            intLocalErrLine = 590
            intLocalErrLine = 600
            intLocalErrLine = 610
            intLocalErrLine = 620
            intLocalErrLine = 630
            intLocalErrLine = 640
            intLocalErrLine = 650
            intLocalErrLine = 660
            Call DllDXgetFileCnctInfoHandle(handle, fileId, startDataNo, endDataNo, startDataTime, start125ms, endDataTime, end125ms, timeAdjust, startFactor, stopFactor)
            intLocalErrLine = 670
            ' The header gives the sample count used for every channel and the channel total that
            ' the selection loops walk.
            Call DllDXgetInfoFile(handle, measChNum, mathChNum, validNum, blockNum, rate, rate125ms, triggerNo, triggerTime, trigTime125ms, alarmON, alarmLevels, eventNum, tHardName.Value, crcStatus, alarmNum, extChNum)
            intLocalErrLine = 680
            iValidNum = validNum
            intLocalErrLine = 690
            iMeasChannels = measChNum
            intLocalErrLine = 700
            iMathChannels = mathChNum
            intLocalErrLine = 710
            iExtChannels = IIf(extChNum >= 0, extChNum, 0)
            intLocalErrLine = 720
            intLocalErrLine = 730
            intLocalErrLine = 740
            intLocalErrLine = 750
            intLocalErrLine = 760
            sChId = New FixedLengthString(DllDX_FILE_CHID_BUF_NUM)
            intLocalErrLine = 770
            sTag = New FixedLengthString(DllDX_FILE_TAG_BUF_NUM)
            intLocalErrLine = 780
            sUnit = New FixedLengthString(DllDX_FILE_UNIT_BUF_NUM)
            intLocalErrLine = 790
            sTagID = New FixedLengthString(DllDX_FILE_TAGID_BUF_NUM)
            intLocalErrLine = 800
            intLocalErrLine = 810
            ' With neither list given, every channel from index 0 up to the total is taken.
            If IsNothing(sIncludeChannel) And IsNothing(sExcludeChannel) Then
                iChCounter = -1
                intLocalErrLine = 820
                For i = 0 To iMathChannels + iMeasChannels + iExtChannels - 1
                    intLocalErrLine = 830
                    iChannelIndex = i
                    intLocalErrLine = 840
                    Call DllDXgetChDataInfoFile(handle, iChannelIndex, iChannelType, iChannelDataType, sChId.Value, sTag.Value, sTagID.Value, sUnit.Value, iDecPoint)
                    intLocalErrLine = 850
                    sChannelName = fkt_StrFilter(sChId.Value, cNumbers & cLetters & cSigns, True)
                    intLocalErrLine = 860
                    ' The channel number comes from the last two characters of the filtered ID,
                    ' e.g. '012' gives 12; the selection lists are matched against this number.
                    iChannelNo = Val(Right(sChannelName, 2))
                    intLocalErrLine = 870
                    iChCounter += 1
                    intLocalErrLine = 880
                    ' Each kept channel grows the parallel arrays by one slot, so slot iChCounter
                    ' of every array describes the same channel.
                    ReDim Preserve arChIndex(iChCounter)
                    intLocalErrLine = 890
                    ReDim Preserve arDecPoint(iChCounter)
                    intLocalErrLine = 900
                    ReDim Preserve arChType(iChCounter)
                    intLocalErrLine = 910
                    ReDim Preserve arChannelNo(iChCounter)
                    intLocalErrLine = 920
                    arChannelNo(iChCounter) = iChannelNo
                    intLocalErrLine = 930
                    arChIndex(iChCounter) = iChannelIndex
                    intLocalErrLine = 940
                    arChType(iChCounter) = iChannelType
                    intLocalErrLine = 950
                    arDecPoint(iChCounter) = iDecPoint
                    intLocalErrLine = 960
                    ReDim Preserve arChannelName(iChCounter)
                    intLocalErrLine = 970
                    arChannelName(iChCounter) = sChannelName
                    intLocalErrLine = 980
                    ReDim Preserve arChannelTag(iChCounter)
                    intLocalErrLine = 990
                    ' arChannelTag is filled from the tag ID buffer and arChannelTagComment from
                    ' the tag text.
                    arChannelTag(iChCounter) = fkt_StrFilter(sTagID.Value, cNumbers & cLetters & cSigns, True)
                    intLocalErrLine = 1000
                    ReDim Preserve arChannelTagComment(iChCounter)
                    intLocalErrLine = 1010
                    arChannelTagComment(iChCounter) = fkt_StrFilter(sTag.Value, cNumbers & cLetters & cSigns, True)
                    intLocalErrLine = 1020
                    ReDim Preserve arChannelUnit(iChCounter)
                    intLocalErrLine = 1030
                    arChannelUnit(iChCounter) = fkt_StrFilter(sUnit.Value, cNumbers & cLetters & cSigns, True)
                    intLocalErrLine = 1040
                Next
                intLocalErrLine = 1050
            End If
            intLocalErrLine = 1060
            ' The include list is turned into strings by clsConvert.ConvArray2ListObject and
            ' compared with iChannelNo.ToString, so an entry '5' selects channel 5 but '05'
            ' matches nothing.
            If Not IsNothing(sIncludeChannel) Then
                intLocalErrLine = 1070
                iChCounter = -1
                intLocalErrLine = 1080
                lstChannels = clsConvert.ConvArray2ListObject(sIncludeChannel)
                intLocalErrLine = 1090
                ' This loop runs i from 1 and uses i - 1, covering the same indexes 0 to total - 1
                ' as the first pass.
                For i = 1 To iMathChannels + iMeasChannels + iExtChannels
                    intLocalErrLine = 1100
                    iChannelIndex = i - 1
                    intLocalErrLine = 1110
                    Call DllDXgetChDataInfoFile(handle, iChannelIndex, iChannelType, iChannelDataType, sChId.Value, sTag.Value, sTagID.Value, sUnit.Value, iDecPoint)
                    intLocalErrLine = 1120
                    sChannelName = fkt_StrFilter(sChId.Value, cNumbers & cLetters & cSigns, True)
                    intLocalErrLine = 1130
                    iChannelNo = Val(Right(sChannelName, 2))
                    intLocalErrLine = 1140
                    If lstChannels.Contains(iChannelNo.ToString) Then
                        intLocalErrLine = 1150
                        iChCounter += 1
                        intLocalErrLine = 1160
                        ReDim Preserve arChIndex(iChCounter)
                        intLocalErrLine = 1170
                        ReDim Preserve arDecPoint(iChCounter)
                        intLocalErrLine = 1180
                        ReDim Preserve arChType(iChCounter)
                        intLocalErrLine = 1190
                        ReDim Preserve arChannelNo(iChCounter)
                        intLocalErrLine = 1200
                        arChannelNo(iChCounter) = iChannelNo
                        intLocalErrLine = 1210
                        arChIndex(iChCounter) = iChannelIndex
                        intLocalErrLine = 1220
                        arChType(iChCounter) = iChannelType
                        intLocalErrLine = 1230
                        arDecPoint(iChCounter) = iDecPoint
                        intLocalErrLine = 1240
                        ReDim Preserve arChannelName(iChCounter)
                        intLocalErrLine = 1250
                        arChannelName(iChCounter) = sChannelName
                        intLocalErrLine = 1260
                        ReDim Preserve arChannelTag(iChCounter)
                        intLocalErrLine = 1270
                        arChannelTag(iChCounter) = fkt_StrFilter(sTagID.Value, cNumbers & cLetters & cSigns, True)
                        intLocalErrLine = 1280
                        ReDim Preserve arChannelTagComment(iChCounter)
                        intLocalErrLine = 1290
                        arChannelTagComment(iChCounter) = fkt_StrFilter(sTag.Value, cNumbers & cLetters & cSigns, True)
                        intLocalErrLine = 1300
                        ReDim Preserve arChannelUnit(iChCounter)
                        intLocalErrLine = 1310
                        arChannelUnit(iChCounter) = fkt_StrFilter(sUnit.Value, cNumbers & cLetters & cSigns, True)
                        intLocalErrLine = 1320
                    End If
                    intLocalErrLine = 1330
                Next
                intLocalErrLine = 1340
            End If
            intLocalErrLine = 1350
            ' The exclude pass also starts again at slot 0, so when both lists are given its
            ' selection overwrites the include selection.
            If Not IsNothing(sExcludeChannel) Then
                intLocalErrLine = 1360
                iChCounter = -1
                intLocalErrLine = 1370
                lstChannels = clsConvert.ConvArray2ListObject(sExcludeChannel)
                intLocalErrLine = 1380
                For i = 1 To iMathChannels + iMeasChannels + iExtChannels
                    intLocalErrLine = 1390
                    iChannelIndex = i - 1
                    intLocalErrLine = 1400
                    Call DllDXgetChDataInfoFile(handle, iChannelIndex, iChannelType, iChannelDataType, sChId.Value, sTag.Value, sTagID.Value, sUnit.Value, iDecPoint)
                    intLocalErrLine = 1410
                    sChannelName = fkt_StrFilter(sChId.Value, cNumbers & cLetters & cSigns, True)
                    intLocalErrLine = 1420
                    iChannelNo = Val(Right(sChannelName, 2))
                    intLocalErrLine = 1430
                    ' A channel is kept when its number, as text, is not in the exclude list.
                    If Not lstChannels.Contains(iChannelNo.ToString) Then
                        intLocalErrLine = 1440
                        iChCounter += 1
                        intLocalErrLine = 1450
                        ReDim Preserve arChIndex(iChCounter)
                        intLocalErrLine = 1460
                        ReDim Preserve arDecPoint(iChCounter)
                        intLocalErrLine = 1470
                        ReDim Preserve arChType(iChCounter)
                        intLocalErrLine = 1480
                        ReDim Preserve arChannelNo(iChCounter)
                        intLocalErrLine = 1490
                        arChannelNo(iChCounter) = iChannelNo
                        intLocalErrLine = 1500
                        arChIndex(iChCounter) = iChannelIndex
                        intLocalErrLine = 1510
                        arChType(iChCounter) = iChannelType
                        intLocalErrLine = 1520
                        arDecPoint(iChCounter) = iDecPoint
                        intLocalErrLine = 1530
                        ReDim Preserve arChannelName(iChCounter)
                        intLocalErrLine = 1540
                        arChannelName(iChCounter) = sChannelName
                        intLocalErrLine = 1550
                        ReDim Preserve arChannelTag(iChCounter)
                        intLocalErrLine = 1560
                        arChannelTag(iChCounter) = fkt_StrFilter(sTagID.Value, cNumbers & cLetters & cSigns, True)
                        intLocalErrLine = 1570
                        ReDim Preserve arChannelTagComment(iChCounter)
                        intLocalErrLine = 1580
                        arChannelTagComment(iChCounter) = fkt_StrFilter(sTag.Value, cNumbers & cLetters & cSigns, True)
                        intLocalErrLine = 1590
                        ReDim Preserve arChannelUnit(iChCounter)
                        intLocalErrLine = 1600
                        arChannelUnit(iChCounter) = fkt_StrFilter(sUnit.Value, cNumbers & cLetters & cSigns, True)
                        intLocalErrLine = 1610
                    End If
                    intLocalErrLine = 1620
                Next
                intLocalErrLine = 1630
            End If
            intLocalErrLine = 1640
            ' The channel count is the length of arChIndex, which has at least the one slot it was
            ' created with.
            iChannelCount = arChIndex.Length
            intLocalErrLine = 1650
            ' Every work and output array gets iValidNum + 1 slots; the loops below use the first
            ' iValidNum of them.
            ReDim dDataMin(iValidNum)
            intLocalErrLine = 1660
            ReDim dDataMax(iValidNum)
            intLocalErrLine = 1670
            ReDim chDataLongMin(iValidNum)
            intLocalErrLine = 1680
            ReDim chDataLongMax(iValidNum)
            intLocalErrLine = 1690
            ReDim chData(iValidNum)
            intLocalErrLine = 1700
            intLocalErrLine = 1710
            ReDim stimeSec(iValidNum)
            intLocalErrLine = 1720
            intLocalErrLine = 1730
            ReDim lTimeInSec(iValidNum)
            intLocalErrLine = 1740
            intLocalErrLine = 1750
            ReDim stime125(iValidNum)
            intLocalErrLine = 1760
            intLocalErrLine = 1770
            intLocalErrLine = 1780
            ReDim sDate(iValidNum)
            intLocalErrLine = 1790
            ReDim sTime(iValidNum)
            intLocalErrLine = 1800
            ReDim sTimeEasy(iValidNum)
            intLocalErrLine = 1810
            ReDim sTimeMsec(iValidNum)
            intLocalErrLine = 1820
            intLocalErrLine = 1830
            ReDim sDateTime(iValidNum)
            intLocalErrLine = 1840
            intLocalErrLine = 1850
            intLocalErrLine = 1860
            intLocalErrLine = 1870
            iValidRead = iValidNum
            intLocalErrLine = 1880
            ' The same variable serves as the requested count and the ByRef valid count for the
            ' time read.
            Call DllDXgetTimesFile(handle, 0, iValidRead, stimeSec(0), stime125(0), iValidRead)
            intLocalErrLine = 1890
            intLocalErrLine = 1900
            For j = 0 To iValidNum - 1
                intLocalErrLine = 1910
                ' The 125 ms count goes in as milliseconds, so count 3 gives 375.
                Call DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(stimeSec(j), stime125(j) * 125, dystartDataDateTime_Date, 0, timeAdjust, sDate(j), sTime(j), sTimeEasy(j), sDateTime(j), sTimeMsec(j), lTimeInSec(j))
                intLocalErrLine = 1920
                intLocalErrLine = 1930
            Next
            iDataChIndx = 0
            intLocalErrLine = 1940
            For i = 0 To iChannelCount - 1
                intLocalErrLine = 1950
                iDataChIndx = arChIndex(i)
                ' Normal files store two series per channel, so channel index 3 reads data index 6
                ' for the min series and, after the increment below, 7 for the max; event files
                ' read index 3 once.
                iDataChIndx = IIf(bEventFile, iDataChIndx, iDataChIndx * 2 + 0)
                intLocalErrLine = 1960
                iChNr = arChannelNo(i)
                intLocalErrLine = 1970
                ' Channel numbers up to 30 read 16-bit measured data, higher ones 32-bit math data
                ' into the Integer buffers.
                If iChNr <= 30 Then
                    intLocalErrLine = 1980
                    Call DllDXgetMeasDataFile(handle, iDataChIndx, 0, iValidNum, iStartTime, iStart125ms, chData(0), iValidRead)
                    intLocalErrLine = 1990
                    For j = 0 To iValidNum - 1
                        intLocalErrLine = 2000
                        ' Min and max are both set from the first series here; normal files
                        ' replace the max from the second series below, while event files keep the
                        ' two equal.
                        dDataMin(j) = mod_function.AddDecimal(chData(j), arDecPoint(i))
                        intLocalErrLine = 2010
                        dDataMax(j) = mod_function.AddDecimal(chData(j), arDecPoint(i))
                        intLocalErrLine = 2020
                    Next
                    intLocalErrLine = 2030
                Else
                    intLocalErrLine = 2040
                    Call DllDXgetMathDataFile(handle, iDataChIndx, 0, iValidNum, iStartTime, iStart125ms, chDataLongMin(0), iValidRead)
                    intLocalErrLine = 2050
                    For j = 0 To iValidNum - 1
                        intLocalErrLine = 2060
                        dDataMin(j) = mod_function.AddDecimal(chDataLongMin(j), arDecPoint(i))
                        intLocalErrLine = 2070
                        dDataMax(j) = mod_function.AddDecimal(chDataLongMin(j), arDecPoint(i))
                        intLocalErrLine = 2080
                    Next
                    intLocalErrLine = 2090
                End If
                intLocalErrLine = 2100
                If Not bEventFile Then
                    iDataChIndx += 1
                    intLocalErrLine = 2110
                    If iChNr <= 30 Then
                        intLocalErrLine = 2120
                        Call DllDXgetMeasDataFile(handle, iDataChIndx, 0, iValidNum, iStartTime, iStart125ms, chData(0), iValidRead)
                        intLocalErrLine = 2130
                        For j = 0 To iValidNum - 1
                            intLocalErrLine = 2140
                            dDataMax(j) = mod_function.AddDecimal(chData(j), arDecPoint(i))
                            intLocalErrLine = 2150
                        Next
                        intLocalErrLine = 2160
                    Else
                        intLocalErrLine = 2170
                        Call DllDXgetMathDataFile(handle, iDataChIndx, 0, iValidNum, iStartTime, iStart125ms, chDataLongMax(0), iValidRead)
                        intLocalErrLine = 2180
                        For j = 0 To iValidNum - 1
                            intLocalErrLine = 2190
                            dDataMax(j) = mod_function.AddDecimal(chDataLongMax(j), arDecPoint(i))
                            intLocalErrLine = 2200
                        Next
                        intLocalErrLine = 2210
                    End If
                    intLocalErrLine = 2220
                End If
                intLocalErrLine = 2230
                For j = 0 To iValidNum - 1
                    intLocalErrLine = 2240
                    acls = New cls_ListMeasurementValues
                    intLocalErrLine = 2250
                    ' With bDemoVersion every sample whose index is divisible by 5, starting with
                    ' 0, gets 0 for both values and 'DEMO' in its date and time strings; the
                    ' shared string arrays stay masked for the later channels and for the caller
                    ' too.
                    If bDemoVersion And j Mod 5 = 0 Then
                        intLocalErrLine = 2260
                        dDataMin(j) = 0
                        intLocalErrLine = 2270
                        dDataMax(j) = 0
                        intLocalErrLine = 2280
                        sDate(j) = "DEMO"
                        intLocalErrLine = 2290
                        sDateTime(j) = "DEMO"
                        intLocalErrLine = 2300
                        sTime(j) = "DEMO"
                        intLocalErrLine = 2310
                        sTimeEasy(j) = "DEMO"
                        intLocalErrLine = 2320
                    End If
                    intLocalErrLine = 2330
                    ' AlarmStatus is 0 in every row, and ChannelIndex is the position in the
                    ' selection, not the file's channel index.
                    acls.AlarmStatus = 0
                    intLocalErrLine = 2340
                    acls.Channel = arChannelNo(i)
                    intLocalErrLine = 2350
                    acls.ChannelIndex = i
                    intLocalErrLine = 2360
                    acls.ValueMin = dDataMin(j)
                    intLocalErrLine = 2370
                    acls.ValueMax = dDataMax(j)
                    intLocalErrLine = 2380
                    acls.DecPoint = arDecPoint(i)
                    intLocalErrLine = 2390
                    acls.lTimeInSec = lTimeInSec(j)
                    intLocalErrLine = 2400
                    ' lTimeInMSec receives the raw 125 ms count from stime125, not the
                    ' milliseconds used for the date strings.
                    acls.lTimeInMSec = stime125(j)
                    intLocalErrLine = 2410
                    acls.sDate = sDate(j)
                    intLocalErrLine = 2420
                    acls.sDateTime = sDateTime(j)
                    intLocalErrLine = 2430
                    ' A masked row gets the current time as its DateTime; any other row is parsed
                    ' from sDateTime with the current culture.
                    acls.dtDateTime = If(sDateTime(j) = "DEMO", Now, DateTime.Parse(sDateTime(j)))
                    intLocalErrLine = 2440
                    acls.sTime = sTime(j)
                    intLocalErrLine = 2450
                    acls.sTimeEasy = sTimeEasy(j)
                    intLocalErrLine = 2460
                    acls.sTimeMsec = sTimeMsec(j)
                    intLocalErrLine = 2470
                    acls.MeasurementIndex = j
                    intLocalErrLine = 2480
                    acls.sChannelName = arChannelName(i)
                    intLocalErrLine = 2490
                    acls.sChannelTAG = arChannelTag(i)
                    intLocalErrLine = 2500
                    acls.sChannelTAGComment = arChannelTagComment(i)
                    intLocalErrLine = 2510
                    acls.sChannelUnit = arChannelUnit(i)
                    intLocalErrLine = 2520
                    larr_ListMeasurementValues.Add(acls)
                    intLocalErrLine = 2530
                    acls = Nothing
                    intLocalErrLine = 2540
                Next
                intLocalErrLine = 2550
            Next
            intLocalErrLine = 2570
        Catch ex As Exception
            intLocalErrLine = 2580
            sb_errorInfo.Append("i:" & i.ToString).AppendLine()
            intLocalErrLine = 2590
            sb_errorInfo.Append("j:" & j.ToString).AppendLine()
            intLocalErrLine = 2600
            sb_errorInfo.Append("iValidNum:" & iValidNum.ToString).AppendLine()
            intLocalErrLine = 2610
            sb_errorInfo.Append("Error line: " & CStr(Err.Erl)).AppendLine()
            intLocalErrLine = 2620
            sb_errorInfo.Append(ex.ToString).AppendLine()
            intLocalErrLine = 2630
            clsLog.Eventlog(sb_errorInfo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            intLocalErrLine = 2640
        End Try
        ' The handle is closed after the handler, so a failure part way still closes a file this
        ' function opened and returns the rows built so far.
        If lhandle = 0 Then
            Call DXcloseReadFile(handle)
        End If
        intLocalErrLine = 2650
        Return larr_ListMeasurementValues

    End Function

#End Region

End Module
