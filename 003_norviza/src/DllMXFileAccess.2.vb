Option Strict Off
Option Explicit On

Imports System.Text

Partial Module DllMXFileAccess

    Friend Function fkt_ReadMXFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As System.Array
        Return Nothing
    End Function

    Friend Function MXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        Return New List(Of cls_ListMeasurementValues)
    End Function

End Module
