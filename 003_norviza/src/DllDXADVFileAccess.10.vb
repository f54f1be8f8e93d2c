Partial Module DllDXADVFileAccess

    ''' <summary>
    ''' Measurement rows of a DXADV file: one cls_ListMeasurementValues per channel and data point.
    ''' </summary>
    Friend Function DXADVGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String,
                                       ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String,
                                       Optional ByRef sIncludeChannel() As String = Nothing,
                                       Optional ByRef sExcludeChannel() As String = Nothing,
                                       Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        Return New List(Of cls_ListMeasurementValues)
    End Function

End Module
