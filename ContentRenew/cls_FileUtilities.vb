Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports System.Drawing.Imaging


Public Class cls_FileUtilities

#Region " WIN32 API IMPORTS "

    Public Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer

    '----------------SHELL------------------

    'the ShellExecute API call is a wicked function that can do all sorts of 
    'interesting things with very tiny overhead. 

    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" ( _
        ByVal hWnd As Integer, _
        ByVal lpOperation As String, ByVal lpFile As String, _
        ByVal lpParameters As String, ByVal lpDirectory As String, _
        ByVal nShowCmd As Integer) As Integer


    '--------------FILE---------------------

    'GetTempFileName API creates a unique file name and creates a 0-byte file of that
    'name in the directory specified. If the function succeeds, the return value
    'is the unique numeric value used in the file name.

    Private Declare Function GetTempFileName Lib "kernel32" Alias "GetTempFileNameA" ( _
           ByVal lpszPath As String, _
           ByVal lpPrefixString As String, _
           ByVal wUnique As Integer, _
           ByVal lpTempFilename As String) As Integer

    'GetSystemDirectory API retrieves the path to the Windows system directory,
    'returning the number of characters copied.

    Private Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" ( _
        ByVal lpBuffer As String, _
        ByVal nSize As Integer) As Integer

    'GetWindowsDirectory API retrieves the path to the Windows directory,
    'returning the number of characters copied

    Private Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" ( _
       ByVal lpBuffer As String, _
       ByVal nSize As Integer) As Integer

    'GetLongPathName API converts the specified path to its long form.
    'Return value is the length of the string returned in the buffer,
    'not including the terminating null character.
    '
    Private Declare Function GetLongPathName Lib "kernel32" Alias "GetLongPathNameA" ( _
          ByVal lpszShortPath As String, _
          ByVal lpszLongPath As String, _
          ByVal cchBuffer As Integer) As Integer

    'GetShortPathName API retrieves the short path form of a specified input path.
    'Return value is the length of the string copied. In Win9x, always returns 0.
    '
    Private Declare Function GetShortPathName Lib "kernel32" Alias "GetShortPathNameA" ( _
          ByVal lpszLongPath As String, _
          ByVal lpszShortPath As String, _
          ByVal cchBuffer As Integer) As Integer

    ' File Operation Structure used to COPY,DELETE, RENAME,
    ' or MOVE Directories or Files
    Private Structure SHFILEOPSTRUCT
        Dim hwnd As Integer
        Dim wFunc As Integer
        Dim pFrom As String
        Dim pTo As String
        Dim fFlags As Short
        Dim fAborted As Boolean
        Dim hNameMaps As Integer
        Dim sProgress As String
    End Structure

    ' File Operation API Call
    Private Declare Function SHFileOperation Lib "shell32.dll" Alias "SHFileOperationA" (ByRef lpFileOp As SHFILEOPSTRUCT) As Integer

    Private Const FO_COPY As Integer = &H2
    Private Const FO_DELETE As Integer = &H3
    Private Const FO_MOVE As Integer = &H1
    Private Const FO_RENAME As Integer = &H4

    '--------SOUND------------

    'the PlaySound API is used to play any .wav file on your hard drive.
    '
    Private Declare Function PlaySound Lib "winmm.dll" ( _
      ByVal pszSound() As Byte, _
      ByVal hMod As Short, _
      ByVal fdwSound As Integer) As Boolean

    '--------KEYBOARD-------------
    Const VK_CONTROL As Integer = &H11

    'the GetKeyState API call gets the state of any virtual key. Used to tell
    'if a special key (control, shift, etc.) is being pressed.
    '
    Private Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Short

    '--------------INI STUFF---------------

    Private Const SplitChar As String = "€"
    Private Const AssignChar As String = "="
    Private Const SectionStart As String = "["
    Private Const SectionEnd As String = "]"


    'the GetPrivateProfileString API is used to read a value from an ini file.
    '
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" ( _
       ByVal lpApplicationName As String, _
       ByVal lpKeyName As String, _
       ByVal lpDefault As String, _
       ByVal lpReturnedString As String, _
       ByVal nSize As Integer, _
       ByVal lpFileName As String) As Integer

    'the WritePrivateProfileString API is used to write a value to an ini file.
    '
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" ( _
       ByVal lpApplicationName As String, _
       ByVal lpKeyName As String, _
       ByVal lpString As String, _
       ByVal lpFileName As String) As Integer

    'the DeletePrivateProfileSection API is used to delete an INI section and its value.
    '
    Private Declare Function DeletePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileStringA" ( _
       ByVal Section As String, _
       ByVal NoKey As Integer, _
       ByVal NoSetting As Integer, _
       ByVal FileName As String _
       ) As Integer

    '--------------------------------------

    'LOAD LISTVIEW---------------------

    Structure LVFINDINFO
        Dim flags As Int32
        Dim psz As String
        Dim lParam As Int32
        Dim pt As Point
        Dim vkDirection As Int32
    End Structure

    Private Const LVM_FIRST As Int32 = &H1000

    Private Const LVM_GETCOUNTPERPAGE = (LVM_FIRST + 40)
    Private Const LVM_FINDITEM = (LVM_FIRST + 13)

    Private Const LVFI_PARTIAL As Int32 = &H8
    Private Const LVFI_STRING As Int32 = &H2

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, _
                            ByVal wMsg As Int32, _
                            ByVal wParam As Int32, _
                            ByRef lParam As LVFINDINFO) As Int32

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, _
                        ByVal wMsg As Int32, _
                        ByVal wParam As Int32, _
                        ByRef lParam As Int32) As Int32
    '_------------------------------------

    'TREEVIEW GET PARENT NODE

    Private Const TVHT_ONITEMICON As Int32 = &H2
    Private Const TVHT_ONITEMLABEL As Int32 = &H4
    Private Const TVHT_ONITEMSTATEICON As Int32 = &H40
    Private Const TVHT_ONITEM As Int32 = (TVHT_ONITEMICON Or _
                                            TVHT_ONITEMLABEL Or _
                                            TVHT_ONITEMSTATEICON)

    Private Const TV_FIRST As Int32 = &H1100
    Private Const TVM_HITTEST As Int32 = (TV_FIRST + 17)

    Private Structure POINTAPI
        Dim x As Int32
        Dim y As Int32
    End Structure

    Private Structure TVHITTESTINFO
        Dim pt As POINTAPI
        Dim flags As Int32
        Dim hItem As IntPtr
    End Structure

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, _
                        ByVal wMsg As Int32, _
                        ByVal wParam As Int32, _
                        ByRef lParam As TVHITTESTINFO) As Int32


#End Region

    Private mFilename As String
    Private IniData As List(Of String)
    Private mWavHandle As GCHandle


#Region " FILES "

    Public Function OneGulp(ByVal mFile As String) As String

        Dim mResult As String
        Dim mSR As StreamReader


        mResult = ""

        Try
            mSR = IO.File.OpenText(mFile)
            mResult = mSR.ReadToEnd
        Catch ex As Exception
        Finally
            If mSR IsNot Nothing Then
                mSR.Close()
            End If
        End Try

        Return mResult

    End Function

    Public Sub FileSave(ByVal mFile As String, ByVal mBytes() As Byte)

        If FileExists(mFile) Then DeleteFile(mFile)

        Dim mFS As New FileStream(mFile, FileMode.Create)
        Dim mBW As New BinaryWriter(mFS)

        'Write the file to disk
        mBW.Write(mBytes)

        mBW.Close()
        mFS.Close()

    End Sub

    Public Sub FileSave(ByVal mFile As String, ByVal mText As String)

        If FileExists(mFile) Then DeleteFile(mFile)

        Dim mFS As New FileStream(mFile, FileMode.Create)
        Dim mSW As New StreamWriter(mFS)

        'Write the file to disk
        mSW.Write(mText)
        mSW.Flush()

        mSW.Close()
        mFS.Close()

    End Sub

    Public Sub FileAppend(ByVal mFile As String, ByVal mText As String)

        If Not FileExists(mFile) Then

            FileSave(mFile, mText)

            Exit Sub

        End If

        Dim mFS As New FileStream(mFile, FileMode.Append)
        Dim mSW As New StreamWriter(mFS)

        mSW.BaseStream.Seek(0, SeekOrigin.End)

        'Write the file to disk
        mSW.Write(mText)
        mSW.Flush()

        mSW.Close()
        mFS.Close()

    End Sub

    Public Function ReadLine(ByVal mfile As String, ByVal line As Integer) As String

        Dim mResult As String
        Dim mLines() As String

        Try
            Dim FULL As String = My.Computer.FileSystem.ReadAllText(mfile, System.Text.Encoding.Default)
            mLines = FULL.Split(New String() {vbCrLf}, StringSplitOptions.None)

            If line > 0 Then
                mResult = mLines(line - 1)
            ElseIf line < 0 Then
                mResult = mLines(mLines.Length + line - 1)
            Else
                mResult = ""
            End If
        Catch ex As Exception
            mResult = ""
        End Try

        Return mResult

    End Function

    '***************************************************************
    '*                    File Function Procedures                 *
    '***************************************************************


    Public Function FileExists(ByVal mPath As String) As Boolean
        'returns true if the file exists and false if not
        Return IO.File.Exists(mPath)
    End Function

    Public Function GetFileExtension(ByVal mPath As String) As String

        Dim fi As FileInfo

        fi = My.Computer.FileSystem.GetFileInfo(mPath)
        If fi.Extension.Length = 0 Then Return ""

        Return fi.Extension.Substring(1, fi.Extension.Length - 1)

    End Function

    '***************************************************************
    '*                    Folder Function Procedures               *
    '***************************************************************


    Public Function FolderExists(ByVal mPath As String) As Boolean

        'returns true if the folder exists and false if not
        Return IO.Directory.Exists(mPath)

    End Function

    Public Function CreatePath(ByVal mPath As String) As Boolean

        If Not IO.Directory.Exists(mPath) Then
            IO.Directory.CreateDirectory(mPath)
        End If
        Return IO.Directory.Exists(mPath)

    End Function

    '***************************************************************
    '*                    File and Folder Function Procedures      *
    '***************************************************************

    Public Function SafeFileName(ByVal mPath As String) As String

        ' Eng:      The Safe FileName Function will take a file (that exists), append
        '           in parentheses a number that makes it unique, and return the unique
        '           filename. This is useful when the user would like to save a file,
        '           but you don't want to deal with any overwrite warnings -- just build
        '           a unique filename for the user automatically.
        '
        '           If the file (C:\Test.txt) doesn't exist, this function will simply
        '           pass back that filename (SafeFileName("C:\Test.txt")='C:\Test.txt')
        Dim mCounter As Integer
        Dim mPath2, mFname, mExt, mFullname As String


        If FileExists(mPath) Then

            mPath2 = AddBackSlash(PathOnly(mPath))
            mExt = ExtOnly(mPath)
            mFname = FileOnly(mPath, True)

            mCounter = 1

            mFullname = mPath2 & mFname & "(" & mCounter & ")" & mExt

            Do While FileExists(mFullname)
                mCounter = mCounter + 1
                mFullname = mPath2 & mFname & "(" & mCounter & ")" & mExt
            Loop

            Return mFullname

        Else

            Return mPath

        End If


    End Function

    Public Function SafeFolderName(ByVal mPath As String) As String

        ' Eng:      The Safe FolderName Function calculates a unique folder name
        '           by adding consecutive integers to the end of the folder name.
        '           For example if the directory c:\MyFolder exists, then this
        '           function will return:
        '
        '           C:\MyFolder (1)
        '
        '           This allows you to prevent any errors when retrieving a safe
        '           path to save something into automatically.
        Dim Number As Integer
        Dim mPath2, mFoldername, mFullname As String


        If FolderExists(mPath) Then

            mPath2 = AddBackSlash(PathOnly(mPath))
            mFoldername = FileOnly(mPath, True)

            Number = 1

            mFullname = mPath2 & mFoldername & " (" & Number & ")"

            Do While FolderExists(mFullname)
                Number += 1
                mFullname = mPath2 & mFoldername & " (" & Number & ")"
            Loop

            Return mFullname

        Else

            Return mPath

        End If

    End Function

    Public Function GetSpecialFolder(ByVal mFolder As Environment.SpecialFolder) As String

        Return Environment.GetFolderPath(mFolder)

    End Function

    Public Function GetWindowsFolder(Optional ByVal LongPath As Boolean = False) As String

        Dim mString As String
        mString = New String(" ", 200)
        'int the above line I chose 200 as the buffer size. The standard
        'buffer size is 512 bytes long. With file system paths I feel this 
        'is excessive. In your code you should consider using a smaller
        'buffer size than the default 512.

        GetWindowsDirectory(mString, 200)

        If LongPath Then

            Return RemoveBackSlash(GetLongPath(StripTerminator(mString)))

        Else

            Return RemoveBackSlash(StripTerminator(mString))

        End If

    End Function

    Public Function GetSystemFolder(Optional ByVal LongPath As Boolean = False) As String

        Dim mString As String
        mString = New String(" ", 200)
        'I chose 200 as the buffer size. The standard buffer size is 512 bytes
        'long. With file system paths I feel this is excessive. In your code
        'you should consider using a smaller buffer size than the default 512.

        GetSystemDirectory(mString, 200)

        If LongPath Then

            Return RemoveBackSlash(GetLongPath(StripTerminator(mString)))

        Else

            Return RemoveBackSlash(StripTerminator(mString))

        End If

    End Function

    Public Function GetTempFolder(Optional ByVal LongPath As Boolean = False) As String

        If LongPath Then

            Return RemoveBackSlash(GetLongPath(Path.GetTempPath))

        Else

            Return RemoveBackSlash(Path.GetTempPath)

        End If

    End Function

    Public Function GetTempFile(Optional ByVal mPrefix As String = "bb", Optional ByVal AlternateTempPath As String = "") As String

        Dim mString As String
        mString = New String(" ", 255)

        If AlternateTempPath = "" Then AlternateTempPath = GetTempFolder()

        GetTempFileName(AlternateTempPath, _
                        mPrefix, 0, _
                        mString)

        Return StripTerminator(mString)

    End Function

    Public Function GetShortPath(ByVal LongPath As String) As String

        Dim mShortPath As String

        'Get the length needed for the short path string
        mShortPath = New String(vbNullChar, LongPath.Length + 1)

        GetShortPathName(LongPath, _
           mShortPath, _
           LongPath.Length + 1)

        Return StripTerminator(mShortPath)

    End Function

    Public Function GetLongPath(ByVal sShortFilename As String) As String

        Dim sBuffer As String

        'For malformed filenames
        sBuffer = New String(" ", 1024)
        GetLongPathName(sShortFilename, sBuffer, sBuffer.Length)
        Return StripTerminator(sBuffer)

    End Function

    '***************************************************************
    '*                    File and Folder Property Procedures      *
    '***************************************************************

    Public Function FileOnly(ByVal mPath As String, Optional ByVal WithoutExtension As Boolean = False) As String

        Dim TEMP As String

        TEMP = mPath
        If WithoutExtension Then
            TEMP = Path.GetFileNameWithoutExtension(mPath)
        Else
            TEMP = Path.GetFileName(mPath)
        End If

        Return TEMP

    End Function

    Public Function PathOnly(ByVal mPath As String) As String
        'This function will take any path and return the
        'folder part only. It handles root drives and
        'network drives with or without a slash.

        Return Path.GetDirectoryName(mPath)

    End Function

    Public Function FolderNameOnly(ByVal mPath As String) As String

        Return FileOnly(Path.GetDirectoryName(mPath))

    End Function

    Public Function AddBackSlash(ByVal mPath As String) As String
        'This function will check the variable passed to see if it
        'has a backslash at the end. If it does it will leave it
        'alone. If it doesn't it will add it.

        If mPath.EndsWith("\") Then
            Return mPath
        Else
            Return mPath & "\"
        End If

    End Function

    Public Function RemoveBackSlash(ByVal mPath As String) As String

        If mPath.EndsWith("\") Then
            Return mPath.Remove(mPath.Length - 1, 1)
        Else
            Return mPath
        End If

    End Function

    Public Function ExtOnly(ByVal mPath As String, Optional ByVal WithoutDot As Boolean = False) As String
        'Returns the file extension with or without the dot

        Dim TEMP As String = ""

        TEMP = Path.GetExtension(mPath)
        If WithoutDot Then TEMP = TEMP.TrimStart("."c)

        Return TEMP

    End Function

    Public Function ChangeExt(ByVal mPath As String, Optional ByVal NewExt As String = "") As String
        'This function takes a filename and changes the extension without regard
        'to the current extension. Must pass either a "." with the extension or pass "" to remove the extension

        Return Path.ChangeExtension(mPath, NewExt)

    End Function

    Public Function CleanFilename(ByVal sFilename As String, Optional ByVal sChar As String = "") As String
        Return Regex.Replace(sFilename, "[\\/:?*^""<>|]", sChar)
    End Function

    Public Function GetFileNameOnly(ByVal mPath As String, ByVal WithExtension As Boolean) As String
        Return FileOnly(mPath, Not WithExtension)
    End Function

    Public Function GetPathOnly(ByVal mPath As String, ByVal WithBackSlash As Boolean) As String
        If WithBackSlash Then Return AddBackSlash(PathOnly(mPath))
        Return PathOnly(mPath)
    End Function

    'the recorder files that the Open dialog of AdvancedContent lists
    Public Function IsValidWelbetorFile(ByVal mPath As String) As Boolean
        Dim sExtensions() As String = {"GSE", "GSD", "GEV", "GDS", "DSE", "DSD", "DEV", "DDS", "DAD", "DAE", "DBD", "DBE", "MXD", "MXC", "MXS", "CEV", "CDS", "WDF"}
        Return Array.IndexOf(sExtensions, ExtOnly(mPath, True).ToUpper) >= 0
    End Function

    Public Function isAdministrator() As Boolean
        Dim wp As New System.Security.Principal.WindowsPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent())
        Return wp.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
    End Function


#End Region


#Region " SHELL "

    Private Function PerformShellAction(ByVal sSource As String, ByVal sDestination As String, ByVal FO_FUNC As Integer) As Integer

        Dim SHFILE As SHFILEOPSTRUCT
        Dim mResult As Integer

        sSource = sSource & vbNullChar & vbNullChar
        sDestination = sDestination & vbNullChar & vbNullChar

        'Perform requested action using MS Shell routine
        SHFILE.wFunc = FO_FUNC
        SHFILE.pFrom = sSource
        SHFILE.pTo = sDestination
        'fFlags : Advanced options...
        ' Ensure no prompting:
        SHFILE.fFlags = 4 Or 16

        Try

            mResult = SHFileOperation(SHFILE)

        Catch ex As Exception
            mResult = 1
        End Try

        Return mResult


    End Function

    Public Function CopyFile(ByVal source As String, ByVal dest As String) As Boolean

        Return IIf(CBool(PerformShellAction(source, dest, FO_COPY)) = 0, True, False)

    End Function

    Public Function MoveFile(ByVal source As String, ByVal dest As String) As Boolean

        Return Not CBool(PerformShellAction(source, dest, FO_MOVE))

    End Function

    Public Function RenameFile(ByVal source As String, ByVal dest As String) As Boolean

        Return Not CBool(PerformShellAction(source, dest, FO_RENAME))

    End Function

    Public Function DeleteFile(ByVal source As String) As Boolean
        Return Not CBool(PerformShellAction(source, "", FO_DELETE))
    End Function

    'Direct = True deletes the file itself, without the shell
    Public Function DeleteFile(ByVal source As String, ByVal Direct As Boolean) As Boolean
        If Not Direct Then Return DeleteFile(source)
        File.Delete(source)
        Return Not File.Exists(source)
    End Function

    Public Function DeleteSuccess(ByRef source As String) As Boolean
        Return Not CBool(PerformShellAction(source, "", FO_DELETE))
    End Function

#End Region

#Region " SCREEN "

    Public Sub DrawImageTransparently(ByVal g As Graphics, ByVal SourceImg As Image, ByVal Transcolor As Color)

        Dim m As ImageAttributes = New ImageAttributes()
        m.SetColorKey(Transcolor, Transcolor, ColorAdjustType.Default)

        Dim bmSource As Bitmap = New Bitmap(SourceImg)
        Dim rect As Rectangle = New Rectangle(0, 0, bmSource.Width, bmSource.Height)
        Dim bmData As System.Drawing.Imaging.BitmapData = bmSource.LockBits(rect, Imaging.ImageLockMode.ReadOnly, bmSource.PixelFormat)
        Dim bmTemp As Bitmap = New Bitmap(bmData.Width, bmData.Height, bmData.Stride, _
          Drawing.Imaging.PixelFormat.Format32bppArgb, bmData.Scan0)

        g.DrawImage(bmTemp, New Rectangle(0, 0, bmSource.Width, bmSource.Height), 0, 0, bmSource.Width, bmSource.Height, GraphicsUnit.Pixel, m)

        bmTemp.Dispose()
        bmSource.UnlockBits(bmData)
        bmSource.Dispose()
        m.Dispose()

    End Sub


    Public Sub FitImageToPicturebox(ByVal mImage As Image, ByVal Pic As PictureBox, ByVal WH As Integer)

        ' Everything is designed to deal with Square images so it is up to you
        ' to dim your images as square. Best results happen when WH matches the
        ' size of your PictureBox. Also, the background color is coded as white 
        ' using a 24 bit JPG so your images should come out as nice JPGs rather 
        ' than PNG (which would otherwise encode your transparency layers if you did it differently).

        Dim gfx As Graphics
        Dim sX, sY As Integer
        Dim FitSC As Bitmap

        If mImage Is Nothing Then
            Pic.Image = Nothing
            Exit Sub
        End If

        sY = 0
        sX = 0

        If mImage.Width > mImage.Height Then
            FitSC = New Bitmap(mImage, WH, WH * (mImage.Height / mImage.Width))
            sY = (WH - FitSC.Height) / 2
        ElseIf mImage.Width < mImage.Height Then
            FitSC = New Bitmap(mImage, WH * (mImage.Width / mImage.Height), WH)
            sX = (WH - FitSC.Width) / 2
        ElseIf mImage.Width = mImage.Height Then
            FitSC = New Bitmap(mImage, WH, WH)
        End If

        Pic.Image = New Bitmap(WH, WH)

        gfx = Graphics.FromImage(Pic.Image)

        gfx.Clear(Color.White)

        gfx.DrawImage(FitSC, New Point(sX, sY))

        gfx.Dispose()
        FitSC.Dispose()

    End Sub

    Public Function ResizeImagetoSquare(ByVal mImage As Image, ByVal WH As Integer) As Image

        Dim gfx As Graphics
        Dim sX, sY As Integer

        Dim FitSC As Bitmap

        sY = 0
        sX = 0

        Dim bm As New Bitmap(WH, WH)

        gfx = Graphics.FromImage(bm)

        gfx.Clear(Color.White)

        If Not mImage Is Nothing Then

            If mImage.Width > mImage.Height Then
                FitSC = New Bitmap(mImage, WH, WH * (mImage.Height / mImage.Width))
                sY = (WH - FitSC.Height) / 2
            ElseIf mImage.Width < mImage.Height Then
                FitSC = New Bitmap(mImage, WH * (mImage.Width / mImage.Height), WH)
                sX = (WH - FitSC.Width) / 2
            ElseIf mImage.Width = mImage.Height Then
                FitSC = New Bitmap(mImage, WH, WH)
            End If

            gfx.DrawImage(FitSC, New Point(sX, sY))

        End If

        gfx.Dispose()
        If FitSC IsNot Nothing Then FitSC.Dispose()

        Return bm

    End Function

    Public Sub EnsureImage(ByVal Pic As PictureBox)

        If Pic.Image Is Nothing Then

            Pic.Image = New Bitmap(Pic.Width, Pic.Height)

        Else

            If Not Pic.Width = Pic.Image.Width Or Not Pic.Height = Pic.Image.Height Then

                Pic.Image = New Bitmap(Pic.Width, Pic.Height)

            End If

        End If

    End Sub

#End Region

#Region " RESOURCE "

    Public Function StringFromResource(ByVal ResFileName As String) As String

        Dim mString As String
        Dim mAsm As Reflection.Assembly
        Dim mStream As StreamReader
        Dim Stream As IO.Stream

        Try

            'Load asm to read
            mAsm = System.Reflection.Assembly.GetExecutingAssembly
            'Substitute project name for resource name
            ResFileName = mAsm.GetName.Name & "." & ResFileName
            'Change resource to Stream
            Stream = mAsm.GetManifestResourceStream(ResFileName)
            'We use stream reader since text files are best for that
            mStream = New StreamReader(Stream)
            mString = mStream.ReadToEnd
            mStream.Close()
            Stream.Close()

        Catch ex As Exception
            mString = ""
        End Try

        Return mString

    End Function

    Public Function ImageFromResource(ByVal ResFileName As String) As Image

        Dim mAsm As Reflection.Assembly
        'Load asm to read
        mAsm = System.Reflection.Assembly.GetExecutingAssembly
        'Substitute project name for resource name
        ResFileName = mAsm.GetName.Name & "." & ResFileName
        'Change resource to Stream
        Dim Stream As IO.Stream = mAsm.GetManifestResourceStream(ResFileName)
        Dim Img As Image = Image.FromStream(Stream)
        Stream.Close()

        Return Img

    End Function

    Public Function IconFromResource(ByVal ResFileName As String) As Icon

        Dim mAsm As Reflection.Assembly
        'Load asm to read
        mAsm = System.Reflection.Assembly.GetExecutingAssembly
        'Substitute project name for resource name
        ResFileName = mAsm.GetName.Name & "." & ResFileName
        'Change resource to Stream
        Dim Stream As IO.Stream = mAsm.GetManifestResourceStream(ResFileName)
        Dim Img As Icon = New Icon(Stream)
        Stream.Close()

        Return Img

    End Function

    Public Function BytesFromResource(ByVal ResFileName As String) As Byte()

        Dim MyBuffer() As Byte
        Dim mAsm As Reflection.Assembly
        'Load asm to read
        mAsm = System.Reflection.Assembly.GetExecutingAssembly
        'Substitute project name for resource name
        ResFileName = mAsm.GetName.Name & "." & ResFileName
        'Change resource to Stream
        Dim Stream As IO.Stream = mAsm.GetManifestResourceStream(ResFileName)

        ' Handle binary resources, instead of the above SR
        ReDim MyBuffer(Stream.Length - 1)
        Stream.Read(MyBuffer, 0, Stream.Length)

        Stream.Close()

        Return MyBuffer

    End Function

    Public Sub PlayResourceWav(ByVal ResFileName As String)

        Dim MyBuffer() As Byte
        Dim mAsm As Reflection.Assembly
        'Load asm to read
        mAsm = System.Reflection.Assembly.GetExecutingAssembly
        'Substitute project name for resource name
        ResFileName = mAsm.GetName.Name & "." & ResFileName
        'Change resource to Stream
        Dim Stream As IO.Stream = mAsm.GetManifestResourceStream(ResFileName)
        ' Handle binary resources, instead of the above SR
        ReDim MyBuffer(Stream.Length - 1)
        Stream.Read(MyBuffer, 0, Stream.Length)
        'the sound plays from the buffer after the call returns: it stays pinned until
        'the next sound starts (SND_NOSTOP: a sound still playing makes the call fail)
        Dim hWav As GCHandle = GCHandle.Alloc(MyBuffer, GCHandleType.Pinned)
        If PlaySound(MyBuffer, 0, &H1 Or &H2 Or &H4 Or &H10 Or &H2000) Then '  SND_ASYNC, SND_NODEFAULT, SND_MEMORY, SND_NOSTOP, SND_NOWAIT
            If mWavHandle.IsAllocated Then mWavHandle.Free()
            mWavHandle = hWav
        Else
            hWav.Free()
        End If
        Stream.Close()

    End Sub

    Public Function SaveResource(ByVal ResFileName As String, ByVal filename As String)

        If FileExists(filename) Then DeleteFile(filename)
        Dim MyBuffer() As Byte
        Dim mAsm As Reflection.Assembly
        'Load asm to read
        mAsm = System.Reflection.Assembly.GetExecutingAssembly
        'Substitute project name for resource name
        ResFileName = mAsm.GetName.Name & "." & ResFileName
        'Change resource to Stream
        Dim Stream As IO.Stream = mAsm.GetManifestResourceStream(ResFileName)
        ' Handle binary resources, instead of the above SR
        ReDim MyBuffer(Stream.Length - 1)
        Stream.Read(MyBuffer, 0, Stream.Length)
        Stream.Close()

        FileSave(filename, MyBuffer)

    End Function


#End Region


#Region " BYTES "


    Public Function StringToBytes(ByVal Data As String) As Byte()

        Dim mA As System.Text.Encoding

        mA = System.Text.Encoding.ASCII
        Return mA.GetBytes(Data)

    End Function

    Public Function BytesToString(ByVal mBytes() As Byte) As String

        Dim mA As System.Text.Encoding

        mA = System.Text.Encoding.ASCII
        Return mA.GetString(mBytes)

    End Function

    Public Function UnicodeBytesToString(ByVal mBytes() As Byte) As String

        Dim mA As System.Text.Encoding

        mA = System.Text.Encoding.Unicode
        Return StripTerminator(mA.GetString(mBytes))

    End Function

    Public Function ImageToBytes(ByVal mImg As Image) As Byte()

        Dim mMemoryStream As MemoryStream
        Dim imBytes() As Byte


        If Not mImg Is Nothing Then
            'Sender
            mMemoryStream = New MemoryStream

            mImg.Save(mMemoryStream, Imaging.ImageFormat.Jpeg)
            ReDim imBytes(mMemoryStream.Length - 1)
            imBytes = mMemoryStream.ToArray

            Return imBytes

        Else

        End If

    End Function

    Public Function BytesToImage(ByVal mBytes() As Byte) As Image

        Dim mMemoryStream As MemoryStream

        If Not mBytes.Length = 0 Then
            'Sender
            mMemoryStream = New MemoryStream(mBytes)

            Try

                Return Image.FromStream(mMemoryStream)

            Catch ex As Exception

            End Try

        End If


    End Function

#End Region

#Region " HASHING "

    Public Function GetHash(ByVal mBytes() As Byte) As Byte()

        Dim MD5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()

        Return MD5.ComputeHash(mBytes)

    End Function

    Public Function CompareHashes(ByVal mHash1() As Byte, ByVal mHash2() As Byte) As Boolean

        Dim mA As System.Text.Encoding

        mA = System.Text.Encoding.GetEncoding("iso-8859-1")

        Return mA.GetString(mHash1).Equals(mA.GetString(mHash2))

    End Function

    Public Function MakeBase64(ByVal Text As String) As String

        Dim encDataByte As Byte() = Nothing
        Dim encDataString As String = Nothing
        Dim mA As System.Text.Encoding

        mA = System.Text.Encoding.ASCII

        encDataByte = mA.GetBytes(Text)

        ' Convert the byte array to a base 64 string.
        encDataString = Convert.ToBase64String(encDataByte)

        Return encDataString

    End Function

#End Region

#Region " KEYBOARD STUFF "

    Public Function IsControlPressed() As Boolean

        Return GetKeyState(VK_CONTROL) < 0

    End Function

    Public Sub HandleNumberDecimalOnlyKeyPress(ByRef e As System.Windows.Forms.KeyPressEventArgs)

        If Not Char.IsNumber(e.KeyChar) And Not e.KeyChar.Equals("."c) And Not e.KeyChar.Equals(ControlChars.Back) Then
            e.Handled = True
        End If

    End Sub

    Public Sub HandleNumberOnlyKeyPress(ByRef e As System.Windows.Forms.KeyPressEventArgs)

        If Not Char.IsNumber(e.KeyChar) And Not e.KeyChar.Equals(ControlChars.Back) Then
            e.Handled = True
        End If

    End Sub

#End Region

#Region " MISCELLANIOUS "

    Public Function GetFileSizeString(ByVal zLen As Integer) As String
        Dim zTmp As String

        If zLen < 1024 Then
            zTmp = Format(zLen, "") & " bytes"
        ElseIf zLen < 1024 * 1024 Then
            zTmp = Format(zLen / 1024, "0.00") & " KB"
        ElseIf (zLen / (1024 * 1024)) > 1024 Then
            zTmp = Format(zLen / (1024 * 1024 * 1024), "0.00") & " GB"
        Else
            zTmp = Format(zLen / (1024 * 1024), "0.00") & " MB"
        End If
        GetFileSizeString = zTmp

    End Function

    Public Function IsValidEmail(ByVal strIn As String) As Boolean
        ' Return true if strIn is in valid e-mail format.
        Return Regex.IsMatch(strIn, "^([\w-\.]+)@((\[[0-9]{1,3}\." & _
               "[0-9]{1,3}\.[0-9]{1,3}\.)|(([\w-]+\.)+))([a-zA-Z]{2,4}" & _
               "|[0-9]{1,3})(\]?)$")

    End Function

    Public Function CleanCash(ByVal Cash As String) As String

        ' Cleans a string so it can be placed into a money field

        If Not IsNumeric(Cash) Then Return Nothing

        Dim mParts() As String
        Dim mTmp As String

        mTmp = ""
        If Cash.IndexOf(".") = -1 Then

            mTmp = Cash & ".00"

        Else
            mParts = Split(Cash, ".")
            If mParts(1).Length > 2 Then
                mParts(1) = mParts(1).Remove(2, mParts(1).Length - 2)
            ElseIf mParts(1).Length = 1 Then
                mParts(1) = mParts(1) & "0"
            ElseIf mParts(1).Length = 0 Then
                mParts(1) = "00"
            End If

            mTmp = Join(mParts, ".")

        End If

        mTmp = mTmp.TrimStart("0"c)
        If mTmp.StartsWith(".") Then mTmp = "0" & mTmp

        Return mTmp


    End Function

    Public Function CleanNumber(ByVal Num As String, Optional ByVal DecPlaces As Integer = 0) As String

        ' Cleans a string so it can be placed into a money field

        If Not IsNumeric(Num) Then Return Nothing

        Dim mParts() As String
        Dim mTmp As String

        mTmp = ""
        If DecPlaces > 0 Then

            If Num.IndexOf(".") > -1 Then

                mParts = Split(Num, ".")

                If mParts(1).Length > DecPlaces Then
                    mParts(1) = Left(mParts(1), DecPlaces)
                ElseIf mParts(1).Length < DecPlaces Then
                    mParts(1) = mParts(1).PadRight(DecPlaces, "0"c)
                End If

                mTmp = Join(mParts, ".")


            Else

                mTmp = (Num & ".").PadRight(Num.Length + 1 + DecPlaces, "0"c)

            End If

        Else

            If Num.IndexOf(".") > -1 Then

                mParts = Split(Num, ".")
                mTmp = mParts(0)

            Else

                mTmp = Num

            End If


        End If

        mTmp = mTmp.TrimStart("0"c)
        If mTmp.Trim.Length = 0 Then mTmp = "0"
        If mTmp.StartsWith(".") Then mTmp = "0" & mTmp

        Return mTmp


    End Function

    Public Function SQLString(ByVal InPutString As String) As String
        ' this function inspects a string for apostrophes
        ' and doubles any found to allow for implantation
        ' in an sql command text string

        ' 'this function is for handling actual data values
        ' to be concatenated into sql command text strings
        Return Replace(InPutString, "'", "''")

    End Function

    Public Function AreStringArraysIdentical(ByVal Array1() As String, ByVal Array2() As String) As Boolean

        Return (Join(Array1, " ") = Join(Array2, " "))

    End Function

    Public Function VersionString() As String

        Dim info As FileVersionInfo = _
        FileVersionInfo.GetVersionInfo( _
System.Reflection.Assembly.GetExecutingAssembly.Location)

        Return info.FileMajorPart & "." & _
            info.FileMinorPart & "." & _
            info.FileBuildPart.ToString.Substring(0, 1) & _
            "." & _
            info.FilePrivatePart.ToString.Substring(0, 1)

    End Function

#End Region

#Region " INI FILES "

    Public Sub INIWrite(ByVal FileName As String, ByVal Section As String, ByVal Key As String, ByVal Text As String)

        Call WritePrivateProfileString(Section, Key, Text, FileName)

    End Sub

    Public Function INIRead(ByVal FileName As String, ByVal Section As String, ByVal Key As String, _
    Optional ByVal DefaultValue As String = "") As String

        Dim ReturnStr As String
        Dim Size As Long
        'create a buffer string
        ReturnStr = Space(255)

        'get the value from the INI file
        Size = GetPrivateProfileString(Section, Key, "", ReturnStr, Len(ReturnStr), FileName)

        'remove unwanted characters from string
        ReturnStr = Microsoft.VisualBasic.Left(ReturnStr, Size)

        If ReturnStr.Length = 0 Then ReturnStr = DefaultValue

        Return ReturnStr

    End Function

    Public Sub INIDeleteSection(ByVal FileName As String, ByVal Section As String)

        Call DeletePrivateProfileSection(Section, 0, 0, FileName)

    End Sub

    Public Sub INIDeleteKey(ByVal FileName As String, ByVal Section As String, ByVal Key As String)

        Call WritePrivateProfileString(Section, Key, Nothing, FileName)

    End Sub

    Public Function INIReadAllSection(ByVal FileName As String, Optional ByVal Section As String = "") As List(Of String)

        Dim CurSection As String

        CurSection = ""

        Dim DoCurSection As Boolean

        DoCurSection = True

        IniData = New List(Of String)

        Dim TmpLine As String

        Dim Reader As New System.IO.StreamReader(FileName)
        Do Until Reader.EndOfStream
            TmpLine = Reader.ReadLine.Trim
            If TmpLine.Length And CInt(IsSection(TmpLine)) Then

                ' NEW SECTION
                CurSection = RemoveBrackets(TmpLine)
                If Section.Length > 0 And Not CurSection.ToUpper = Section.ToUpper Then DoCurSection = False Else DoCurSection = True

            End If

            If TmpLine.Length And CInt(DoCurSection) And CInt(Not IsSection(TmpLine)) Then

                ' READ DATA
                Dim TmpStr As String
                If Section.Length > 0 Then
                    Dim aStr() As String = TmpLine.Split(AssignChar)
                    TmpStr = aStr(0) & SplitChar
                    If aStr.Length > 1 Then
                        TmpStr &= aStr(1)
                        For z As Integer = 2 To aStr.Length - 1
                            TmpStr &= AssignChar & aStr(z)
                        Next
                    End If
                    IniData.Add(TmpStr)
                Else
                    IniData.Add(((CurSection.ToUpper & SplitChar) & TmpLine))
                End If

            End If
        Loop
        Reader.Close()

        Return IniData

    End Function

    Private Function GetSection(ByVal TmpLine As String) As String

        Dim DivPos As Integer = TmpLine.IndexOf(SplitChar)
        If DivPos = 0 Then
            Return ""        'Bogus line
        Else
            Return TmpLine.Substring(0, DivPos)
        End If

    End Function

    Private Function IsMatch(ByVal Source As String, ByVal FindStr As String) As Boolean

        Return (StrComp(Source, FindStr, CompareMethod.Text) = 0)

    End Function

    Private Function IsSection(ByVal TempLine As String) As Boolean

        Return ((TempLine.StartsWith(SectionStart)) And (TempLine.EndsWith(SectionEnd)))

    End Function

    Private Function RemoveBrackets(ByVal TempLine As String) As String

        Return TempLine.Substring(1, TempLine.Length - 2)

    End Function

#End Region

#Region " LOAD LISTVIEW "

    Public Function ListviewFind(ByVal LV As ListView, ByVal FindWhat As String, Optional ByVal WholeItemText As Boolean = False) As Integer

        Dim iFindItem As LVFINDINFO
        Dim Location As Integer = -1

        If WholeItemText Then
            iFindItem.flags = LVFI_STRING
        Else
            iFindItem.flags = LVFI_PARTIAL
        End If
        iFindItem.psz = FindWhat
        iFindItem.lParam = 0
        iFindItem.pt.X = 0
        iFindItem.pt.Y = 0
        iFindItem.vkDirection = 0

        Location = SendMessage(LV.Handle, LVM_FINDITEM, -1, iFindItem)

        Return Location

    End Function

    Public Sub NoListviewHScrollbar(ByVal mLV As ListView)

        Dim n As Long = SendMessage(mLV.Handle, LVM_GETCOUNTPERPAGE, 0, 0)

        Dim mw As Long

        If n < mLV.Items.Count Then
            ' We have a vertical scrollbar
            mw = mLV.Width - SystemInformation.VerticalScrollBarWidth
        Else
            ' No vertical scrollbar is displayed
            mw = mLV.Width
        End If
        If mLV.Columns.Item(0).Width <> mw Then
            ' Fixes a resizing problem
            mLV.Columns(0).Width = mw
        End If

    End Sub

#End Region

#Region " TREEVIEW PARENT NODE "

    Public Function GetNodeAtPoint(ByVal mTV As TreeView, ByVal e As MouseEventArgs) As TreeNode

        Dim mTVHT As TVHITTESTINFO
        mTVHT.pt.x = e.X
        mTVHT.pt.y = e.Y
        Dim hItem As Integer = SendMessage(mTV.Handle, TVM_HITTEST, 0, mTVHT)
        If hItem Then

            If mTVHT.flags And TVHT_ONITEM Then

                Return TreeNode.FromHandle(mTV, New IntPtr(hItem))

            End If
        End If

    End Function

#End Region

#Region " SERIALIZE "

    Public Function LoadSerializedObject(ByVal mPath As String) As Object
        'Load in serialized doohickey

        Dim bf As BinaryFormatter
        Dim fs As FileStream
        Dim return_obj As Object


        If File.Exists(mPath) Then

            bf = New BinaryFormatter
            fs = New FileStream(mPath, FileMode.Open, FileAccess.Read)

            If fs.Length > 0 Then

                Try
                    return_obj = bf.Deserialize(fs)

                Catch ex As Exception

                End Try

            End If

            fs.Close()

        End If

        Return return_obj

    End Function

    Public Sub SaveSerializedObject(ByVal mPath As String, ByVal obj As Object)
        'Save serialized doohickey

        Dim bf As BinaryFormatter
        Dim fs As FileStream
        Dim ms As New MemoryStream

        'serialize into memory first: an object that cannot be serialized
        'throws here, before the old file is touched
        bf = New BinaryFormatter()
        bf.Serialize(ms, obj)

        If File.Exists(mPath) Then DeleteFile(mPath)

        'file doesn't exist?  magically create it at the same place
        'where you stashed your original file
        fs = New FileStream(mPath, FileMode.Create, FileAccess.ReadWrite)

        Try
            ms.WriteTo(fs)
        Catch ex As Exception

        End Try

        fs.Close()

    End Sub

#End Region

#Region " STRING STUFF "

    Public Function StripTerminator(ByVal mString As String) As String
        Dim intZeroPos As Integer

        intZeroPos = mString.IndexOf(Chr(0))
        If intZeroPos > -1 Then
            StripTerminator = mString.Remove(intZeroPos, mString.Length - intZeroPos)
        Else
            StripTerminator = mString
        End If

    End Function

    Public Function RandomNumber(ByVal Max As Double, ByVal min As Double) As Object
        Randomize()
        Return CInt(Int(((Max - min + 1) * Rnd()) + min))
    End Function

    Public Function PlainBoboIt(ByVal ToBobo As String) As String

        Dim Pass As String
        Dim Bobo As String
        Dim S As Long
        Dim CX As Long

        Pass = "YOUR_OBFUSCATION_KEY"

        Bobo = Space(Len(ToBobo))

        S = 1

        For CX = 1 To Len(ToBobo)

            If S > Len(Pass) Then
                S = 1
            End If

            Mid(Bobo, CX, 1) = Chr(Asc(Mid(ToBobo, CX, 1)) Xor Asc(Mid(Pass, S, 1)))
            If Asc(Mid(Bobo, CX, 1)) = 0 Then Mid(Bobo, CX, 1) = Mid(ToBobo, CX, 1)

            S = S + 1

        Next CX
        Return Bobo

    End Function

    Public Function IsNetAvailable() As Boolean

        Dim entry As IPHostEntry
        Dim hostname As String
        Dim ok As Boolean
        Dim request As HttpWebRequest
        Dim address As String


        request = WebRequest.Create("http://www.vendor.example")
        address = request.Address.Host

        Try
            entry = Dns.GetHostByName(address)
            hostname = entry.AddressList.GetValue(0).ToString
            ok = True
        Catch ex As Exception
            ok = False
        End Try

        Return ok

    End Function


#End Region

End Class
