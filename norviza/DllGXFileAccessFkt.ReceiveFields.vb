Partial Module DllGXFileAccessFkt

    ' Receive fields of the alarm, message and sample calls of DllGXFileAccess.

    'GetAlarmInfo
    Private alarmSerial As Integer
    Private alarmChIdx As Integer
    Private alarmStatus As Integer              '0 = ON, 1 = OFF, 2 = ACK
    Private level As Integer                    'Alarm-Level als Bit: 1, 2, 4, 8
    Private alarmType As Integer
    Private dataIndex As Integer
    Private alarmTimeSec As DllGXFileAccess.GXFATime64
    Private alarmTimeMsec As Integer
    Private mltBit As Integer

    'GetMessageInfo
    Private msgNo As Integer
    Private msgSerial As Integer
    Private msgGroupID As DllGXFileAccess.GXFATime64
    Private actTimeSec As DllGXFileAccess.GXFATime64
    Private actTimeMsec As Integer
    Private dataTimeSec As DllGXFileAccess.GXFATime64
    Private dataTimeMsec As Integer
    Private messageUser As String = Space(32)
    Private message As String = Space(64)

    'Get...DataEx: Ergebnis-Arrays und Blockgroesse
    Private num As Integer
    Private alarm() As Byte
    Private boolData() As Boolean
    Private shortData() As Short
    Private longData() As Integer
    Private status() As Integer

End Module
