Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' DXP files (DBD/DBE): the info reader through norviza.cls_data, as frm_main calls it, over the
''' stand-in file data/sample.dbd.
''' </summary>
Public Class DXPTests

    Private Shared Function DataFile(ByVal sName As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", sName)
    End Function

    Private Shared Function Rows(ByVal lst As ListBox) As List(Of String)
        Return lst.Items.Cast(Of Object).Select(Function(o) o.ToString).ToList
    End Function

    <Fact>
    Public Sub ReadDXPFileInfoListsTheHeaderRows()
        Dim lst As New ListBox
        ' The reader fills lst with "label: <tab>value" rows and returns name/value pairs as a
        ' two-column array; the CType fails if anything else comes back.
        Dim ar(,) As String = CType(New norviza.cls_data().cfkt_ReadDXPFileInfo(DataFile("sample.dbd"), lst), String(,))
        Dim lstRows As List(Of String) = Rows(lst)
        Assert.Contains("File Type: " & vbTab & "Display File", lstRows)
        Assert.Contains("Device Type: " & vbTab & "REC-P1", lstRows)
        Assert.Contains("Meas. Ch. Count: " & vbTab & "2", lstRows)
        ' The expected text takes the separator from gl_sDecSeparator, so the check holds whatever
        ' separator the module holds.
        Assert.Contains("Sampling Int.: " & vbTab & "1" & norviza.mod_globalvariable.gl_sDecSeparator & "0 sec", lstRows)
        Assert.Contains("Stopped by: " & vbTab & "[Running]", lstRows)
        ' The trailing space is part of the expected row.
        Assert.Contains("Group Name: " & vbTab & "DRYER [EXHAUST] ", lstRows)
        Assert.Contains("Comment User: " & vbTab & "Smith", lstRows)
        Assert.Contains("Comment 1: " & vbTab & "first charge", lstRows)
        Assert.Contains("Ope. Log Num.: " & vbTab & "3", lstRows)
        ' the three rows frm_main reads
        Dim dict As New Dictionary(Of String, String)
        ' GetLength(0) is the row count; a repeated name keeps its last value.
        For i As Integer = 0 To ar.GetLength(0) - 1
            dict(ar(i, 0)) = ar(i, 1)
        Next
        Assert.Equal("2", dict("lMeasChannelCount"))
        Assert.Equal("6", dict("lValidDataCount"))
        Assert.Equal("S6P400123", dict("sSerialNo"))
    End Sub

    <Fact>
    Public Sub DisplayTimeDXPCountsIn125msSteps()
        Dim sDateTime As String = "", sDate As String = "", sTime As String = "", sTimeEasy As String = "", sTimeMsec As String = ""
        ' 2024-03-15 08:00:05 and 4 steps of 125 ms; the returned Unix time is whole seconds
        Assert.Equal(1710489605, norviza.DllDXPFileAccess.DisplayTimeDXP(1710489605, 4, sDateTime, sDate, sTime, sTimeEasy, sTimeMsec))
        ' Four steps of 125 ms give 4 × 125 = 500 ms. The whole seconds stay in the return value.
        Assert.Equal("500", sTimeMsec)
        ' The easy form has no zero padding: 08:00:05 becomes 8:0:5.
        Assert.Equal("8:0:5", sTimeEasy)
        Assert.Equal(sDate & " 8:0:5.500", sDateTime)
        ' the measurement rows give the same steps: the last sample of sample.dbd has 4
        Dim sDates() As String = Nothing, sTimes() As String = Nothing, sEasy() As String = Nothing, sMsec() As String = Nothing
        Assert.Equal("500", norviza.DllDXPFileAccess.DXPGetMeasDataEx(0, DataFile("sample.dbd"), sDates, sTimes, sEasy, sMsec).Last.sTimeMsec)
    End Sub

    <Fact>
    Public Sub OperatorLogTextsComeFromTheHexTextOfTheLanguageFile()
        Dim lst As New ListBox
        ' The application path is shared module state. It is restored in Finally, so later tests
        ' do not read their language texts from the data folder even if the reader throws.
        Dim sPathApplication As String = norviza.mod_globalvariable.gl_sPathApplication
        ' data/english.bin holds the texts of operation 3 and error 512, none for operation 4
        norviza.mod_globalvariable.gl_sPathApplication = IO.Path.GetDirectoryName(DataFile("english.bin")) & IO.Path.DirectorySeparatorChar
        Try
            Call New norviza.cls_data().cfkt_ReadDXPFileInfo(DataFile("sample.dbd"), lst)
        Finally
            norviza.mod_globalvariable.gl_sPathApplication = sPathApplication
        End Try
        Dim lstRows As List(Of String) = Rows(lst)
        ' Assert.Single requires exactly one matching row. The ordinal comparison keeps culture
        ' rules out of the tab and text match.
        Assert.Single(lstRows, Function(s) s.EndsWith(vbTab & "MemStart Memory start Miller", StringComparison.Ordinal))
        Assert.Single(lstRows, Function(s) s.EndsWith(vbTab & "Code512 Media full ", StringComparison.Ordinal))
        ' Operation 4 has no text, so the row keeps an empty slot between the two spaces before
        ' the user name.
        Assert.Single(lstRows, Function(s) s.EndsWith(vbTab & "MemStop  Miller", StringComparison.Ordinal))
    End Sub

    <Fact>
    Public Sub MissingFileGivesTheErrorRows()
        Dim lst As New ListBox
        ' For a missing file the reader returns Nothing and writes error rows into lst instead.
        Assert.Null(New norviza.cls_data().cfkt_ReadDXPFileInfo(DataFile("missing.dbd"), lst))
        Dim lstRows As List(Of String) = Rows(lst)
        ' The first row may end in a carriage return, which TrimEnd removes before the compare.
        Assert.Equal("DllDXPFileAccess.fkt_ReadDXPFileInfo", lstRows(0).TrimEnd(ChrW(13)))
        Assert.Contains(lstRows, Function(s) s.Contains("DllDXPopenReadFile: 7"))
        ' the readers that open the file themselves (handle 0) stop there, rather than report the
        ' values left from the file read before
        Assert.Equal(56, CType(norviza.DllDXPFileAccess.DXPGetFileElements(0, DataFile("sample.dbd")), String(,)).GetLength(0))
        ' After the 56-row read of sample.dbd, the missing file yields only a 2-row array.
        Assert.Equal(2, CType(norviza.DllDXPFileAccess.DXPGetFileElements(0, DataFile("missing.dbd")), String(,)).GetLength(0))
        Dim sDate() As String = Nothing, sTime() As String = Nothing, sTimeEasy() As String = Nothing, sTimeMsec() As String = Nothing
        ' Reading sample.dbd first leaves 18 rows of earlier values, which the missing-file call
        ' must not return.
        Assert.Equal(18, norviza.DllDXPFileAccess.DXPGetMeasDataEx(0, DataFile("sample.dbd"), sDate, sTime, sTimeEasy, sTimeMsec).Count)
        Assert.Empty(norviza.DllDXPFileAccess.DXPGetMeasDataEx(0, DataFile("missing.dbd"), sDate, sTime, sTimeEasy, sTimeMsec))
    End Sub

End Class
