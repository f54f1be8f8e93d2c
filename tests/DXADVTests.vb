Imports Xunit
Imports System.Windows.Forms

''' <summary>
''' DXADV files (DAE/DAD/DSE/DSD) through norviza.cls_data as frm_main calls it: info rows,
''' measurement rows, export of the setting lines, and the rules these rest on.
''' </summary>
Public Class DXADVTests

    Private ReadOnly sFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "sample.dsd")
    Private ReadOnly objData As New norviza.cls_data

    Private Shared Function Row(ByVal sInfo(,) As String, ByVal sName As String) As String
        For i As Integer = 0 To sInfo.GetUpperBound(0)
            If sInfo(i, 0) = sName Then Return sInfo(i, 1)
        Next
        Return Nothing
    End Function

    Private Shared Function TempDir() As String
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "dxadv" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    ''' <summary>
    ''' A copy of the sample with one piece of text replaced, alone in a new folder.
    ''' </summary>
    Private Function SampleWith(ByVal sOld As String, ByVal sNew As String) As String
        Dim sPath As String = IO.Path.Combine(TempDir(), "sample.dsd")
        IO.File.WriteAllText(sPath, IO.File.ReadAllText(sFile).Replace(sOld, sNew))
        Return sPath
    End Function

    <Fact>
    Public Sub InfoRowsOfADsdFile()
        Dim lst As New ListBox
        Dim sInfo(,) As String = CType(objData.cfkt_ReadDXADVFileInfo(sFile, lst), String(,))
        Assert.Equal("2", Row(sInfo, "lMeasChannelCount"))
        Assert.Equal("10", Row(sInfo, "lValidDataCount"))
        Assert.Equal("S5A812345", Row(sInfo, "sSerialNo"))
        Assert.Equal({"Miller", "Smith"}, {Row(sInfo, "sStartUser"), Row(sInfo, "sStopUser")})
        Assert.Contains("Device Type: " & vbTab & "DX1006", lst.Items.Cast(Of String))
        Assert.Contains("Batch Name: " & vbTab & "BATCH-7", lst.Items.Cast(Of String))
        Assert.Contains("Signature 1: " & vbTab & "Pass", lst.Items.Cast(Of String))
        ' The second text and signature comment are shorter than the first: nothing of the first stays.
        Assert.Contains("Text 2: " & vbTab & "Night", lst.Items.Cast(Of String))
        Assert.Contains("Signature 2: " & vbTab & "open", lst.Items.Cast(Of String))
        ' Below one second the interval keeps three fraction digits: 50 ms is 0.050 s.
        sInfo = CType(objData.cfkt_ReadDXADVFileInfo(SampleWith("interval=1500", "interval=50"), lst), String(,))
        Assert.Equal("0" & Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator & "050", Row(sInfo, "sSampleRate"))
    End Sub

    <Fact>
    Public Sub MeasurementRowsOfADsdFile()
        Dim sDate(), sTime(), sTimeEasy(), sTimeMsec() As String
        Dim lstRows = objData.cDXADVGetMeasDataEx(0, sFile, sDate, sTime, sTimeEasy, sTimeMsec)
        Assert.Equal(30, lstRows.Count)
        ' Sample 1 of each channel: linear with one decimal, log scale (10 ^ (raw / 1000)), math.
        Dim r1 = lstRows.Find(Function(y) y.Channel = 12 AndAlso y.MeasurementIndex = 1)
        Assert.Equal({21.7, 21.9}, {r1.ValueMin, r1.ValueMax})
        Assert.Equal("08:00:01.500", r1.sTime)
        Assert.Equal(1710489601, r1.lTimeInSec)
        Dim r2 = lstRows.Find(Function(y) y.Channel = 7 AndAlso y.MeasurementIndex = 1)
        Assert.Equal("7", r2.sChannelName)
        Assert.Equal(0.01, r2.ValueMin, 6)
        Assert.Equal(0.1, r2.ValueMax, 6)
        Dim r3 = lstRows.Find(Function(y) y.Channel = 101 AndAlso y.MeasurementIndex = 1)
        Assert.Equal({-10.0, -9.0}, {r3.ValueMin, r3.ValueMax})
        ' Demo version: samples 0, 5, ... are masked.
        Assert.Equal("DEMO", lstRows(5).sDateTime)
        Assert.Equal(0.0, lstRows(5).ValueMin)
        ' After a pause the last sample keeps its own time, not one more interval.
        lstRows = objData.cDXADVGetMeasDataEx(0, SampleWith(",1710489613", ",1710489700"), sDate, sTime, sTimeEasy, sTimeMsec)
        Assert.Equal("08:01:40.500", lstRows.Find(Function(y) y.Channel = 12 AndAlso y.MeasurementIndex = 9).sTime)
    End Sub

    <Fact>
    Public Sub MeasDataFillsTablesOfTheSampleCount()
        ' Rows 1 to n of the tables and elements 0 to n - 1 of the time arrays. The first and last
        ' sample share one time, so the times are rebuilt at the fixed step. No error is logged.
        Dim sSame As String = SampleWith(",1710489613", ",1710489600")
        Dim n As Integer = 10
        Dim sDate(n - 1), sTime(n - 1), sTimeEasy(n - 1), sTimeMsec(n - 1) As String
        Dim dMin(n, 3), dMax(n, 3) As Double
        Dim sAlarm(n, 3) As String
        sTime(0) = "28800000"
        sTimeEasy(0) = New Date(2024, 3, 15).ToShortDateString
        sTimeMsec(0) = "1500"
        Dim sLogPath As String = objData.PathAllUserApplication
        objData.PathAllUserApplication = IO.Path.GetDirectoryName(sSame) & IO.Path.DirectorySeparatorChar
        norviza.DllDXADVFileAccess.DXADVGetMeasData(0, sSame, {"", "0", "1", "2", ""}, n, {0, 1, 0, 1, 0}, sDate, sTime, sTimeEasy, sTimeMsec,
                                                    dMin, dMax, {0, 0, 0, 1, 0}, sAlarm, {0, 1, 4, 1, 0})
        objData.PathAllUserApplication = sLogPath
        Assert.Equal({24.0, 24.2}, {dMin(n, 1), dMax(n, 1)})
        Assert.Equal("08:00:13.500", sTime(n - 1))
        Assert.Empty(IO.Directory.GetFiles(IO.Path.GetDirectoryName(sSame), "*.log"))
    End Sub

    <Fact>
    Public Sub ExportWritesTheSettingLinesToNamePnl()
        Dim sOut As String = IO.Path.Combine(TempDir(), "NAME")
        Dim sWritten As String = objData.cDXADVExportSettingCommand(0, sFile, sOut)
        Assert.Equal(sOut & ".pnl", sWritten)
        Assert.Contains("EH12,SET,3,1.5,1.48", IO.File.ReadAllLines(sWritten))
        ' The file opened for the export is closed again: the next open gets the same handle.
        Dim h1, h2 As Integer
        norviza.DllDXADVFileAccess.DllDXADVOpenReadFile(sFile, h1)
        norviza.DllDXADVFileAccess.DllDXADVCloseFile(h1)
        objData.cDXADVExportSettingCommand(0, sFile, sOut)
        norviza.DllDXADVFileAccess.DllDXADVOpenReadFile(sFile, h2)
        norviza.DllDXADVFileAccess.DllDXADVCloseFile(h2)
        Assert.Equal(h1, h2)
    End Sub

    <Fact>
    Public Sub ExportKeepsAPnlExtensionInAnyCase()
        Dim sOut As String = IO.Path.Combine(TempDir(), "set.PNL")
        Assert.Equal(sOut, objData.cDXADVExportSettingCommand(0, sFile, sOut))
        Assert.True(IO.File.Exists(sOut))
    End Sub

    <Fact>
    Public Sub MissingFileGivesNoRows()
        Dim sDate(), sTime(), sTimeEasy(), sTimeMsec() As String
        objData.cDXADVGetMeasDataEx(0, sFile, sDate, sTime, sTimeEasy, sTimeMsec)
        Dim lstRows = objData.cDXADVGetMeasDataEx(0, sFile & ".missing", sDate, sTime, sTimeEasy, sTimeMsec)
        Assert.Empty(lstRows)
    End Sub

    <Fact>
    Public Sub RecorderTimeWithMilliseconds()
        Dim dt As Date
        Dim sDate As String = "", sTimeMsec As String = "", sMsec As String = ""
        Dim iUnix As Integer
        norviza.DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(1156330800, 7, dt, 0, 0, sDate, sTimeMsec, "", "", sMsec, iUnix)
        Assert.Equal(New DateTime(2006, 8, 23, 11, 0, 0, 7), dt)
        Assert.Equal("007", sMsec)
        Assert.EndsWith(":00.007", sTimeMsec)
        Assert.Equal(1156330800, iUnix)
    End Sub

End Class
