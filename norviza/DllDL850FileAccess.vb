Option Strict Off
Option Explicit On

Imports System.Text
Imports Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Reader module for DL850 waveform files (WDF) over the DllDL850FileAccess library, on the model
''' of the DX reader. Only the header is read: frm_main draws no chart for WDF.
''' </summary>
Module DllDL850FileAccess

    Friend Const DllDL850_FILE_OK As Short = 0
    Friend Const DllDL850_FILE_ERROR As Short = 1
    Friend Const DllDL850_FILE_NOT_EXIST As Short = -1         ' file does not exist
    Friend Const DllDL850_FILE_UNSUPPORT As Short = -4         ' format version unusable

    Friend Const DllDL850_FILE_HARDNAME_BUF_NUM As Short = 32      'Geraetename
    Friend Const DllDL850_FILE_SERIAL_BUF_NUM As Short = 16        'Seriennummer

    ''' <summary>
    ''' Declare without a character-set modifier marshals String arguments as ANSI. ByVal String
    ''' parameters are buffers the library fills (FixedLengthString.Value sized from the
    ''' constants above). chNum is the number of recorded channels, validNum the record length
    ''' per channel, sampleRate the samples per second; times are seconds since 1970 and
    ''' milliseconds.
    ''' </summary>
    Friend Declare Function DllDL850openReadFile Lib "DllDL850FileAccess" Alias "DllDL850openReadFile" (ByVal FileName As String, ByRef handle As Integer) As Integer
    Friend Declare Function DllDL850closeReadFile Lib "DllDL850FileAccess" Alias "DllDL850closeReadFile" (ByVal handle As Integer) As Integer
    Friend Declare Function DllDL850getInfoFile Lib "DllDL850FileAccess" Alias "DllDL850getInfoFile" (ByVal handle As Integer, ByVal hardName As String, ByVal serialNo As String, ByRef chNum As Integer, ByRef validNum As Integer, ByRef sampleRate As Double, ByRef startTime As Integer, ByRef startMsec As Integer, ByRef endTime As Integer, ByRef endMsec As Integer) As Integer

    ''' <summary>
    ''' Reads the header of sFileName, lists it as tab-separated lines in obj_lstbox and
    ''' returns the same values as a {name, value} array. A file that cannot be opened (missing,
    ''' or no DL850 file) and any other error list the log text line by line and return Nothing.
    ''' </summary>
    Friend Function fkt_ReadDL850FileInfo(ByRef sFileName As String, ByRef obj_lstbox As ListBox) As System.Array

        Dim sbErrorInfo As New StringBuilder
        Dim iHandle As Integer
        Dim iRet As Integer
        Dim tHardName As New FixedLengthString(DllDL850_FILE_HARDNAME_BUF_NUM)
        Dim tSerialNo As New FixedLengthString(DllDL850_FILE_SERIAL_BUF_NUM)
        Dim lMeasChannelCount As Integer
        Dim lValidDataCount As Integer
        Dim dSampleRate As Double
        Dim lStartTime As Integer
        Dim lStartMsec As Integer
        Dim lEndTime As Integer
        Dim lEndMsec As Integer
        Dim sStartTime As String = ""
        Dim sEndTime As String = ""

10:     sbErrorInfo.Append("DllDL850FileAccess.fkt_ReadDL850FileInfo").AppendLine()
20:     sbErrorInfo.Append(sFileName).AppendLine()
        Try
30:         iRet = DllDL850openReadFile(sFileName, iHandle)
40:         If iRet <> DllDL850_FILE_OK Then Throw New IO.IOException("DllDL850openReadFile returned " & CStr(iRet))
50:         Call DllDL850getInfoFile(iHandle, tHardName.Value, tSerialNo.Value, lMeasChannelCount, lValidDataCount, dSampleRate, lStartTime, lStartMsec, lEndTime, lEndMsec)
60:         Call DllDL850closeReadFile(iHandle)
70:         iHandle = 0
80:         Call DllMXFileAccess.DisplayTimeMX(lStartTime, lStartMsec, sStartTime)
90:         Call DllMXFileAccess.DisplayTimeMX(lEndTime, lEndMsec, sEndTime)

100:        Dim sDeviceType As String = Trim(fkt_StrFilter(tHardName.Value, cNumbers & cLetters & cSigns, True))
110:        Dim sSerialNo As String = Trim(fkt_StrFilter(tSerialNo.Value, cNumbers & cLetters & cSigns, True))
120:        Dim sSampleRate As String = CStr(dSampleRate) & " S/s"

130:        Dim objListItems As ListBox.ObjectCollection = obj_lstbox.Items
140:        objListItems.Clear()
150:        objListItems.Add("File Type: " & vbTab & "WDF")
160:        objListItems.Add("Device Type: " & vbTab & sDeviceType)
170:        objListItems.Add("Serial No: " & vbTab & sSerialNo)
180:        objListItems.Add("Ch. Count: " & vbTab & lMeasChannelCount.ToString)
190:        objListItems.Add("Data Count: " & vbTab & lValidDataCount.ToString)
200:        objListItems.Add("Start Time: " & vbTab & sStartTime)
210:        objListItems.Add("End Time: " & vbTab & sEndTime)
220:        objListItems.Add("Sample Rate: " & vbTab & sSampleRate)

230:        Return New String(,) {
                {"sFileType", "WDF"},
                {"sDeviceType", sDeviceType},
                {"sSerialNo", sSerialNo},
                {"lMeasChannelCount", lMeasChannelCount.ToString},
                {"lValidDataCount", lValidDataCount.ToString},
                {"sStartTime", sStartTime},
                {"sEndTime", sEndTime},
                {"sSampleRate", sSampleRate}}
        Catch ex As Exception
240:        If iHandle > 0 Then Call DllDL850closeReadFile(iHandle)
250:        sbErrorInfo.Append("Error line: " & CStr(Err.Erl)).AppendLine()
260:        sbErrorInfo.Append(ex.ToString).AppendLine()
270:        clsLog.Eventlog(sbErrorInfo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
280:        For Each sline As String In Split(sbErrorInfo.ToString(), vbLf)
290:            obj_lstbox.Items.Add(sline)
            Next
300:        Return Nothing
        End Try

    End Function

End Module
