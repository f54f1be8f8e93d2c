Imports Xunit

''' <summary>
''' The MX reader (MXD) and the DL850 reader (WDF) through norviza.cls_data as frm_main calls them,
''' the MX time helpers, and files the readers cannot open.
''' </summary>
Public Class MXTests

    ''' <summary>
    ''' PathAllUserApplication points at the temp folder with a trailing separator, so the reader's
    ''' application path exists on any machine.
    ''' </summary>
    Private ReadOnly objData As New norviza.cls_data With {.PathAllUserApplication = IO.Path.GetTempPath() & IO.Path.DirectorySeparatorChar}

    Private Function DataFile(ByVal sName As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", sName)
    End Function

    ''' <summary>
    ''' Linear search of the key column. It returns Nothing when the key is absent, so a missing key
    ''' fails the equality check instead of throwing as a dictionary lookup would.
    ''' </summary>
    Private Function Row(ByVal arInfo As String(,), ByVal sKey As String) As String
        For i As Integer = 0 To arInfo.GetLength(0) - 1
            If arInfo(i, 0) = sKey Then Return arInfo(i, 1)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub MXInfoRows()
        Dim lb As New ListBox
        Dim arInfo As String(,) = CType(objData.cfkt_ReadMXFileInfo(DataFile("sample.mxd"), lb), String(,))
        Assert.Equal("2", Row(arInfo, "lMeasChannelCount"))
        Assert.Equal("10", Row(arInfo, "lValidDataCount"))
        Assert.Equal("S2T904711", Row(arInfo, "sSerialNo"))
        Dim sEnd As String = ""
        ' DisplayTimeMX formats seconds plus milliseconds the way the reader does, so the End Time
        ' expectation follows the local culture and time zone without a literal.
        Call norviza.DllMXFileAccess.DisplayTimeMX(1710489609, 250, sEnd)
        ' Take(6) pins the order of the first six rows, not just their presence.
        Assert.Equal({"File Type: " & vbTab & "MXD", "Device Type: " & vbTab & "MX100", "Serial No: " & vbTab & "S2T904711", "Meas. Ch. Count: " & vbTab & "2", "Math. Ch. Count: " & vbTab & "1", "Data Count: " & vbTab & "10"}, lb.Items.Cast(Of String).Take(6))
        Assert.Contains("End Time: " & vbTab & sEnd, lb.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub MXMeasurementRows()
        Dim sDate() As String = Nothing, sTime() As String = Nothing, sTimeEasy() As String = Nothing, sTimeMsec() As String = Nothing
        Dim lst As List(Of norviza.cls_ListMeasurementValues) = objData.cMXGetMeasDataEx(0, DataFile("sample.mxd"), sDate, sTime, sTimeEasy, sTimeMsec)
        Assert.Equal(30, lst.Count)
        ' channel 001, sample 1: min and max series with one decimal place
        Assert.Equal(21.4, lst(1).ValueMin)
        Assert.Equal(21.7, lst(1).ValueMax)
        Assert.Equal(New Date(2024, 3, 15, 8, 0, 1), lst(1).dtDateTime)
        ' demo masking of every fifth sample, in the shared date arrays too
        Assert.Equal(0.0, lst(5).ValueMin)
        Assert.Equal("DEMO", lst(5).sDateTime)
        Assert.Equal("DEMO", sDate(5))
        ' the math channel A031: one series in min and max; channel number from the ID
        Dim m As norviza.cls_ListMeasurementValues = lst(29)
        ' Index 29 is the last row, the third channel's sample 9. Here lTimeInMSec holds only the
        ' 250 ms part, matching sTimeMsec.
        Assert.Equal({2, 31, 1.0, 1.0, 9, 250L, "250"}, New Object() {m.ChannelIndex, m.Channel, m.ValueMin, m.ValueMax, m.MeasurementIndex, m.lTimeInMSec, m.sTimeMsec})
    End Sub

    <Fact>
    Public Sub DL850InfoRows()
        Dim lb As New ListBox
        Dim arInfo As String(,) = CType(objData.cfkt_ReadDL850FileInfo(DataFile("sample.wdf"), lb), String(,))
        Assert.Equal("4", Row(arInfo, "lMeasChannelCount"))
        Assert.Equal("100000", Row(arInfo, "lValidDataCount"))
        Assert.Equal("91K812345", Row(arInfo, "sSerialNo"))
        ' 100000 samples at 1000 S/s from 08:00:00.500 end 99.999 s later
        Dim sEnd As String = ""
        ' The start second plus 99.999 s gives the start second + 99 s + 999 ms, which is written
        ' as second + 100 with 499 ms after the 500 ms start fraction.
        Call norviza.DllMXFileAccess.DisplayTimeMX(1710489700, 499, sEnd)
        Assert.Contains("Device Type: " & vbTab & "DL850E", lb.Items.Cast(Of String))
        Assert.Contains("End Time: " & vbTab & sEnd, lb.Items.Cast(Of String))
        Assert.Contains("Sample Rate: " & vbTab & "1000 S/s", lb.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub DisplayTimeMXAndDateTimeToMsec()
        Dim sDateTime As String = "", sTime As String = "", sTimeMsec As String = ""
        Assert.Equal(New Date(2020, 9, 13, 12, 26, 40, 5), norviza.DllMXFileAccess.DisplayTimeMX(1600000000, 5, sDateTime, "", sTime, "", sTimeMsec))
        ' sTimeMsec is zero-padded to three digits, so 5 ms becomes 005.
        Assert.Equal("005", sTimeMsec)
        Assert.EndsWith(".005", sTime)
        Assert.EndsWith(sTime, sDateTime)
        ' 1 h + 2 min + 3 s + 4 ms = 3600000 + 120000 + 3000 + 4 = 3723004 ms. An unparsable
        ' string yields 0.
        Assert.Equal(3723004, norviza.DllMXFileAccess.fkt_DateTimeToMsec("01:02:03.004"))
        Assert.Equal(0, norviza.DllMXFileAccess.fkt_DateTimeToMsec("no time"))
    End Sub

    <Fact>
    Public Sub MissingOrForeignFileGivesErrorRows()
        Dim lb As New ListBox
        Dim sDate() As String = Nothing, sTime() As String = Nothing, sTimeEasy() As String = Nothing, sTimeMsec() As String = Nothing
        Assert.Null(objData.cfkt_ReadMXFileInfo(DataFile("missing.mxd"), lb))
        Assert.Contains(lb.Items.Cast(Of String), Function(s) s.Contains("returned -1"))
        Assert.Empty(objData.cMXGetMeasDataEx(0, DataFile("missing.mxd"), sDate, sTime, sTimeEasy, sTimeMsec))
        ' Clearing the rows keeps the -4 check from matching a row left over from the missing-file
        ' case.
        lb.Items.Clear()
        ' Handing the MXD sample to the DL850 info reader opens a real file of another kind, so
        ' the code is -4 rather than -1.
        Assert.Null(objData.cfkt_ReadDL850FileInfo(DataFile("sample.mxd"), lb))
        Assert.Contains(lb.Items.Cast(Of String), Function(s) s.Contains("returned -4"))
    End Sub

End Class
