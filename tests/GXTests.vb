Imports Xunit
Imports norviza

''' <summary>
''' GX files through norviza.cls_data, as frm_main calls the readers (demo default: samples 0, 5,
''' ... are masked), on the stand-in display file tests/data/sample.gds (recorder zone UTC+1 with
''' daylight saving, 2 measured channels and math channel CHA001), and the rules they rest on.
''' </summary>
Public Class GXTests

    Private ReadOnly objData As New cls_data

    Private Shared Function DataFile(ByVal sName As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", sName)
    End Function

    Private Function ReadValues(ByVal sFile As String) As List(Of cls_ListMeasurementValues)
        Dim sDate() As String = Nothing, sTime() As String = Nothing, sTimeEasy() As String = Nothing, sTimeMsec() As String = Nothing
        Return objData.cGXGetMeasDataEx(0, sFile, sDate, sTime, sTimeEasy, sTimeMsec)
    End Function

    ''' <summary>
    ''' A small stand-in event file (one value a sample) in the temp folder: 50 ms scan, channels
    ''' 0013 (short, with alarms and statuses) and 0003 (long), an invalid group 1 and group 2 with
    ''' channel 13 before channel 3.
    ''' </summary>
    Private Shared Function SmallEventFile() As String
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "gx" & System.Guid.NewGuid.ToString("N") & ".gev")
        IO.File.WriteAllLines(sFile, {"[header]", "format=GX", "fileType=2", "scanInterval=50",
                                      "[ch1]", "channelName=0013", "dataType=2", "data=0,0,5,6,7", "alarm=0,0,1,1,0", "status=0,0,3,4,5",
                                      "[ch2]", "channelName=0003", "dataType=3", "data=100,200,300,400,500",
                                      "[group1]", "grpValidFlag=0", "chIdxInFile=1",
                                      "[group2]", "groupName=PUMPS", "chIdxInFile=0,1"})
        Return sFile
    End Function

    Private Shared Function Value(ByVal lstValues As List(Of cls_ListMeasurementValues), ByVal iChannel As Integer, ByVal j As Integer) As cls_ListMeasurementValues
        Return lstValues.Single(Function(r) r.Channel = iChannel AndAlso r.MeasurementIndex = j)
    End Function

    <Fact>
    Public Sub GXInfoRowsAndKeyValueArray()
        Dim s_Listbox As New ListBox
        Dim arInfo As String(,) = CType(objData.cfkt_ReadGXFileInfo(DataFile("sample.gds"), s_Listbox), String(,))
        Dim lstRows As List(Of String) = s_Listbox.Items.Cast(Of Object).Select(Function(o) o.ToString.TrimEnd).ToList
        For Each sRow As String In {"File Type: " & vbTab & "Display File", "Device Type: " & vbTab & "GX20", "Serial No: " & vbTab & "S5T912345",
                                    "Meas. Ch. Count: " & vbTab & "2", "Math. Ch. Count: " & vbTab & "1", "Data Count: " & vbTab & "10",
                                    "Time Zone: " & vbTab & "-60", "Day Light active: " & vbTab & "1", "Started by: " & vbTab & "[KEY IN]",
                                    "Calibration Mode: " & vbTab & "ON", "Group Name: " & vbTab & "BOILER 3".PadRight(32) & " [3]",
                                    "Batch Name: " & vbTab & "B0815", "Comment 1: " & vbTab & "Charge 12 started", "Text 1: " & vbTab & "Steam 16 bar"}
            Assert.Contains(sRow, lstRows)
        Next
        Dim dicInfo = Enumerable.Range(0, arInfo.GetLength(0)).ToDictionary(Function(i) arInfo(i, 0), Function(i) arInfo(i, 1).Trim)
        Assert.Equal("2", dicInfo("lMeasChannelCount"))
        Assert.Equal("10", dicInfo("lValidDataCount"))
        Assert.Equal("S5T912345", dicInfo("sSerialNo"))
        Assert.Equal({"OPERATOR1", "OPERATOR2"}, {dicInfo("sStartUser"), dicInfo("sStopUser")})
        ' start 08:00:00.250 UTC and 9 samples of 500 ms, shown at the recorder's UTC+1
        Dim dtStart As New DateTime(2024, 3, 15, 9, 0, 0)
        Assert.Equal(dtStart.ToShortDateString & " " & dtStart.ToLongTimeString, dicInfo("sStartTime"))
        Assert.Equal(dtStart.ToShortDateString & " " & dtStart.AddSeconds(4).ToLongTimeString, dicInfo("sEndTime"))
        ' a scan interval under 100 ms keeps its leading zero: 50 ms is 0.050 s
        objData.cfkt_ReadGXFileInfo(SmallEventFile(), s_Listbox)
        Assert.Contains("Sampling Int.: " & vbTab & "0" & mod_globalvariable.gl_sDecSeparator & "050", s_Listbox.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub GXMeasurementRowsFromTheMinMaxPairs()
        Dim lstValues = ReadValues(DataFile("sample.gds"))
        Assert.Equal(30, lstValues.Count)
        Assert.Equal({1, 2, 1001}, lstValues.Select(Function(r) r.Channel).Distinct.ToArray)
        ' 16-bit linear channel: the min of each pair, one decimal place; the sample time is
        ' start 08:00:00.250 UTC + 500 ms, shown at the recorder's UTC+1
        Dim rRow = Value(lstValues, 1, 1)
        Assert.Equal({"0001", "TI301", "degC"}, {rRow.sChannelName.Trim, rRow.sChannelTAG.Trim, rRow.sChannelUnit.Trim})
        Assert.Equal({215.5, 216.1}, {rRow.ValueMin, Value(lstValues, 1, 2).ValueMin})
        Assert.Equal(New DateTime(2024, 3, 15, 9, 0, 0), rRow.dtDateTime)
        Assert.Equal(102L, rRow.lSerial)
        ' 16-bit log-scale channel: min and max of the pair
        Assert.Equal({5.14, 5.16}, {Value(lstValues, 2, 1).ValueMin, Value(lstValues, 2, 1).ValueMax})
        ' 32-bit math channel
        Assert.Equal(12123.0, Value(lstValues, 1001, 3).ValueMin)
        Assert.Equal("DEMO", Value(lstValues, 1001, 5).sDateTime)
        ' the measurement read leaves the group name buffer usable for the next info read
        Dim s_Listbox As New ListBox
        objData.cfkt_ReadGXFileInfo(DataFile("sample.gds"), s_Listbox)
        Assert.Contains(s_Listbox.Items.Cast(Of Object), Function(o) o.ToString.StartsWith("Group Name: " & vbTab & "BOILER 3"))
        ' the array reader fills fresh arrays too: channel index 0 in slot 1, row 1 the first pair
        Dim sDates(9), sTimes(9), sTimesEasy(9), sTimesMsec(9) As String
        Dim dMin(10, 2), dMax(10, 2) As Double, sAlarms(10, 2) As String
        DllGXFileAccessFkt.GXGetMeasData(0, DataFile("sample.gds"), {Nothing, "0", Nothing}, 10, {0, 1, 0}, sDates, sTimes, sTimesEasy, sTimesMsec, dMin, dMax, {0, 2, 0}, sAlarms, Nothing)
        Assert.Equal({215.0, 215.4}, {dMin(1, 1), dMax(1, 1)})
    End Sub

    <Fact>
    Public Sub DataReadsStartAtTheBeginIndex()
        Dim iHandle As Integer, iReal As Integer, lReal As Long
        Assert.Equal(0, DllGXFileAccess.DllGXFAOpenFile(SmallEventFile(), iHandle))
        Try
            ' samples 2 to 4 of each series
            Assert.Equal({5S, 6S, 7S}, DllGXFileAccessFkt.DllGXFAGetShortDataEx(iHandle, 0, 2, 3, iReal).Take(3))
            Assert.Equal({300, 400, 500}, DllGXFileAccessFkt.DllGXFAGetLongDataEx(iHandle, 1, 2, 3, iReal).Take(3))
            Assert.Equal(New Byte() {1, 1, 0}, DllGXFileAccessFkt.DllGXFAGetAlarmDataEx(iHandle, 0, 2, 3, lReal))
            Assert.Equal({3, 4, 5}, DllGXFileAccessFkt.DllGXFAGetStatusEx(iHandle, 0, 2, 3, iReal).Take(3))
            Assert.Equal({True, True, True}, DllGXFileAccessFkt.DllGXFAGetBoolDataEx(iHandle, 0, 2, 3, iReal))
        Finally
            DllGXFileAccess.DllGXFACloseFile(iHandle)
        End Try
    End Sub

    <Fact>
    Public Sub GroupChannelLists()
        Dim sFile As String = SmallEventFile()
        ' channel 3 after channel 13 is a channel of its own
        Dim oGroup As cls_ListGroups = DllGXFileAccessFkt.GXGetGroupInfoEx(0, sFile, False).Single
        Assert.Equal({"13,3", "2"}, {oGroup.sGroupChannelList, oGroup.lGroupChannelCount.ToString})
        ' an invalid first group does not end the read of the groups behind it
        Dim arName() As String = Nothing, arCount() As Integer = Nothing, arChannel() As String = Nothing
        Assert.Equal(2, DllGXFileAccessFkt.GXGetGroupInfo(0, sFile, arName, arCount, arChannel).Count)
        Assert.Equal({"3,", "13,3,"}, arChannel)
    End Sub

    <Fact>
    Public Sub EventTextUserAndActionType()
        Dim oEvent As cls_ListEvents = DllGXFileAccessFkt.GXGetEventInfoEx(0, DataFile("sample.gds"), False).Single
        Assert.Equal({"Burner on", "OPERATOR1"}, {oEvent.sEventStr, oEvent.sEventUser})
        ' one event by its number also hands back its action data type
        Dim lScanNo, lMessageNo, lUserInfo As Integer
        Dim sDate, sTime, sDataType, sStr, sUser, sActDate, sActTime, sActDataType As String
        DllGXFileAccessFkt.GXGetEventInfo(0, DataFile("sample.gds"), 0, lScanNo, sDate, sTime, sDataType, lMessageNo, lUserInfo, sStr, sUser, sActDate, sActTime, sActDataType)
        Assert.Equal({"Burner on", "Remote entry", "Remote entry"}, {sStr, sDataType, sActDataType})
    End Sub

    <Fact>
    Public Sub RecorderTimeZoneAndDaylightSavingWindow()
        Dim sTZ As String = Environment.GetEnvironmentVariable("TZ")
        Environment.SetEnvironmentVariable("TZ", "Europe/Berlin")
        Globalization.CultureInfo.CurrentCulture.ClearCachedData()
        Try
            DllGXFileAccess.gxTimeZone = -60
            Dim dt As Date
            ' 2024-07-01 10:00 UTC lies inside the PC's daylight-saving window: +1 h zone, +1 h
            For Each arCase As Object() In {New Object() {1719828000, 1, 12}, New Object() {1719828000, 0, 11}, New Object() {1705312800, 1, 11}}
                Assert.Equal(0, DllGXFileAccessFkt.ConvertSmartDacRecorderTimeInSecToDateTime(CInt(arCase(0)), 0, dt, CInt(arCase(1)), DllGXFileAccess.gxTimeZone))
                Assert.Equal(CInt(arCase(2)), dt.Hour)
            Next
            ' under 10 seconds: test data, nothing is converted
            Dim sDate As String = "kept"
            Assert.Equal(1, DllGXFileAccessFkt.ConvertSmartDacRecorderTimeInSecToDateTime(9, 0, dt, 1, DllGXFileAccess.gxTimeZone, sDate))
            Assert.Equal("kept", sDate)
        Finally
            Environment.SetEnvironmentVariable("TZ", sTZ)
            Globalization.CultureInfo.CurrentCulture.ClearCachedData()
        End Try
    End Sub

    <Fact>
    Public Sub IncludeAndExcludeListsChooseChannelsByNumber()
        Dim sDate() As String = Nothing, sTime() As String = Nothing, sTimeEasy() As String = Nothing, sTimeMsec() As String = Nothing
        Dim lstInclude = DllGXFileAccessFkt.GXGetMeasDataEx(0, DataFile("sample.gds"), sDate, sTime, sTimeEasy, sTimeMsec, {"1001"}, Nothing)
        Assert.Equal({1001}, lstInclude.Select(Function(r) r.Channel).Distinct.ToArray)
        Assert.Equal(2, lstInclude(0).ChannelIndex)
        Dim lstExclude = DllGXFileAccessFkt.GXGetMeasDataEx(0, DataFile("sample.gds"), sDate, sTime, sTimeEasy, sTimeMsec, Nothing, {"2"})
        Assert.Equal({1, 1001}, lstExclude.Select(Function(r) r.Channel).Distinct.ToArray)
    End Sub

    <Fact>
    Public Sub MissingFileGivesNoRows()
        Dim s_Listbox As New ListBox
        objData.cfkt_ReadGXFileInfo(DataFile("sample.gds"), s_Listbox)
        Dim arInfo As String(,) = CType(objData.cfkt_ReadGXFileInfo(DataFile("missing.gds"), s_Listbox), String(,))
        Assert.Equal(49, arInfo.GetLength(0))
        ' nothing of the file read before
        Assert.Equal({"0", "", ""}, {arInfo(7, 1), arInfo(2, 1), arInfo(26, 1).Trim})
        Assert.Empty(ReadValues(DataFile("missing.gds")))
    End Sub

End Class
