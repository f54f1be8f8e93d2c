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
    End Sub

    <Fact>
    Public Sub ExportWritesTheSettingLinesToNamePnl()
        Dim sOut As String = IO.Path.Combine(TempDir(), "NAME")
        Dim sWritten As String = objData.cDXADVExportSettingCommand(0, sFile, sOut)
        Assert.Equal(sOut & ".pnl", sWritten)
        Assert.Contains("EH12,SET,3,1.5,1.48", IO.File.ReadAllLines(sWritten))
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
