''' <summary>
''' Runs norviza's readers by hand, as the program calls them through cls_data:
''' bash start.sh Example.exe file [export-name]. Prints the display rows and the {name, value}
''' array of the info reader for the file's extension, the row count and first rows of its
''' measurement reader, and for DSE/DSD with an export name the path of the exported settings.
''' The info readers fill a ListBox, so under Mono it needs an X display (xvfb-run -a).
''' </summary>
Module Example

    Sub Main(ByVal args() As String)
        Dim norviZa As New norviza.cls_data
        Dim s_Listbox As New ListBox
        Dim arInfo As Array = Nothing
        Dim lstValues As List(Of norviza.cls_ListMeasurementValues) = Nothing
        Dim sDate() As String = Nothing, sTime() As String = Nothing, sTimeEasy() As String = Nothing, sTimeMsec() As String = Nothing
        Dim sFile As String = args(0)
        Dim sExt As String = IO.Path.GetExtension(sFile).TrimStart("."c).ToUpper

        Select Case sExt
            Case "DEV", "DDS"
                arInfo = norviZa.cfkt_ReadDXFileInfo(sFile, s_Listbox)
                lstValues = norviZa.cDXGetMeasDataEx(0, sFile, sDate, sTime, sTimeEasy, sTimeMsec)
            Case "CEV", "CDS"
                arInfo = norviZa.cfkt_ReadCXFileInfo(sFile, s_Listbox)
                lstValues = norviZa.cCXGetMeasDataEx(0, sFile, sDate, sTime, sTimeEasy, sTimeMsec)
            Case "DAE", "DAD", "DSE", "DSD"
                arInfo = norviZa.cfkt_ReadDXADVFileInfo(sFile, s_Listbox)
                lstValues = norviZa.cDXADVGetMeasDataEx(0, sFile, sDate, sTime, sTimeEasy, sTimeMsec)
            Case "DBD", "DBE"
                arInfo = norviZa.cfkt_ReadDXPFileInfo(sFile, s_Listbox)
            Case "MXD", "MXS", "MXC"
                arInfo = norviZa.cfkt_ReadMXFileInfo(sFile, s_Listbox)
                lstValues = norviZa.cMXGetMeasDataEx(0, sFile, sDate, sTime, sTimeEasy, sTimeMsec)
            Case "WDF"
                arInfo = norviZa.cfkt_ReadDL850FileInfo(sFile, s_Listbox)
            Case "GEV", "GDS", "GSE", "GSD"
                arInfo = norviZa.cfkt_ReadGXFileInfo(sFile, s_Listbox)
                lstValues = norviZa.cGXGetMeasDataEx(0, sFile, sDate, sTime, sTimeEasy, sTimeMsec)
            Case Else
                Console.WriteLine("No reader for the extension " & sExt)
                Return
        End Select

        Console.WriteLine("Rows:")
        For Each oRow As Object In s_Listbox.Items
            Console.WriteLine("  " & oRow.ToString.Replace(vbTab, " "))
        Next
        Console.WriteLine("{name, value}:")
        If arInfo IsNot Nothing Then
            For i As Integer = 0 To arInfo.GetLength(0) - 1
                Console.WriteLine("  " & CStr(arInfo.GetValue(i, 0)) & " = " & CStr(arInfo.GetValue(i, 1)))
            Next
        End If
        If lstValues IsNot Nothing Then
            Console.WriteLine("Measurement rows: " & lstValues.Count)
            For Each m As norviza.cls_ListMeasurementValues In lstValues.Where(Function(r) r.MeasurementIndex < 3)
                Console.WriteLine("  ch " & m.Channel & " " & m.sChannelName & " " & m.sChannelTAG & " [" & m.sChannelUnit & "] " & m.sDateTime & " " & m.sTime & " min " & m.ValueMin & " max " & m.ValueMax)
            Next
        End If
        If args.Length > 1 AndAlso (sExt = "DSE" OrElse sExt = "DSD") Then
            Console.WriteLine("Settings exported: " & norviZa.cDXADVExportSettingCommand(0, sFile, args(1)))
        End If
    End Sub

End Module
