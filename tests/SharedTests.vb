Imports Xunit
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The shared classes that every part links in: log filter, registry default value, file names.
''' </summary>
Public Class SharedTests

    <Fact>
    Public Sub LogWritesOnlyTheListedLevels()
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "logtest" & Guid.NewGuid.ToString("N")) & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(sDir)
        ' EventlogRateBit "0|2" lists the levels that are written. Level 1 is not listed, so its
        ' entry must stay out of the log.
        Dim objLog As New norviza.cls_LogEvents With {.PathAllUserApplication = sDir, .ApplicationName = "t", .EventlogRateBit = "0|2"}
        ' Three Eventlog overloads are used: message only, procedure plus message, and a
        ' StringBuilder. All of them write to the same file.
        objLog.Eventlog("main entry", norviza.cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        objLog.Eventlog("proc", "level one", norviza.cls_LogEvents.EventPriority.Events1Interessting, EventLogEntryType.Information, False)
        objLog.Eventlog(New Text.StringBuilder("level two"), norviza.cls_LogEvents.EventPriority.Events2ScanFolder, EventLogEntryType.Information, False)
        ' The log file name is ApplicationName plus .log, joined directly to
        ' PathAllUserApplication. This is why sDir ends in a separator.
        Dim sLog As String = IO.File.ReadAllText(sDir & "t.log")
        Assert.Contains("main entry", sLog)
        Assert.Contains("level two", sLog)
        Assert.DoesNotContain("level one", sLog)
    End Sub

    <Fact>
    Public Sub CreateValueWritesTheDefaultValue()
        Dim objReg As New norviza.cls_NGSRegistry
        Dim sKey As String = "test" & Guid.NewGuid.ToString("N") & "\shellex"
        ' The value name "(Default)" is written to the key's unnamed default value, not to a value
        ' literally called (Default), as the next two checks show.
        Assert.True(objReg.CreateValue(norviza.cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, sKey, "(Default)", "Handler.Class"))
        Using rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(sKey)
            Assert.Equal("Handler.Class", rk.GetValue(""))
            Assert.Null(rk.GetValue("(Default)"))
        End Using
    End Sub

    <Fact>
    Public Sub FileNamesAndRecorderExtensions()
        Dim objFU As New norviza.cls_FileUtilities
        ' The extension match ignores case and accepts forward-slash paths. A file named dev with
        ' no extension is rejected.
        Assert.True(objFU.IsValidWelbetorFile("/data/run1.GDS"))
        Assert.True(objFU.IsValidWelbetorFile("run1.wdf"))
        Assert.False(objFU.IsValidWelbetorFile("/data/run1.txt"))
        Assert.False(objFU.IsValidWelbetorFile("/data/dev"))
        Assert.Equal("run1.dev", objFU.GetFileNameOnly("/data/run1.dev", True))
        Assert.Equal("run1", objFU.GetFileNameOnly("/data/run1.dev", False))
        ' With True, GetPathOnly appends a backslash even when the input uses forward slashes.
        Assert.Equal("/data\", objFU.GetPathOnly("/data/run1.dev", True))
        Assert.Equal("/data", objFU.GetPathOnly("/data/run1.dev", False))
    End Sub

    <Fact>
    Public Sub FileLinesSavesAndIniSections()
        Dim objFU As New norviza.cls_FileUtilities
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "futest" & Guid.NewGuid.ToString("N"))
        IO.File.WriteAllText(sFile, "first" & vbCrLf & "second" & vbCrLf & "third")
        Assert.Equal("second", objFU.ReadLine(sFile, 2))
        Call objFU.FileSave(sFile, "new")
        Assert.Equal("new", IO.File.ReadAllText(sFile))
        ' A Process object cannot be serialized. The failed save must leave the earlier file
        ' content untouched.
        Assert.ThrowsAny(Of Exception)(Sub() objFU.SaveSerializedObject(sFile, Process.GetCurrentProcess()))
        Assert.Equal("new", IO.File.ReadAllText(sFile))
        Call objFU.SaveSerializedObject(sFile, "saved")
        Assert.Equal("saved", objFU.LoadSerializedObject(sFile))
        IO.File.WriteAllText(sFile, "[A]" & vbLf & "k=1" & vbLf & "[B]" & vbLf & "k=2=3" & vbLf)
        ' Section lookup ignores case, so "b" finds [B]. The entry k=2=3 comes back as k€2=3, with
        ' the first '=' replaced by '€'.
        Assert.Equal({"k€2=3"}, objFU.INIReadAllSection(sFile, "b").ToArray)
        IO.File.Delete(sFile)
    End Sub

    <Fact>
    Public Sub RandomNumberStaysInRange()
        Dim objFU As New norviza.cls_FileUtilities
        For i As Integer = 1 To 200
            ' RandomNumber takes the upper bound first. All 200 draws must land in 1 to 3
            ' inclusive.
            Assert.InRange(CInt(objFU.RandomNumber(3, 1)), 1, 3)
        Next
    End Sub

    <Fact>
    Public Sub PCTimeZoneDetails()
        Dim dtUTC As DateTime, iOffset As Integer, tz As TimeZone = Nothing, bDaylightActive As Boolean, sName As String = ""
        Dim dtStart As DateTime, dtEnd As DateTime, iDelta As Integer, bDaylightSet As Boolean
        Call New norviza.cls_data().GetPCTimeZoneDetails(dtUTC, iOffset, tz, bDaylightActive, sName, dtStart, dtEnd, iDelta, bDaylightSet)
        ' The ±5 s window allows for the time between the call and the check.
        Assert.InRange((DateTime.UtcNow - dtUTC).TotalSeconds, -5, 5)
        Assert.Equal(CInt(TimeZone.CurrentTimeZone.GetUtcOffset(Now).TotalMinutes), iOffset)
        Assert.Equal(TimeZone.CurrentTimeZone.StandardName, sName)
        Assert.Equal(TimeZone.CurrentTimeZone.IsDaylightSavingTime(Now), bDaylightSet)
    End Sub

End Class
