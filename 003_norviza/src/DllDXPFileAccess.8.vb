Imports System.Text

Partial Module DllDXPFileAccess

    ''' <summary>
    ''' Liest die Kopfdaten einer DXP-Datei (DBD/DBE), fuellt die ListBox und gibt das {Name, Wert}-Array zurueck.
    ''' </summary>
    Friend Function fkt_ReadDXPFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As System.Array
        Return Nothing
    End Function

End Module
