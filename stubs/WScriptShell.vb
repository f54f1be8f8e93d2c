' Stand-in for the Windows Script Host's COM object "WScript.Shell" (WshShell), which is not to be
' had here: CreateObject("WScript.Shell") finds this class by its ProgId. It has only the members
' that frm_licence.MakeIcon calls; the shortcut it saves is a plain text file naming its target.
Imports System.Runtime.InteropServices

<ProgId("WScript.Shell")>
Public Class WshShell

    ''' <summary>
    ''' The Send To folder (the only one asked for), made if missing.
    ''' </summary>
    Public ReadOnly Property SpecialFolders(ByVal sFolder As String) As String
        Get
            Dim sPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Windows", "SendTo")
            IO.Directory.CreateDirectory(sPath)
            Return sPath
        End Get
    End Property

    Public Function CreateShortcut(ByVal sPath As String) As WshShortcut
        Return New WshShortcut(sPath)
    End Function

End Class

Public Class WshShortcut

    Private m_sPath As String
    Public Property TargetPath As String

    Friend Sub New(ByVal sPath As String)
        m_sPath = sPath
    End Sub

    ''' <summary>
    ''' Writes the shortcut file as one line "TargetPath=...".
    ''' </summary>
    Public Sub Save()
        IO.File.WriteAllText(m_sPath, "TargetPath=" & TargetPath & Environment.NewLine)
    End Sub

End Class
