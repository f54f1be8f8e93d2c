Imports Xunit
Imports norviza

''' <summary>
''' DX and CX files through norviza.cls_data, as frm_main calls the readers (demo default: samples
''' 0, 5, ... are masked), on the stand-in files tests/data/sample.dev (event file, 2 measured
''' channels and math channel 31) and sample.cds (display file, min and max series).
''' </summary>
Public Class DXTests

    Private ReadOnly norviZa As New cls_data

    ''' <summary>
    ''' Resolves a sample name against the test output folder, so the data folder must sit next to
    ''' the built assembly. The path is not checked, which lets the error-row fact pass names of
    ''' files that do not exist.
    ''' </summary>
    Private Shared Function DataFile(ByVal sName As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", sName)
    End Function

    ''' <summary>
    ''' Runs the info reader and collects the text rows it adds to a throwaway ListBox. bCX chooses
    ''' cfkt_ReadCXFileInfo over cfkt_ReadDXFileInfo. The key/value array comes back through arInfo.
    ''' </summary>
    Private Function ReadRows(ByVal sFile As String, ByVal bCX As Boolean, ByRef arInfo As String(,)) As List(Of String)
        Dim s_Listbox As New ListBox
        ' The readers return Object, so the result is cast to a two-dimensional String array
        ' before keys can be looked up. A Nothing result casts to Nothing, which the error fact
        ' relies on.
        arInfo = CType(If(bCX, norviZa.cfkt_ReadCXFileInfo(sFile, s_Listbox), norviZa.cfkt_ReadDXFileInfo(sFile, s_Listbox)), String(,))
        ' Items become strings so Assert.Contains can compare whole rows, including the tab
        ' between label and value.
        Return s_Listbox.Items.Cast(Of Object).Select(Function(o) o.ToString).ToList
    End Function

    ''' <summary>
    ''' Reads every channel of a file with handle 0. The four date/time arrays are ByRef arguments
    ''' the reader fills and these facts do not inspect.
    ''' </summary>
    Private Function ReadValues(ByVal sFile As String) As List(Of cls_ListMeasurementValues)
        Dim sDate() As String = Nothing, sTime() As String = Nothing, sTimeEasy() As String = Nothing, sTimeMsec() As String = Nothing
        Return norviZa.cDXGetMeasDataEx(0, sFile, sDate, sTime, sTimeEasy, sTimeMsec)
    End Function

    ''' <summary>
    ''' Picks the one row for a channel number and sample index. Single throws if the reader
    ''' produced a duplicate row or none, so a miscounted layout fails here.
    ''' </summary>
    Private Shared Function Value(ByVal lstValues As List(Of cls_ListMeasurementValues), ByVal iChannel As Integer, ByVal j As Integer) As cls_ListMeasurementValues
        Return lstValues.Single(Function(r) r.Channel = iChannel AndAlso r.MeasurementIndex = j)
    End Function

    <Fact>
    Public Sub DXInfoRowsAndKeyValueArray()
        Dim arInfo As String(,) = Nothing
        Dim lstRows As List(Of String) = ReadRows(DataFile("sample.dev"), False, arInfo)
        ' The Sampling Int. row is built with gl_sDecSeparator, so the expectation matches
        ' whatever decimal separator the reader writes on the test machine.
        For Each sRow As String In {"File Type: " & vbTab & "Event file", "Device Type: " & vbTab & "DX1006", "Serial No: " & vbTab & "S5T812345",
                                    "Meas. Ch. Count: " & vbTab & "2", "Math. Ch. Count: " & vbTab & "1", "Data Count: " & vbTab & "10",
                                    "Alarm Num.: " & vbTab & "1", "Event Num.: " & vbTab & "1", "Sampling Int.: " & vbTab & "1" & gl_sDecSeparator & "0 sec",
                                    "Batch Name: " & vbTab & "BATCH-7"}
            Assert.Contains(sRow, lstRows)
        Next
        ' The group row ends with a space after the bracketed second group name, and that trailing
        ' space is part of the compared string.
        Assert.Contains("Group Name: " & vbTab & "HEATERS [ENERGY] ", lstRows)
        ' Turns the n-by-2 info array into a dictionary from the key column to the value column.
        ' ToDictionary throws on a duplicate key, so each key in arInfo must be unique.
        Dim dicInfo = Enumerable.Range(0, arInfo.GetLength(0)).ToDictionary(Function(i) arInfo(i, 0), Function(i) arInfo(i, 1))
        Assert.Equal("2", dicInfo("lMeasChannelCount"))
        Assert.Equal("10", dicInfo("lValidDataCount"))
        Assert.Equal("S5T812345", dicInfo("sSerialNo"))
    End Sub

    <Fact>
    Public Sub DXMeasurementRowsPerChannelFromTheEventLayout()
        Dim lstValues = ReadValues(DataFile("sample.dev"))
        ' 2 measured channels plus math channel 31, with 10 samples each, give 3 * 10 = 30 rows.
        Assert.Equal(30, lstValues.Count)
        ' Distinct keeps first-seen order, so this also checks that rows come channel by channel
        ' in ascending order.
        Assert.Equal({1, 2, 31}, lstValues.Select(Function(r) r.Channel).Distinct.ToArray)
        Dim rRow = Value(lstValues, 2, 1)
        Assert.Equal({"002", "P1", "PI102", "bar"}, {rRow.sChannelName, rRow.sChannelTAG, rRow.sChannelTAGComment, rRow.sChannelUnit})
        ' The event layout gives min and max the same value. The precision argument 6 compares to
        ' six decimal places.
        Assert.Equal(5.15, rRow.ValueMin, 6)
        Assert.Equal(5.15, rRow.ValueMax, 6)
        ' Index 5 falls under the demo masking, so its value is zero and its time text is
        ' replaced.
        Assert.Equal(0.0, Value(lstValues, 2, 5).ValueMin)
        Assert.Equal("DEMO", Value(lstValues, 2, 5).sDateTime)
    End Sub

    <Fact>
    Public Sub CXFilesGoThroughTheDXReaderWithMinAndMax()
        Dim arInfo As String(,) = Nothing
        Dim lstRows As List(Of String) = ReadRows(DataFile("sample.cds"), True, arInfo)
        Assert.Contains("File Type: " & vbTab & "Display File", lstRows)
        Assert.Contains("Device Type: " & vbTab & "CX2000", lstRows)
        Dim sDate() As String = Nothing, sTime() As String = Nothing, sTimeEasy() As String = Nothing, sTimeMsec() As String = Nothing
        Dim lstValues = norviZa.cCXGetMeasDataEx(0, DataFile("sample.cds"), sDate, sTime, sTimeEasy, sTimeMsec)
        Assert.Equal(20, lstValues.Count)
        ' Unlike the event file, a display file yields different min and max values: 12.1 and 12.5
        ' for channel 1, sample 1.
        Assert.Equal(12.1, Value(lstValues, 1, 1).ValueMin, 6)
        Assert.Equal(12.5, Value(lstValues, 1, 1).ValueMax, 6)
    End Sub

    <Fact>
    Public Sub IncludeAndExcludeListsChooseChannelsByNumber()
        Dim sDate() As String = Nothing, sTime() As String = Nothing, sTimeEasy() As String = Nothing, sTimeMsec() As String = Nothing
        ' The include list holds channel numbers as strings. Listing only 31 drops both measured
        ' channels.
        Dim lstInclude = DllDXFileAccess.DXGetMeasDataEx(0, DataFile("sample.dev"), sDate, sTime, sTimeEasy, sTimeMsec, {"31"}, Nothing)
        Assert.Equal({31}, lstInclude.Select(Function(r) r.Channel).Distinct.ToArray)
        ' Here ChannelIndex counts within the selected channels, so the only channel read gets 0
        ' although it is third in the file.
        Assert.Equal(0, lstInclude(0).ChannelIndex)
        Dim lstExclude = DllDXFileAccess.DXGetMeasDataEx(0, DataFile("sample.dev"), sDate, sTime, sTimeEasy, sTimeMsec, Nothing, {"2"})
        ' The exclude list removes channel 2 and keeps the others in file order.
        Assert.Equal({1, 31}, lstExclude.Select(Function(r) r.Channel).Distinct.ToArray)
    End Sub

    <Fact>
    Public Sub DecimalPointOfEachChannelIsApplied()
        Dim lstDX = ReadValues(DataFile("sample.dev"))
        Assert.Equal(21.7, Value(lstDX, 1, 1).ValueMin, 6)
        ' math channel: 32-bit raw values (1004320 does not fit the Short buffer of measured channels)
        Assert.Equal(10043.2, Value(lstDX, 31, 1).ValueMin, 6)
        ' DecPoint is reported per row, so callers can format each value with its channel's own
        ' number of decimals.
        Assert.Equal(1, Value(lstDX, 31, 1).DecPoint)
        Dim lstCX = ReadValues(DataFile("sample.cds"))
        ' Channel 2 of the CX file reads as a whole number and is compared exactly, without a
        ' precision argument.
        Assert.Equal(41.0, Value(lstCX, 2, 1).ValueMin)
    End Sub

    <Fact>
    Public Sub RecorderSecondsAnd125msStepsBecomeDateAndTime()
        Dim rRow = Value(ReadValues(DataFile("sample.cds")), 1, 1)
        Dim dt As New DateTime(2024, 3, 16, 8, 0, 1, 500)
        ' lTimeInSec holds whole recorder seconds, and sTimeMsec carries the 500 ms remainder
        ' separately.
        Assert.Equal(1710576001L, rRow.lTimeInSec)
        ' sDateTime uses the current culture's short date and long time patterns, so the
        ' expectation is built the same way rather than written as a literal.
        Assert.Equal(dt.ToShortDateString & " " & dt.ToLongTimeString, rRow.sDateTime)
        Assert.Equal("500", rRow.sTimeMsec)
        ' dtDateTime carries no milliseconds, which is why the expected value subtracts 500 ms.
        Assert.Equal(dt.AddMilliseconds(-500), rRow.dtDateTime)
        Dim arInfo As String(,) = Nothing
        Dim lstRows As List(Of String) = ReadRows(DataFile("sample.cds"), True, arInfo)
        Dim dtEnd As New DateTime(2024, 3, 16, 8, 0, 13)
        ' End Time is compared without milliseconds, in the same culture-dependent format.
        Assert.Contains("End Time: " & vbTab & dtEnd.ToShortDateString & " " & dtEnd.ToLongTimeString, lstRows)
        ' event and alarm of sample.cds at 08:00:01 and 08:00:10 with four 125 ms steps
        Dim rEvent = DllDXFileAccess.DXGetEventInfoEx(0, DataFile("sample.cds"), False).Single
        Assert.Equal(1710576001L, rEvent.lTimeInSec)
        ' lTimeInMSec = lTimeInSec * 1000 + 500, that is 1710576001 * 1000 + 500 = 1710576001500.
        Assert.Equal(1710576001500L, rEvent.lTimeInMSec)
        Assert.EndsWith(".500", rEvent.sEventActTime)
        Assert.Contains(".500", rEvent.sEventTimeWithMsec)
        Dim rAlarm = DllDXFileAccess.DXGetAlarmInfoEx(0, DataFile("sample.cds"), False).Single
        Assert.Contains(".500", rAlarm.sAlarmStartTimeWithMsec)
        Assert.Contains(".500", rAlarm.sAlarmEndTimeWithMsec)
        Dim iChannel, iStartNo, iEndNo, iLevel As Integer, sStartDate, sStartTime, sEndDate, sEndTime, sType As String
        ' The non-Ex alarm call returns alarm 0 through ByRef arguments instead of a list. Its
        ' start and end times must carry the same .500 fraction as the list form.
        DllDXFileAccess.DXGetAlarmInfo(0, DataFile("sample.cds"), 0, iChannel, iStartNo, sStartDate, sStartTime, iEndNo, sEndDate, sEndTime, sType, iLevel)
        Assert.Contains(".500", sStartTime)
        Assert.Contains(".500", sEndTime)
        Dim sDate(10), sTime(10), sTimeEasy(10), sTimeMsec(10) As String, dMin(11, 1), dMax(11, 1) As Double
        DllDXFileAccess.DXGetMeasData(0, DataFile("sample.cds"), {"", "1", ""}, 10, {0, 1}, sDate, sTime, sTimeEasy, sTimeMsec, dMin, dMax)
        ' The array reader must also show the fraction, so all four read paths agree on the 125 ms
        ' steps.
        Assert.Contains(".500", sTimeMsec(1))
    End Sub

    <Fact>
    Public Sub GroupListThroughTheCallersHandle()
        Dim iHandle As Integer
        ' DllDXopenReadFile returns 0 on success and hands back a handle. Groups are read through
        ' that handle, and closing it must also return 0.
        Assert.Equal(0, DllDXFileAccess.DllDXopenReadFile(DataFile("sample.dev"), iHandle))
        Dim arName() As String = Nothing, arCount() As Integer = Nothing, arChannels() As String = Nothing
        DllDXFileAccess.DXGetGroupInfo(iHandle, DataFile("sample.dev"), arName, arCount, arChannels)
        Assert.Equal({"HEATERS", "ENERGY"}, arName)
        ' Each channel list is comma-terminated, including its last entry.
        Assert.Equal({"1,2,", "31,"}, arChannels)
        Assert.Equal(0, DllDXFileAccess.DXcloseReadFile(iHandle))
    End Sub

    <Fact>
    Public Sub MissingAndUnsupportedFilesGiveErrorRows()
        ' Each case pairs a file name with the code the open call must report: -1 for a file that
        ' does not exist, -4 for one the reader does not support.
        For Each sCase As String() In {New String() {"missing.dev", "-1"}, New String() {"wrong.dev", "-4"}}
            Dim arInfo As String(,) = Nothing
            Dim lstRows As List(Of String) = ReadRows(DataFile(sCase(0)), False, arInfo)
            ' When the open fails, the info reader returns Nothing and writes the open call's
            ' return code into a row instead.
            Assert.Null(arInfo)
            Assert.Contains(lstRows, Function(s) s.Contains("DllDXopenReadFile returned " & sCase(1)))
            ' The measurement read of the same file yields an empty list rather than throwing.
            Assert.Empty(ReadValues(DataFile(sCase(0))))
        Next
    End Sub

End Class
