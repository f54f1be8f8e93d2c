Imports Xunit
Imports AdvancedContent

''' <summary>
''' AdvancedContent's start path: settings and command line.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' AppStatus and gl_sCommandSourceFile are shared state, so each case resets them. Facts run
    ''' one at a time because of the assembly attribute in SharedTests.
    ''' </summary>
    Private Sub ResetStatus()
        AppStatus.ShowInfoForm = False
        AppStatus.ShowAbout = False
        AppStatus.StartFromCommand = False
        gl_sCommandSourceFile = ""
    End Sub

    <Fact>
    Public Sub MainReadMakesTheSettingsFolderAndHandsTheLevelsOn()
        Dim sFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "AdvancedContent")
        IO.Directory.CreateDirectory(sFolder)
        IO.File.WriteAllText(IO.Path.Combine(sFolder, "AdvancedContent.ini"), "[Settings]" & vbLf & "EventlogRateBit=0|3" & vbLf)
        ' fkt_MainRead reads EventlogRateBit from the ini in the common application data folder
        ' and hands it and the settings path on to norviZa.
        Assert.True(fkt_MainRead())
        Assert.True(IO.Directory.Exists(gl_sPathAllUserApplication))
        Assert.Equal("0|3", gl_sEventlogRate)
        Assert.Equal("0|3", mod_globalvariable.norviZa.EventlogRateBit)
        Assert.Equal(gl_sPathAllUserApplication, mod_globalvariable.norviZa.PathAllUserApplication)
        Assert.True(gl_bDemoVersion)
    End Sub

    <Fact>
    Public Sub CommandLineSwitchesAndPaths()
        Dim sDev As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "sample.dev")
        Dim sOther As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tests.dll")
        ResetStatus()
        ' Switches are case-insensitive and may repeat. /file: takes the path after the colon
        ' without checking that it exists, and it leaves StartFromCommand unset.
        Assert.True(ProcessCommandArgs({"/infos", "/INFOS", "/about", "/file:/x/Data.dev"}))
        Assert.True(AppStatus.ShowInfoForm)
        Assert.True(AppStatus.ShowAbout)
        Assert.Equal("/x/Data.dev", gl_sCommandSourceFile)
        Assert.False(AppStatus.StartFromCommand)

        ResetStatus()
        ' A bare existing path after the program name becomes the source file and sets
        ' StartFromCommand.
        Assert.True(ProcessCommandArgs({"prog", sDev}))
        Assert.Equal(sDev, gl_sCommandSourceFile)
        Assert.True(AppStatus.StartFromCommand)

        ResetStatus()
        ' Both a missing path and an existing file that is not a recorder file are ignored. A
        ' Nothing argument list returns False.
        Assert.True(ProcessCommandArgs({"prog", "/nowhere/missing.dev", sOther}))
        Assert.Equal("", gl_sCommandSourceFile)
        Assert.False(AppStatus.StartFromCommand)
        Assert.False(ProcessCommandArgs(Nothing))
    End Sub

End Class
