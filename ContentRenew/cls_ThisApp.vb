''' <summary>
''' Captures, once at construction, where and under what name the running assembly lives, and
''' exposes it through read-only properties: its folder, its file name, the name up to the first
''' dot, its version and the machine name. The constructor fills the fields in order inside one Try
''' with an empty Catch, so a failure leaves that field and every later one Nothing.
''' </summary>
Public Class cls_ThisApp

    Private mAppPath As String
    Private mExeName As String
    Private mExeVersion As String

    Private mLocalPCName As String

    Private mPrgName As String
    ReadOnly Property LocalPCName() As String
        Get
            LocalPCName = mLocalPCName
        End Get
    End Property

    ReadOnly Property ExeVersion() As String
        Get
            ExeVersion = mExeVersion
        End Get
    End Property

    ReadOnly Property AppPath() As String
        Get
            AppPath = mAppPath
        End Get
    End Property

    ReadOnly Property ExeName() As String
        Get
            ExeName = mExeName
        End Get
    End Property

    ReadOnly Property PrgName() As String
        Get
            PrgName = mPrgName
        End Get
    End Property

    Sub New()
        Dim stBuff() As String
        Try

            mAppPath = Reflection.Assembly.GetExecutingAssembly.Location
            mExeName = Dir(mAppPath)

            stBuff = Split(mExeName, ".")
            ' Takes the text before the first dot, so ContentRenew.exe gives ContentRenew.
            mPrgName = stBuff(0)

            ' Cuts the file name off the full path and keeps the trailing separator, so
            ' C:\Tools\ContentRenew.exe gives C:\Tools\.
            mAppPath = IO.Path.GetFullPath(Left$(mAppPath, Len(mAppPath) - Len(mExeName)))
            mLocalPCName = System.Environment.MachineName

            '-------------------------------------------------------
            'get AssemblyVersion
            mExeVersion = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
            '-------------------------------------------------------

        Catch
        End Try
    End Sub

End Class
