''' <summary>
''' Does all of its work in the form's Load handler as a one-shot setup step. It reads the version
''' and turns the command-line arguments into the process exit code. Only when both the renew and
''' admin flags hold does it re-register AdvancedContentExp.dll for COM with RegAsm and write shell
''' context-menu handler keys for a fixed set of file types. Every path ends in End, so the process
''' quits after Load and the form is never left open.
''' </summary>
Public Class frm_main
    Private Sub frm_main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim sArguments, RegAsm, SysRoot As String
        fkt_ReadVersion()
        ' The exit code is set from ProcessCommandArgs before any check below, so it is set even
        ' when a message box is shown instead of registering.
        Environment.ExitCode = ProcessCommandArgs(System.Environment.GetCommandLineArgs())

        ' The checks run in order: a missing renew flag wins over a missing admin flag, so a user
        ' lacking both sees only the first message, and RegAsm and registry work happen only when
        ' both flags are True.
        If Not gl_bRenew Then
            MsgBox("Please run AdvancedContent.exe")
        ElseIf Not gl_bAdmin Then
            MsgBox("Please run the program with administrative rights!")
        Else
            ' gl_sPathApplication is joined straight onto the DLL name, so it must already end in
            ' a separator, e.g. C:\App\ gives C:\App\AdvancedContentExp.dll.
            sArguments = "/unregister " & gl_sPathApplication & "AdvancedContentExp.dll"
            SysRoot = Environment.GetEnvironmentVariable("SystemRoot")
            ' Uses the RegAsm of .NET Framework v2.0.50727 from the 32-bit Framework folder under
            ' %SystemRoot%, so on a 64-bit system the COM registration lands in the 32-bit view.
            RegAsm = SysRoot & "\Microsoft.NET\Framework\v2.0.50727\RegAsm.exe"

            ' Unregisters first so that a registration left by an earlier install is removed
            ' before the new one is written; the Boolean from OpenDocument is not acted on, so a
            ' failed run does not stop the later steps.
            If OpenDocument(sArguments, RegAsm) Then
            End If

            ' /codebase records the DLL's file location in the COM registration, so COM loads it
            ' from the application folder rather than from the global assembly cache.
            sArguments = "/codebase " & gl_sPathApplication & "AdvancedContentExp.dll"
            If OpenDocument(sArguments, RegAsm) Then
            End If

            ' Each extension gets a shellex\ContextMenuHandlers subkey named by the same CLSID,
            ' with the handler's class name as its value, which is how Explorer finds a
            ' context-menu extension for that file type; this group covers .gse, .gsd, .gev, .gds,
            ' .dev and .dds.
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".gse\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".gsd\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".gev\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".gds\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".dev\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".dds\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")

            ' The same handler key for .dad, .dae, .dbd and .dbe.
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".dad\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".dae\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".dbd\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".dbe\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")

            ' The same handler key for .mxd, .mxs, .cds, .cev and .wdf.
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".mxd\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".mxs\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".cds\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".cev\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, ".wdf\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")

            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "GSE_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "GSD_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "GEV_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "GDS_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "DEV_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "DDS_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")

            ' These are the auto-file counterparts of the .dad to .dbe group.
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "DAD_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "DAE_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "DBD_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "DBE_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")

            ' These are the auto-file counterparts of the .mxd to .wdf group.
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "MXD_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "MXS_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "CDS_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "CEV_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
            clsReg.CreateValue(cls_NGSRegistry.ERegistryPossibleRoots.HKEY_CLASSES_ROOT, "WDF_auto_file\shellex\ContextMenuHandlers\{0434497B-4399-49B7-8EBE-1205430B87CD}", "(Default)", "AdvancedContentExp.FileContextMenuExt")
        End If

        End
    End Sub

End Class
