''' <summary>
''' Declarations of the GX file-access library (GEV, GDS, GSE and GSD files) and the shared fields
''' that the calls fill. Every routine returns 0 on success. Handles come from DllGXFAOpenFile and
''' are released with DllGXFACloseFile. Indexes are zero based. Text comes back in the caller's
''' String buffer, which the library fills up to the buffer's current length, so the text fields
''' below start pre-sized with blanks.
''' </summary>
Module DllGXFileAccess

    ''' <summary>
    ''' A 64-bit value as two 32-bit halves, low first. Times are seconds since 1970 in low; the
    ''' serial numbers and the message group ID use the same layout.
    ''' </summary>
    Public Structure GXFATime64
        ''' <summary>
        ''' As a Structure with no layout attribute, the fields are laid out in declaration order,
        ''' so low sits at the lower address. To rebuild the 64-bit number, mask low before joining:
        ''' (CLng(high) &lt;&lt; 32) Or (CLng(low) And &amp;HFFFFFFFFL). Without the mask, low = -1
        ''' with high = 0 gives -1 instead of 4294967295.
        ''' </summary>
        Public low As Int32
        ''' <summary>
        ''' The library writes both halves of a GXFATime64 in one call. A high taken from one call
        ''' joined to a low from another gives a value that neither call returned.
        ''' </summary>
        Public high As Int32
    End Structure

    ''' <summary>
    ''' Declare without a character-set modifier marshals String arguments as ANSI. ByVal String
    ''' parameters are written into by the library, up to the length the string already has.
    ''' </summary>
    Friend Declare Function DllGXFAOpenFile Lib "DllGXFileAccess" Alias "DllGXFAOpenFile" (ByVal fileName As String, ByRef handle As Integer) As Integer
    ''' <summary>
    ''' Closing ends only the handle. Every Friend field below is module-level and keeps whatever
    ''' the last call wrote, so values read from a closed file stay readable until a later call
    ''' overwrites them.
    ''' </summary>
    Friend Declare Function DllGXFACloseFile Lib "DllGXFileAccess" Alias "DllGXFACloseFile" (ByVal handle As Integer) As Integer
    ''' <summary>
    ''' guid and fileguid are ByRef Byte, so passing guid(0) gives the library the array's storage
    ''' from that element on. Each time comes as a GXFATime64 of seconds plus a separate millisecond
    ''' Integer, and the milliseconds must be added on their own.
    ''' </summary>
    Friend Declare Function DllGXFAGetConnectInfo Lib "DllGXFileAccess" Alias "DllGXFAGetConnectInfo" (ByVal handle As Integer, ByRef fileSerial As Integer, ByRef fileType As Integer, ByRef guid As Byte, ByRef fileguid As Byte, ByVal hardwareID As String, ByRef timeChangeFlag As Integer, ByRef startSerial As GXFATime64, ByRef endSerial As GXFATime64, ByRef startTimeSec As GXFATime64, ByRef startTimeMsec As Integer, ByRef endTimeSec As GXFATime64, ByRef endTimeMsec As Integer, ByRef startFactor As Integer, ByRef endFactor As Integer) As Integer
    ''' <summary>
    ''' The library writes each String output only up to the length the string already has. Passing
    ''' the pre-sized modeCode (32) and fileHeader (64) therefore sets how much text can come back,
    ''' and text longer than the buffer is cut.
    ''' </summary>
    Friend Declare Function DllGXFAGetCommonInfo Lib "DllGXFileAccess" Alias "DllGXFAGetCommonInfo" (ByVal handle As Integer, ByVal modeCode As String, ByVal fileHeader As String, ByRef dataNum As Integer, ByRef scanInterval As Integer, ByRef dstFlag As Integer, ByRef timeZone As Integer, ByRef logDigit As Integer, ByRef crcStatus As Integer, ByRef trigIdx As Integer, ByRef trigTimeSec As GXFATime64, ByRef trigTimeMsec As Integer) As Integer
    Friend Declare Function DllGXFAGetUserActionInfo Lib "DllGXFileAccess" Alias "DllGXFAGetUserActionInfo" (ByVal handle As Integer, ByRef startAction As Integer, ByRef stopAction As Integer, ByVal startUser As String, ByVal stopUser As String) As Integer
    Friend Declare Function DllGXFAGetChannelNumInfo Lib "DllGXFileAccess" Alias "DllGXFAGetChannelNumInfo" (ByVal handle As Integer, ByRef measNum As Integer, ByRef mathNum As Integer, ByRef commNum As Integer) As Integer
    ''' <summary>
    ''' Four String outputs come back here, into buffers whose matching fields are sized 32, 32, 64
    ''' and 32 characters.
    ''' </summary>
    Friend Declare Function DllGXFAGetChannelInfo Lib "DllGXFileAccess" Alias "DllGXFAGetChannelInfo" (ByVal handle As Integer, ByVal chIdx As Integer, ByRef chType As Integer, ByRef dataType As Integer, ByRef deciPos As Integer, ByRef scaleFmt As Integer, ByRef linearMin As Integer, ByRef linearMax As Integer, ByRef logMin As Integer, ByRef logMax As Integer, ByRef chColor As Integer, ByVal channelName As String, ByVal tagNo As String, ByVal tagComment As String, ByVal unit As String, ByRef low As Integer, ByRef high As Integer) As Integer
    Friend Declare Function DllGXFAGetChannelCalibInfo Lib "DllGXFileAccess" Alias "DllGXFAGetChannelCalibInfo" (ByVal handle As Integer, ByVal chIdx As Integer, ByRef validFlag As Integer, ByRef elementNum As Integer) As Integer
    ''' <summary>
    ''' elementIdx runs from 0 to elementNum - 1, where elementNum comes from
    ''' DllGXFAGetChannelCalibInfo for the same chIdx.
    ''' </summary>
    Friend Declare Function DllGXFAGetChannelCalibValue Lib "DllGXFileAccess" Alias "DllGXFAGetChannelCalibValue" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal elementIdx As Integer, ByRef trueValue As Integer, ByRef measValue As Integer) As Integer
    Friend Declare Function DllGXFAGetGroupNum Lib "DllGXFileAccess" Alias "DllGXFAGetGroupNum" (ByVal handle As Integer, ByRef groupNum As Integer) As Integer
    Friend Declare Function DllGXFAGetGroupInfo Lib "DllGXFileAccess" Alias "DllGXFAGetGroupInfo" (ByVal handle As Integer, ByVal groupIdx As Integer, ByRef grpValidFlag As Integer, ByRef grpNo As Integer, ByRef chNumInGrp As Integer, ByVal groupName As String) As Integer
    ''' <summary>
    ''' One call returns one slot of one group. chIdxInGrp runs from 0 to chNumInGrp - 1, as given
    ''' by DllGXFAGetGroupInfo for the same groupIdx. Each slot carries four trip settings, each
    ''' made of a show flag, a colour and a value.
    ''' </summary>
    Friend Declare Function DllGXFAGetGroupChInfo Lib "DllGXFileAccess" Alias "DllGXFAGetGroupChInfo" (ByVal handle As Integer, ByVal groupIdx As Integer, ByVal chIdxInGrp As Integer, ByRef chIdxInFile As Integer, ByRef chShow As Integer, ByRef chMin As Integer, ByRef chMax As Integer, ByRef zoneMin As Integer, ByRef zoneMax As Integer, ByRef tripShow01 As Integer, ByRef tripColor01 As Integer, ByRef tripValue01 As Integer, ByRef tripShow02 As Integer, ByRef tripColor02 As Integer, ByRef tripValue02 As Integer, ByRef tripShow03 As Integer, ByRef tripColor03 As Integer, ByRef tripValue03 As Integer, ByRef tripShow04 As Integer, ByRef tripColor04 As Integer, ByRef tripValue04 As Integer, ByRef chColor As Integer, ByRef yAxisShow As Integer, ByRef yAxisType As Integer) As Integer
    Friend Declare Function DllGXFAGetAlarmNum Lib "DllGXFileAccess" Alias "DllGXFAGetAlarmNum" (ByVal handle As Integer, ByRef alarmNum As Integer) As Integer
    Friend Declare Function DllGXFAGetAlarmInfo Lib "DllGXFileAccess" Alias "DllGXFAGetAlarmInfo" (ByVal handle As Integer, ByVal alarmIdx As Integer, ByRef alarmSerial As Integer, ByRef alarmChIdx As Integer, ByRef alarmStatus As Integer, ByRef level As Integer, ByRef alarmType As Integer, ByRef dataIndex As Integer, ByRef alarmTimeSec As GXFATime64, ByRef alarmTimeMsec As Integer, ByRef mltBit As Integer) As Integer
    Friend Declare Function DllGXFAGetMessageNum Lib "DllGXFileAccess" Alias "DllGXFAGetMessageNum" (ByVal handle As Integer, ByRef messageNum As Integer) As Integer
    ''' <summary>
    ''' reserved is passed ByVal, so the library gets only a number and cannot write anything back
    ''' through it.
    ''' </summary>
    Friend Declare Function DllGXFAGetMessageInfo Lib "DllGXFileAccess" Alias "DllGXFAGetMessageInfo" (ByVal handle As Integer, ByVal msgIdx As Integer, ByRef msgNo As Integer, ByRef msgSerial As Integer, ByRef dataIndex As Integer, ByRef action As Integer, ByRef msgGroupID As GXFATime64, ByRef actTimeSec As GXFATime64, ByRef actTimeMsec As Integer, ByRef dataTimeSec As GXFATime64, ByRef dataTimeMsec As Integer, ByVal messageUser As String, ByVal message As String, ByVal reserved As Integer) As Integer
    Friend Declare Function DllGXFAGetImageNum Lib "DllGXFileAccess" Alias "DllGXFAGetImageNum" (ByVal handle As Integer, ByRef imageNum As Integer) As Integer
    Friend Declare Function DllGXFAGetLogNum Lib "DllGXFileAccess" Alias "DllGXFAGetLogNum" (ByVal handle As Integer, ByRef logNum As Integer) As Integer
    ''' <summary>
    ''' subLogNum bounds the subLogIdx given to DllGXFAGetSubLogInfo for the same logIdx, from 0 to
    ''' subLogNum - 1.
    ''' </summary>
    Friend Declare Function DllGXFAGetLogInfo Lib "DllGXFileAccess" Alias "DllGXFAGetLogInfo" (ByVal handle As Integer, ByVal logIdx As Integer, ByRef logSerial As Integer, ByRef logTimeSec As GXFATime64, ByRef logTimeMsec As Integer, ByRef logFactor As Integer, ByRef action As Integer, ByVal logUser As String, ByRef subLogNum As Integer, ByVal reserved As Integer) As Integer
    Friend Declare Function DllGXFAGetSubLogInfo Lib "DllGXFileAccess" Alias "DllGXFAGetSubLogInfo" (ByVal handle As Integer, ByVal logIdx As Integer, ByVal subLogIdx As Integer, ByVal subLog As String) As Integer
    Friend Declare Function DllGXFAGetSignatureNum Lib "DllGXFileAccess" Alias "DllGXFAGetSignatureNum" (ByVal handle As Integer, ByRef signatureNum As Integer) As Integer
    Friend Declare Function DllGXFAGetSignatureInfo Lib "DllGXFileAccess" Alias "DllGXFAGetSignatureInfo" (ByVal handle As Integer, ByVal signatureIdx As Integer, ByRef status As Integer, ByVal userName As String, ByVal groupName As String, ByVal comment As String, ByRef signTimeSec As GXFATime64, ByRef signTimeMsec As Integer) As Integer
    Friend Declare Function DllGXFAGetProcessType Lib "DllGXFileAccess" Alias "DllGXFAGetProcessType" (ByVal handle As Integer, ByRef processType As Integer) As Integer
    Friend Declare Function DllGXFAGetBatchInfo Lib "DllGXFileAccess" Alias "DllGXFAGetBatchInfo" (ByVal handle As Integer, ByRef batchUsedFlag As Integer, ByVal batchName As String, ByRef lotNo As Integer, ByRef lotNoDigit As Integer) As Integer
    Friend Declare Function DllGXFAGetBatchCommentNum Lib "DllGXFileAccess" Alias "DllGXFAGetBatchCommentNum" (ByVal handle As Integer, ByRef batchCommentNum As Integer) As Integer
    Friend Declare Function DllGXFAGetBatchComment Lib "DllGXFileAccess" Alias "DllGXFAGetBatchComment" (ByVal handle As Integer, ByVal commentIdx As Integer, ByRef batchTimeSec As GXFATime64, ByRef batchTimeMsec As Integer, ByVal batchUser As String, ByVal batchComment As String) As Integer
    Friend Declare Function DllGXFAGetBatchTextNum Lib "DllGXFileAccess" Alias "DllGXFAGetBatchTextNum" (ByVal handle As Integer, ByRef batchTextNum As Integer) As Integer
    Friend Declare Function DllGXFAGetBatchText Lib "DllGXFileAccess" Alias "DllGXFAGetBatchText" (ByVal handle As Integer, ByVal textIdx As Integer, ByVal batchTitle As String, ByVal batchText As String) As Integer
    Friend Declare Function DllGXFAGetLoginUserNum Lib "DllGXFileAccess" Alias "DllGXFAGetLoginUserNum" (ByVal handle As Integer, ByRef loginUserNum As Integer) As Integer
    ''' <summary>
    ''' Here pwd and pwdLen are Integer outputs. The Ex form below returns userID and pwd as String
    ''' buffers, together with the account fields.
    ''' </summary>
    Friend Declare Function DllGXFAGetLoginUserInfo Lib "DllGXFileAccess" Alias "DllGXFAGetLoginUserInfo" (ByVal handle As Integer, ByVal userIdx As Integer, ByRef level As Integer, ByRef userID As Integer, ByVal userName As String, ByRef pwd As Integer, ByRef pwdLen As Integer) As Integer
    Friend Declare Function DllGXFAGetLoginUserInfoEx Lib "DllGXFileAccess" Alias "DllGXFAGetLoginUserInfoEx" (ByVal handle As Integer, ByVal userIdx As Integer, ByRef loginMode As Integer, ByRef signInAuth As Integer, ByVal userName As String, ByVal userID As String, ByVal pwd As String, ByRef userOption As Integer, ByRef accountStatus As Integer, ByRef accountLevel As Integer) As Integer

    ''' <summary>
    ''' Sample readers: num samples of channel chIdx from sample beginIdx into the array whose first
    ''' element is passed as data. A sample is one value in an event file and a min/max pair in a
    ''' display file. realNum returns the number of samples delivered.
    ''' </summary>
    Friend Declare Function DllGXFAGetBoolData Lib "DllGXFileAccess" Alias "DllGXFAGetBoolData" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginIdx As Integer, ByVal num As Integer, ByRef data As Boolean, ByRef realNum As Integer) As Integer
    ''' <summary>
    ''' Despite its name, this reader's data parameter is Integer, the same as in
    ''' DllGXFAGetLongData, so both fill an Integer array. In a display file each sample is a
    ''' min/max pair, so reading num = 100 samples needs room for 200 elements.
    ''' </summary>
    Friend Declare Function DllGXFAGetShortData Lib "DllGXFileAccess" Alias "DllGXFAGetShortData" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginIdx As Integer, ByVal num As Integer, ByRef data As Integer, ByRef realNum As Integer) As Integer
    Friend Declare Function DllGXFAGetLongData Lib "DllGXFileAccess" Alias "DllGXFAGetLongData" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginIdx As Integer, ByVal num As Integer, ByRef data As Integer, ByRef realNum As Integer) As Integer
    ''' <summary>
    ''' Alarm data arrives as one Byte per value, so its buffer is a Byte array and cannot share the
    ''' Integer buffer used by the other readers.
    ''' </summary>
    Friend Declare Function DllGXFAGetAlarmData Lib "DllGXFileAccess" Alias "DllGXFAGetAlarmData" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginIdx As Integer, ByVal num As Integer, ByRef data As Byte, ByRef realNum As Integer) As Integer
    ''' <summary>
    ''' Status values use Integer elements, the same buffer type as the Short and Long readers.
    ''' </summary>
    Friend Declare Function DllGXFAGetStatus Lib "DllGXFileAccess" Alias "DllGXFAGetStatus" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginIdx As Integer, ByVal num As Integer, ByRef data As Integer, ByRef realNum As Integer) As Integer

    'GetCommonInfo
    Friend modeCode As String = Space(32)       'Geraetetyp
    Friend fileHeader As String = Space(64)     'Dateikopf-Text
    Friend dataNum As Integer                   'Anzahl Messwerte
    Friend scanInterval As Integer              'Abtastintervall in ms
    Friend dstFlag As Integer                   'Sommerzeit: 1 = ein
    ''' <summary>
    ''' To turn a UTC second count into local time, subtract gxTimeZone * 60. With -60 that adds
    ''' 3600 seconds, which is UTC +1.
    ''' </summary>
    Friend gxTimeZone As Integer                'Zeitzone in Minuten, Vorzeichen umgekehrt (-60 = UTC +1)
    Friend logDigit As Integer
    ''' <summary>
    ''' Test with &gt; 0. Zero and negative values do not count as damaged under that rule.
    ''' </summary>
    Friend crcStatus As Integer                 '> 0: Datei beschaedigt
    Friend trigIdx As Integer
    ''' <summary>
    ''' The trigger instant is trigTimeSec plus trigTimeMsec milliseconds. With low = 1000 and
    ''' trigTimeMsec = 250, that is 1000.25 seconds after 1970.
    ''' </summary>
    Friend trigTimeSec As GXFATime64
    Friend trigTimeMsec As Integer

    'GetConnectInfo
    Friend fileSerial As Integer
    ''' <summary>
    ''' The file type fixes the sample layout: 1 gives a min/max pair per sample and 2 gives single
    ''' values. It therefore decides whether the data buffers need twice num elements.
    ''' </summary>
    Friend fileType As Integer                  '1 = Display-Datei, 2 = Event-Datei
    ''' <summary>
    ''' An upper bound of 15 gives 16 bytes, the size of a GUID. The library fills them when guid(0)
    ''' is passed ByRef to DllGXFAGetConnectInfo.
    ''' </summary>
    Friend guid(15) As Byte
    Friend fileguid(15) As Byte
    ''' <summary>
    ''' The 32 blanks cap the returned serial text at 32 characters.
    ''' </summary>
    Friend hardwareID As String = Space(32)     'Seriennummer
    Friend timeChangeFlag As Integer
    ''' <summary>
    ''' Serial numbers use the GXFATime64 layout, so they are rebuilt with the same masked join as
    ''' times.
    ''' </summary>
    Friend startSerial As GXFATime64
    Friend endSerial As GXFATime64
    ''' <summary>
    ''' Start and end each pair a seconds value with a millisecond Integer. Comparing only the Sec
    ''' parts cannot order two events that fall within the same second.
    ''' </summary>
    Friend startTimeSec As GXFATime64
    Friend startTimeMsec As Integer
    Friend endTimeSec As GXFATime64
    Friend endTimeMsec As Integer
    Friend startFactor As Integer
    Friend endFactor As Integer

    'GetUserActionInfo
    Friend startAction As Integer
    Friend stopAction As Integer
    ''' <summary>
    ''' These two fields receive the user names that DllGXFAGetUserActionInfo writes into their
    ''' 32-blank buffers.
    ''' </summary>
    Friend startUser As String = Space(32)
    Friend stopUser As String = Space(32)

    'Anzahlen; messageNum nimmt auch Log-, Signatur-Anzahl und Prozesstyp auf
    Friend alarmNum As Integer
    Friend imageNum As Integer
    ''' <summary>
    ''' Several counts share this field, so each one must be copied before the next of those calls
    ''' replaces it.
    ''' </summary>
    Friend messageNum As Integer
    Friend measNum As Integer
    Friend mathNum As Integer
    Friend commNum As Integer
    ''' <summary>
    ''' Each sample reader writes realNum. It can be smaller than the requested num, and only the
    ''' first realNum samples of the buffer hold data from that call.
    ''' </summary>
    Friend realNum As Integer

    'GetGroupNum, GetGroupInfo, GetGroupChInfo
    Friend groupNum As Integer
    Friend grpValidFlag As Integer
    Friend grpNo As Integer
    ''' <summary>
    ''' This bounds chIdxInGrp for DllGXFAGetGroupChInfo on the same group: 0 to chNumInGrp - 1.
    ''' </summary>
    Friend chNumInGrp As Integer
    Friend groupName As String = Space(32)
    ''' <summary>
    ''' Check for a negative value before using this as chIdx in the channel and data calls, which
    ''' take zero-based indexes.
    ''' </summary>
    Friend chIdxInFile As Integer               '< 0: Platz ohne Kanal
    Friend chShow As Integer
    Friend chMin As Integer
    Friend chMax As Integer
    Friend zoneMin As Integer
    Friend zoneMax As Integer
    ''' <summary>
    ''' The trip fields come in four numbered sets, each filled from the matching show, colour and
    ''' value outputs of DllGXFAGetGroupChInfo.
    ''' </summary>
    Friend tripShow01 As Integer
    Friend tripColor01 As Integer
    Friend tripValue01 As Integer
    Friend tripShow02 As Integer
    Friend tripColor02 As Integer
    Friend tripValue02 As Integer
    Friend tripShow03 As Integer
    Friend tripColor03 As Integer
    Friend tripValue03 As Integer
    Friend tripShow04 As Integer
    Friend tripColor04 As Integer
    Friend tripValue04 As Integer
    Friend yAxisShow As Integer
    Friend yAxisType As Integer

    'GetChannelInfo
    Friend chType As Integer
    ''' <summary>
    ''' The value matches a sample reader by name: 1 goes with DllGXFAGetBoolData, 2 with
    ''' DllGXFAGetShortData, and any other value with DllGXFAGetLongData.
    ''' </summary>
    Friend dataType As Integer                  '1 = Bool, 2 = Short, sonst Long
    Friend deciPos As Integer
    Friend scaleFmt As Integer                  '1 = linear
    Friend linearMin As Integer
    Friend linearMax As Integer
    Friend logMin As Integer
    Friend logMax As Integer
    Friend chColor As Integer
    Friend channelName As String = Space(32)
    Friend tagNo As String = Space(32)
    Friend tagComment As String = Space(64)
    Friend unit As String = Space(32)
    Friend low As Integer
    Friend high As Integer

    'GetBatchInfo, GetBatchComment, GetBatchText
    Friend batchUsedFlag As Integer
    ''' <summary>
    ''' The batch name and comment get 64 characters, while the user and title get 32. These lengths
    ''' are the limits DllGXFAGetBatchInfo, DllGXFAGetBatchComment and DllGXFAGetBatchText can fill.
    ''' </summary>
    Friend batchName As String = Space(64)
    Friend batchCommentNum As Integer
    Friend batchTimeSec As GXFATime64
    Friend batchTimeMsec As Integer
    Friend batchUser As String = Space(32)
    Friend batchComment As String = Space(64)
    ''' <summary>
    ''' batchTextNum and batchCommentNum bound the zero-based textIdx and commentIdx passed to the
    ''' batch text and comment readers.
    ''' </summary>
    Friend batchTextNum As Integer
    Friend batchTitle As String = Space(32)
    Friend batchText As String = Space(64)

    'GetLogInfo
    Friend action As Integer

End Module
