Imports Microsoft.Win32

''' <summary>
''' Registry access. The value name "(Default)" stands for the key's default (unnamed) value.
''' </summary>
Public Class cls_NGSRegistry

    ''' <summary>
    ''' Each member maps onto one Registry root in CreateValue's Select Case; a member added without
    ''' a matching case leaves rkRoot as Nothing, so CreateSubKey throws and CreateValue returns
    ''' False.
    ''' </summary>
    Public Enum ERegistryPossibleRoots
        HKEY_CLASSES_ROOT
        HKEY_CURRENT_USER
        HKEY_LOCAL_MACHINE
        HKEY_USERS
        HKEY_CURRENT_CONFIG
    End Enum

    ''' <summary>
    ''' Creates the key where it is missing and sets the value; False when that fails.
    ''' </summary>
    Public Function CreateValue(ByVal eRoot As ERegistryPossibleRoots, ByVal sKey As String, ByVal sValueName As String, ByVal oValue As Object) As Boolean
        ' The log text is built before the Try, so the root, key and value name reach the error
        ' entry even when the first registry step fails; it is written only on failure.
        Dim sbLog As New System.Text.StringBuilder
        sbLog.Append("cls_NGSRegistry.CreateValue").AppendLine()
        sbLog.Append(eRoot.ToString & "\" & sKey & " " & sValueName).AppendLine()
        ' Any exception, such as denied registry access, is caught below, logged with the Err.Erl
        ' label of the failing step at priority 0, and turned into False.
        Try
10:         Dim rkRoot As RegistryKey = Nothing
20:         Select Case eRoot
                Case ERegistryPossibleRoots.HKEY_CLASSES_ROOT : rkRoot = Registry.ClassesRoot
                Case ERegistryPossibleRoots.HKEY_CURRENT_USER : rkRoot = Registry.CurrentUser
                Case ERegistryPossibleRoots.HKEY_LOCAL_MACHINE : rkRoot = Registry.LocalMachine
                Case ERegistryPossibleRoots.HKEY_USERS : rkRoot = Registry.Users
                Case ERegistryPossibleRoots.HKEY_CURRENT_CONFIG : rkRoot = Registry.CurrentConfig
            End Select
30:         If sValueName = "(Default)" Then sValueName = ""
40:         Using rkKey As RegistryKey = rkRoot.CreateSubKey(sKey)
50:             rkKey.SetValue(sValueName, oValue)
            End Using
60:         Return True
        Catch ex As Exception
70:         sbLog.Append("Error line: " & Err.Erl).AppendLine()
80:         sbLog.Append(ex.ToString).AppendLine()
90:         clsLog.Eventlog(sbLog, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
100:        Return False
        End Try
    End Function

End Class
