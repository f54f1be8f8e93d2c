Option Strict Off
Option Explicit On

Imports System.Text

Module DllDL850FileAccess

    Friend Function fkt_ReadDL850FileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As System.Array
        Return Nothing
    End Function

End Module
