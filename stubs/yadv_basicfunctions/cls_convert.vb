' Stand-in for the maker's yadv_basicfunctions library: the conversions that norviza calls.
Public Class cls_convert

    Private Shared ReadOnly dtUnixEpoch As New DateTime(1970, 1, 1, 0, 0, 0)

    ''' <summary>
    ''' Seconds since 1970-01-01 00:00:00 as a date, without time-zone conversion.
    ''' </summary>
    Public Shared Function UnixTimestampToDateTime(ByVal lTimestamp As Long) As DateTime
        Return dtUnixEpoch.AddSeconds(lTimestamp)
    End Function

    Public Shared Function DateTimeToUnixTimestamp(ByVal dDateTime As DateTime) As Integer
        Return CInt(Math.Floor((dDateTime - dtUnixEpoch).TotalSeconds))
    End Function

    ''' <summary>
    ''' The array's entries as a list; Nothing gives an empty list.
    ''' </summary>
    Public Function ConvArray2ListObject(ByVal aryValues() As String) As List(Of String)
        If aryValues Is Nothing Then Return New List(Of String)
        Return New List(Of String)(aryValues)
    End Function

End Class
