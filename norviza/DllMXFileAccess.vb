Option Strict Off
Option Explicit On

Imports System.Text

''' <summary>
''' Reader module for MX files. The time and text helpers here are also called by the GX and
''' DXP readers.
''' </summary>
Module DllMXFileAccess

    ''' <summary>
    ''' Start of the data of one file: tsTime_Sec is the Unix time in seconds, tsTime_Msec the
    ''' milliseconds (0 to 999) and tsPntr_CurrentScan the number of channels read.
    ''' </summary>
    Friend Structure MemInfo
        Dim tsTime_Sec As Integer
        Dim tsTime_Msec As Integer
        Dim tsPntr_CurrentScan As Short
    End Structure

    ''' <summary>
    ''' Builds date and time display strings from a Unix time in seconds plus milliseconds and
    ''' returns the same moment as a Date, without time-zone conversion. For example, timeSec
    ''' 1600000000 and timeMsec 5 give 2020-09-13 12:26:40.005 and sTimeMsec "005".
    ''' </summary>
    Friend Function DisplayTimeMX(ByVal timeSec As Integer, ByVal timeMsec As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "", Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "") As Date

        Dim sbErrorInfo As New StringBuilder
        Dim dtTime As Date

10:     sbErrorInfo.Append("DllMXFileAccess.DisplayTimeMX").AppendLine()
20:     sbErrorInfo.Append("timeSec: " & CStr(timeSec) & " timeMsec: " & CStr(timeMsec)).AppendLine()
        Try
30:         dtTime = cls_convert.UnixTimestampToDateTime(timeSec).AddMilliseconds(timeMsec)
40:         sDate = dtTime.ToShortDateString
50:         sTimeEasy = dtTime.ToLongTimeString
60:         sTimeMsec = timeMsec.ToString("000")
70:         sTime = sTimeEasy & "." & sTimeMsec
80:         sDateTime = sDate & " " & sTime
        Catch ex As Exception
            sbErrorInfo.Append("Error line: " & CStr(Err.Erl)).AppendLine()
            sbErrorInfo.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sbErrorInfo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try

        Return dtTime

    End Function

    ''' <summary>
    ''' Returns the milliseconds since midnight of the time in sDateTime, the reverse of
    ''' fkt_MsecToTime. For example, "01:02:03.004" gives 3723004. Text that is no time is logged
    ''' and gives 0.
    ''' </summary>
    Friend Function fkt_DateTimeToMsec(ByVal sDateTime As String) As Integer

        Dim sbErrorInfo As New StringBuilder
        Dim lTimeInMsec As Integer = 0

10:     sbErrorInfo.Append("DllMXFileAccess.fkt_DateTimeToMsec").AppendLine()
20:     sbErrorInfo.Append(sDateTime).AppendLine()
        Try
30:         lTimeInMsec = CInt(CDate(sDateTime).TimeOfDay.TotalMilliseconds)
        Catch ex As Exception
            sbErrorInfo.Append("Error line: " & CStr(Err.Erl)).AppendLine()
            sbErrorInfo.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sbErrorInfo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try

        Return lTimeInMsec

    End Function

    ''' <summary>
    ''' Turns hex text into characters, two hex digits per character: "414243" gives "ABC". A last
    ''' single digit is ignored, so "0" gives "". On text that is no hex the error is logged and the
    ''' characters converted so far are returned.
    ''' </summary>
    Friend Function fkt_HEXtoASCII(ByVal sHex As String) As String

        Dim sbErrorInfo As New StringBuilder
        Dim sbText As New StringBuilder
        Dim i As Integer

10:     sbErrorInfo.Append("DllMXFileAccess.fkt_HEXtoASCII").AppendLine()
20:     sbErrorInfo.Append(sHex).AppendLine()
        Try
30:         For i = 1 To Len(sHex) - 1 Step 2
40:             sbText.Append(Chr(Convert.ToInt32(Mid(sHex, i, 2), 16)))
            Next
        Catch ex As Exception
            sbErrorInfo.Append("Error line: " & CStr(Err.Erl)).AppendLine()
            sbErrorInfo.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sbErrorInfo, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try

        Return sbText.ToString

    End Function

End Module
