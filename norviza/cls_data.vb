Imports norviza.mod_globalvariable

''' <summary>
''' Facade of norviza: the program calls the readers of every recorder format through one
''' instance (norviZa in the program's mod_globalvariable). Each member hands on to the module
''' function that does the work; the modules keep their own demo handling.
''' </summary>
Public Class cls_data

    ''' <summary>
    ''' The program's settings folder, handed to norviza's own globals and its log.
    ''' </summary>
    Public Property PathAllUserApplication As String
        Get
            Return gl_sPathAllUserApplication
        End Get
        Set(ByVal sValue As String)
            gl_sPathAllUserApplication = sValue
            clsLog.PathAllUserApplication = sValue
        End Set
    End Property

    ''' <summary>
    ''' The event-log levels such as "0|2", handed to norviza's own globals and its log.
    ''' </summary>
    Public Property EventlogRateBit As String
        Get
            Return gl_sEventlogRate
        End Get
        Set(ByVal sValue As String)
            gl_sEventlogRate = sValue
            clsLog.EventlogRateBit = sValue
        End Set
    End Property

    Public Function CopyList(Of T)(ByVal lstSource As List(Of T)) As List(Of T)
        Return New List(Of T)(lstSource)
    End Function

#Region "Info readers: fill the ListBox with the display rows and return the {name, value} array"
    Public Function cfkt_ReadDXFileInfo(ByVal sFileName As String, ByVal obj_lstbox As ListBox) As Array
        Return DllDXFileAccess.fkt_ReadDXFileInfo(sFileName, obj_lstbox)
    End Function

    ''' <summary>
    ''' CX files (CEV/CDS) are of the DX family: the DX reader serves them.
    ''' </summary>
    Public Function cfkt_ReadCXFileInfo(ByVal sFileName As String, ByVal obj_lstbox As ListBox) As Array
        Return DllDXFileAccess.fkt_ReadDXFileInfo(sFileName, obj_lstbox)
    End Function

    Public Function cfkt_ReadDXADVFileInfo(ByVal sFileName As String, ByVal obj_lstbox As ListBox) As Array
        Return DllDXADVFileAccess.fkt_ReadDXADVFileInfo(sFileName, obj_lstbox)
    End Function

    Public Function cfkt_ReadDXPFileInfo(ByVal sFileName As String, ByVal obj_lstbox As ListBox) As Array
        Return DllDXPFileAccess.fkt_ReadDXPFileInfo(sFileName, obj_lstbox)
    End Function

    Public Function cfkt_ReadMXFileInfo(ByVal sFileName As String, ByVal obj_lstbox As ListBox) As Array
        Return DllMXFileAccess.fkt_ReadMXFileInfo(sFileName, obj_lstbox)
    End Function

    Public Function cfkt_ReadDL850FileInfo(ByVal sFileName As String, ByVal obj_lstbox As ListBox) As Array
        Return DllDL850FileAccess.fkt_ReadDL850FileInfo(sFileName, obj_lstbox)
    End Function

    Public Function cfkt_ReadGXFileInfo(ByVal sFileName As String, ByVal obj_lstbox As ListBox) As Array
        Return DllGXFileAccessFkt.fkt_ReadGXFileInfo(sFileName, obj_lstbox)
    End Function
#End Region

#Region "Measurement readers: one cls_ListMeasurementValues per channel and data point"
    Public Function cDXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String) As List(Of cls_ListMeasurementValues)
        Return DllDXFileAccess.DXGetMeasDataEx(lhandle, sFileName, sDate, sTime, sTimeEasy, sTimeMsec)
    End Function

    Public Function cCXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String) As List(Of cls_ListMeasurementValues)
        Return DllDXFileAccess.DXGetMeasDataEx(lhandle, sFileName, sDate, sTime, sTimeEasy, sTimeMsec)
    End Function

    Public Function cDXADVGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String) As List(Of cls_ListMeasurementValues)
        Return DllDXADVFileAccess.DXADVGetMeasDataEx(lhandle, sFileName, sDate, sTime, sTimeEasy, sTimeMsec)
    End Function

    Public Function cMXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String) As List(Of cls_ListMeasurementValues)
        Return DllMXFileAccess.MXGetMeasDataEx(lhandle, sFileName, sDate, sTime, sTimeEasy, sTimeMsec)
    End Function

    Public Function cGXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String) As List(Of cls_ListMeasurementValues)
        Return DllGXFileAccessFkt.GXGetMeasDataEx(CInt(lhandle), sFileName, sDate, sTime, sTimeEasy, sTimeMsec)
    End Function
#End Region

    ''' <summary>
    ''' Writes the setting lines of a DSE/DSD file to sExportFileName (.pnl) and returns the path
    ''' of the file written.
    ''' </summary>
    Public Function cDXADVExportSettingCommand(ByVal lhandle As Long, ByVal sFileName As String, ByVal sExportFileName As String) As String
        Return DllDXADVFileAccess.DXADVExportSettingCommand(lhandle, sFileName, sExportFileName)
    End Function

    ''' <summary>
    ''' The PC's time zone at this moment: UTC time, offset and daylight saving (minutes).
    ''' </summary>
    Public Sub GetPCTimeZoneDetails(ByRef dtPCCurrentUTC As DateTime, ByRef iPCCurrentOffset As Integer, ByRef dtPCCurrentTimeZone As TimeZone, ByRef bPCIsDaylightSavingTimeActive As Boolean, ByRef sPCCurTimeZoneName As String, ByRef dtDaylightStart As DateTime, ByRef dtDaylightEnd As DateTime, ByRef iDaylightDelta As Integer, ByRef bPCDaylightSavingTimeIsSet As Boolean)
        Dim timDate As DateTime = Now
        dtPCCurrentTimeZone = TimeZone.CurrentTimeZone
        dtPCCurrentUTC = dtPCCurrentTimeZone.ToUniversalTime(timDate)
        iPCCurrentOffset = CInt(dtPCCurrentTimeZone.GetUtcOffset(timDate).TotalMinutes)
        bPCIsDaylightSavingTimeActive = TimeZoneInfo.Local.SupportsDaylightSavingTime
        bPCDaylightSavingTimeIsSet = dtPCCurrentTimeZone.IsDaylightSavingTime(timDate)
        sPCCurTimeZoneName = dtPCCurrentTimeZone.StandardName
        dtDaylightStart = dtPCCurrentTimeZone.GetDaylightChanges(timDate.Year).Start
        dtDaylightEnd = dtPCCurrentTimeZone.GetDaylightChanges(timDate.Year).End
        iDaylightDelta = CInt(dtPCCurrentTimeZone.GetDaylightChanges(timDate.Year).Delta.TotalMinutes)
    End Sub

End Class
