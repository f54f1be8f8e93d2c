Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Runtime.InteropServices
Imports System.Text

Partial Module DllDXADVFileAccess

#Region "DLLImport"

    ''' <summary>
    ''' Splits a recorder time in seconds into year, month, day, hour, minute and second.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVtoDateTime", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVtoDateTime( _
        ByVal timeSec As Integer, _
        ByRef year As Integer, _
        ByRef month As Integer, _
        ByRef day As Integer, _
        ByRef hour As Integer, _
        ByRef minute As Integer, _
        ByRef second As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' Reads the file-wide header through an open handle. DXADVGetFileElements calls it right after
    ''' DllDXADVGetCnctInfo and uses only the two texts: hardName becomes ti_R and fileText becomes
    ''' ti_F, each passed through fkt_StrFilter. The numeric outputs land in the module fields of
    ''' the same names. VBByRefStr lets the DLL write into the caller's string and have the change
    ''' copied back. Every import here returns an Integer status, and the shown callers never check
    ''' it.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetCommonInfo", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetCommonInfo( _
        ByVal Handle As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef hardName As String, _
        ByRef dstFlag As Integer, _
        ByRef timeZone As Integer, _
        ByRef tagChannel As Integer, _
        ByRef logDigit As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef fileText As String, _
        ByRef langCode As Integer, _
        ByRef crcStatus As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' groupNum is the count of groups, read by index 0 to groupNum - 1.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetGroupNumInfo", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetGroupNumInfo( _
        ByVal Handle As Integer, _
        ByRef groupNum As Integer, _
        ByRef chNumPerGroup As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' Called once for each group index from 0 to groupNum - 1, with groupNum taken from
    ''' DllDXADVGetGroupNumInfo, so that call must come first. DXADVGetFileElements tests validFlag
    ''' as a Boolean, so any nonzero value counts as valid. For a valid group it stores the trimmed,
    ''' filtered name in ti_(groupIdx+1), so index 4 fills ti_5. The same name buffer is reused for
    ''' every group, so afterwards it holds the last group read.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetGroupInfo", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetGroupInfo( _
        ByVal Handle As Integer, _
        ByVal groupIdx As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef name As String, _
        ByRef channelNum As Integer, _
        ByRef groupNo As Integer, _
        ByRef validFlag As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' chIdx comes back negative for an empty slot of the group.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetGroupChInfo", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetGroupChInfo( _
        ByVal Handle As Integer, _
        ByVal groupIdx As Integer, _
        ByVal chIdxInGr As Integer, _
        ByRef chIdx As Integer, _
        ByRef show As Integer, _
        ByRef min As Double, _
        ByRef max As Double, _
        ByRef minPos As Integer, _
        ByRef maxPos As Integer, _
        ByRef tripASw As Integer, _
        ByRef tripBSw As Integer, _
        ByRef tripA As Double, _
        ByRef tripB As Double, _
        ByRef color As Integer, _
        ByRef yaxisShow As Integer, _
        ByRef yAxis As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' Reports channel counts through four ByRef outputs. The function result is not a count here,
    ''' unlike DllDXADVGetBatchDescriptionNum.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetChannelNumInfo", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetChannelNumInfo( _
        ByVal Handle As Integer, _
        ByRef totalNum As Integer, _
        ByRef measChNum As Integer, _
        ByRef mathChNum As Integer, _
        ByRef extChNum As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' batchValidFlag chooses the batch path in DXADVGetFileElements. A nonzero flag leads on to
    ''' DllDXADVGetBatchNames and the three DllDXADVGetBatchComment calls. Zero leaves ti_B, ti_L
    ''' and the comments empty and sets ti_LL to ti_LLLL to zero strings.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetBatchInfo", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetBatchInfo( _
        ByVal Handle As Integer, _
        ByRef startAction As Integer, _
        ByRef stopAction As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef startUser As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef stopUser As String, _
        ByRef batchValidFlag As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' batchLotNo is the number DXADVGetFileElements pads into ti_LL, ti_LLL and ti_LLLL, so a lot
    ''' number of 42 gives "42", "042" and "0042"; ti_L gets it unpadded. It is read only after
    ''' DllDXADVGetBatchInfo has reported a valid batch.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetBatchNames", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetBatchNames( _
        ByVal Handle As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef batchName As String, _
        ByRef batchLotNo As Integer, _
        ByRef batchLotNoDigit As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' commentNo is zero based, 0 to 2.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetBatchComment", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetBatchComment( _
        ByVal Handle As Integer, _
        ByVal commentNo As Integer, _
        ByRef cmtTime As Integer, _
        ByRef cmtmsec As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef userName As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef comment As String) _
        As Integer
    End Function

    ''' <summary>
    ''' Returns the count of batch description texts itself.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetBatchDescriptionNum", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetBatchDescriptionNum( _
        ByVal Handle As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' textIdx picks one title and text pair among the descriptions counted by
    ''' DllDXADVGetBatchDescriptionNum, whose count is its function result rather than a ByRef
    ''' output.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetBatchDescription", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetBatchDescription( _
        ByVal Handle As Integer, _
        ByVal textIdx As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef title As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef text As String) _
        As Integer
    End Function

    ''' <summary>
    ''' Puts the count of log entries into logNum. DllDXADVGetLogInfo takes a zero-based Index, so
    ''' with 3 entries the indices are 0, 1 and 2.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetLogNum", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetLogNum( _
        ByVal Handle As Integer, _
        ByRef logNum As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' Index is zero based. subLogNum is the count of sub entries read with DllDXADVGetSubLogInfo.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetLogInfo", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetLogInfo( _
        ByVal Handle As Integer, _
        ByVal Index As Integer, _
        ByRef logSerial As Integer, _
        ByRef logTime As Integer, _
        ByRef logmsec As Integer, _
        ByRef factor As Integer, _
        ByRef action As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef userName As String, _
        ByRef actionInfo1 As Integer, _
        ByRef actionInfo2 As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef actionInfoString As String, _
        ByRef subLogNum As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' Needs the subLogNum that DllDXADVGetLogInfo returned for the same logIdx, because subLogIdx
    ''' selects one of that entry's sub entries. Each call gives one serial number and one text.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetSubLogInfo", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetSubLogInfo( _
        ByVal Handle As Integer, _
        ByVal logIdx As Integer, _
        ByVal subLogIdx As Integer, _
        ByRef logSerial As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef subLogString As String) _
        As Integer
    End Function

    ''' <summary>
    ''' Count of signatures, read one at a time through the Index of DllDXADVGetSignatureInfo. The
    ''' log and login user calls follow the same count-then-index order.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetSignatureNum", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetSignatureNum( _
        ByVal Handle As Integer, _
        ByRef signatureNum As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' signTime and signmsec have the same seconds-plus-milliseconds shape as the alarm time that
    ''' DXADVGetAlarmInfo hands to DisplayTimeDXA.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetSignatureInfo", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetSignatureInfo( _
        ByVal Handle As Integer, _
        ByVal Index As Integer, _
        ByRef status As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef userName As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef comment As String, _
        ByRef signTime As Integer, _
        ByRef signmsec As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' Count of login users, which bounds the Index passed to DllDXADVGetLoginUserInfo.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetLoginUserNum", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetLoginUserNum( _
        ByVal Handle As Integer, _
        ByRef userNum As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' Returns one login user per Index. The three strings come back through VBByRefStr buffers,
    ''' like the string outputs of the other imports.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetLoginUserInfo", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetLoginUserInfo( _
        ByVal Handle As Integer, _
        ByVal Index As Integer, _
        ByRef loginMode As Integer, _
        ByRef signAuth As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef userName As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef userID As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef userPW As String, _
        ByRef pwStatus As Integer, _
        ByRef accStatus As Integer, _
        ByRef accLevel As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' Reads dataNum 16-bit values of channel chIdx from data index startIdx into the array whose
    ''' first element is passed as data. holdData 0 gives the minimum, 1 the maximum values.
    ''' dataTime and datamsec return the time of the sample at startIdx.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetShortData", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetShortData( _
        ByVal Handle As Integer, _
        ByVal chIdx As Integer, _
        ByVal startIdx As Integer, _
        ByVal holdData As Integer, _
        ByVal dataNum As Integer, _
        ByRef data As Short, _
        ByRef dataTime As Integer, _
        ByRef datamsec As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' As DllDXADVGetShortData, for channels with 32-bit values.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetLongData", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetLongData( _
        ByVal Handle As Integer, _
        ByVal chIdx As Integer, _
        ByVal startIdx As Integer, _
        ByVal holdData As Integer, _
        ByVal dataNum As Integer, _
        ByRef data As Integer, _
        ByRef dataTime As Integer, _
        ByRef datamsec As Integer) _
        As Integer
    End Function

    ''' <summary>
    ''' Reads dataNum alarm status bytes of channel chIdx from data index startIdx into the array
    ''' whose first element is passed as alarm.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVGetAlarmData", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVGetAlarmData( _
        ByVal Handle As Integer, _
        ByVal chIdx As Integer, _
        ByVal startIdx As Integer, _
        ByVal dataNum As Integer, _
        ByRef alarm As Byte) _
        As Integer
    End Function

    ''' <summary>
    ''' Writes the settings of the open file as a panel file (.pnl) to outFileName.
    ''' </summary>
    <DllImport("DllDXADVFileAccess", EntryPoint:="DllDXADVExportSettingCommand", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Friend Function DllDXADVExportSettingCommand( _
        ByVal Handle As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef outFileName As String) _
        As Integer
    End Function
#End Region

#Region "Dimension"

    ''' <summary>
    ''' DXADVGetFileElements fills these with DllDXADVtoDateTime from the file's startTime and then
    ''' formats them into ti_DD to ti_SS. As module fields, they are overwritten on each call and
    ''' hold the values of the last file read.
    ''' </summary>
    Private YY As Integer
    Private MM As Integer
    Private DD As Integer
    Private HH As Integer
    Private MI As Integer
    Private SS As Integer
    Private dy_sFileType As String

    ''' <summary>
    ''' Receive the numeric outputs of DllDXADVGetCommonInfo and are refreshed on every
    ''' DXADVGetFileElements call.
    ''' </summary>
    Private langCode As Integer
    Private tagChannel As Integer
    Private dstFlag As Integer
    Private timeZone As Integer
    Private logDigit As Integer
    Private crcStatus As Integer

    ''' <summary>
    ''' groupNum and chNumPerGroup come from DllDXADVGetGroupNumInfo, and groupNum is the loop bound
    ''' for group indices. channelNumInGroup, groupNo and groupValidFlag are overwritten for each
    ''' group, so after the loop they describe the last one.
    ''' </summary>
    Private groupNum As Integer
    Private chNumPerGroup As Integer
    Private channelNumInGroup As Integer
    Private groupNo As Integer
    Private groupValidFlag As Integer
    Private groupIdx As Integer
    Private chIdxInGr As Integer
    ''' <summary>
    ''' These match the outputs of DllDXADVGetGroupChInfo. A negative chIdx marks an empty slot, so
    ''' code using chIdx as a channel index must test its sign first.
    ''' </summary>
    Private chIdx As Integer
    Private show As Integer
    Private minPos As Integer
    Private maxPos As Integer
    Private tripASw As Integer
    Private tripBSw As Integer
    Private tripA As Double
    Private tripB As Double
    Private yaxisShow As Integer
    Private maxnum As Integer
    Private channelNo As Integer
    Private deciPos As Integer
    Private linearMin As Double
    Private linearMax As Double
    Private chColor As Integer

    ''' <summary>
    ''' Match the numeric outputs of DllDXADVGetLogInfo. subLogNum bounds the sub entries that
    ''' DllDXADVGetSubLogInfo reads for that log entry.
    ''' </summary>
    Private logSerial As Integer
    Private logTime As Integer
    Private logmsec As Integer
    Private factor As Integer
    Private actionInfo1 As Integer
    Private actionInfo2 As Integer
    Private subLogNum As Integer

    ''' <summary>
    ''' Match the numeric outputs of DllDXADVGetSignatureInfo.
    ''' </summary>
    Private status As Integer
    Private signTime As Integer
    Private signmsec As Integer

    ''' <summary>
    ''' DXADVGetAlarmInfo passes sTimeDate and sTimeTime ByRef to DisplayTimeDXA as its sDate and
    ''' sTime, then copies them to its own outputs. Because they are shared, they keep the last
    ''' alarm's values between calls.
    ''' </summary>
    Private sTimeDate As String
    Private sTimeTime As String
    Private sBatchCMMTusername As String

#End Region

#Region "help functions"
    ''' <summary>
    ''' Builds date and time display strings from a recorder time in seconds plus milliseconds and
    ''' returns the same moment as a Unix timestamp. sTime and sTimeEasy hold the time without the
    ''' milliseconds, which callers append themselves where they want them; sTimeMsec holds them
    ''' padded to three digits. Errors are logged by ConvertRecorderTimeInSecToDateTime.
    ''' </summary>
    Friend Function DisplayTimeDXA(ByVal timeSec As Integer, ByVal timemsec As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "", Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "") As Integer
        ' dDateTime only receives the converted moment for the call below and is not returned.
        Dim dDateTime As Date
        Dim dateTimeUnix As Integer

        ' The caller's ByRef strings are passed straight through, so
        ' ConvertRecorderTimeInSecToDateTime fills them in place. The literal "" fills a slot
        ' whose result is thrown away, and dateTimeUnix receives the Unix timestamp.
        Call ConvertRecorderTimeInSecToDateTime(timeSec, timemsec, dDateTime, 0, 0, sDate, "", sTime, sDateTime, sTimeMsec, dateTimeUnix)
        ' sTimeEasy gets exactly sTime, so both carry the same text.
        sTimeEasy = sTime

        ' Callers that use Call, as DXADVGetAlarmInfo does, drop this timestamp and keep only the
        ' strings.
        DisplayTimeDXA = dateTimeUnix
    End Function
#End Region

End Module
