' Holds the program-wide state the other modules read and write. This includes the paths and names
' filled in by fkt_ReadVersion, the licence results set by fkt_SerialCheckOK, the regional
' separators taken from the current culture when the module is first used, the measurement arrays,
' and shared helper objects such as clsFU and clsLog. Nothing here enforces an order of calls.
' gl_sPathAllUserApplication and gl_sPrgName stay empty until fkt_MainRead runs, so any code that
' builds ini or crc file paths from them must run after it.
Imports System.Runtime.InteropServices

Module mod_globalvariable

#Region "Funktionen für MUTEX-Lock"
    Public gl_lMutexHandle As Long

    ''' <summary>
    ''' The field order must match the Win32 SECURITY_ATTRIBUTES layout because the structure is
    ''' passed by reference to CreateMutex; nLength is the structure size in bytes.
    ''' </summary>
    Structure SECURITY_ATTRIBUTES
        Dim nLength As Integer
        Dim lpSecurityDescriptor As Integer
        Dim bInheritHandle As Integer
    End Structure

    ''' <summary>
    ''' This is the ANSI entry point, and VBByRefStr marshals the name as a by-reference string. A
    ''' nonzero bInitialOwner asks for initial ownership. If a mutex of that name already exists,
    ''' Win32 returns a handle to the existing one rather than failing.
    ''' </summary>
    Public Declare Function CreateMutex Lib "kernel32" Alias "CreateMutexA" (ByRef lpMutexAttributes As SECURITY_ATTRIBUTES, ByVal bInitialOwner As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpName As String) As Integer
    Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Integer
#End Region

#Region "Daten Variable für Berechnungen"
    Public gl_iMeasurementcountStart As Integer
    Public gl_iMeasurementcount As Integer
    Public gl_iMathcountStart As Integer
    Public gl_iMathcount As Integer
    Public gl_iExtcountStart As Integer
    Public gl_iExtcount As Integer

    ''' <summary>
    ''' checklic fills this bitmask, and fkt_SerialCheckOK copies bits 0 to 5 into the gl_bLicence*
    ''' flags. For example, 5 (binary 101) sets gl_bLicence90Days and gl_bLicenceOption3 and clears
    ''' the other four.
    ''' </summary>
    Public gl_iLicenceOptionen As Integer
    Public gl_bAdmin As Boolean
    ''' <summary>
    ''' ProcessCommandArgs sets this to True when it meets the /RENEW switch.
    ''' </summary>
    Public gl_bRenew As Boolean
    Public gl_bChangeSettings As Boolean

    Public gl_sFileExt As String

    Public dy_messdatetimearray() As String
    Public dy_messdatearray() As String
    Public dy_messtimearray() As String
    Public dy_messtimearrayeasy() As String
    Public dy_messtimearraymsec() As String
    Public dy_messdataarrayChannelmin(,) As Double
    Public dy_messdataarrayChannelmax(,) As Double
    Public gl_sFileInfo(,) As String
    Public dy_ArrayChNo() As String
    Public gl_iChannelCount As Integer
    Public gl_lDataCount As Long
    Public dy_dateAlarmStatusarray(,) As String
    Public dy_ArrayLinearScaleFlag() As Integer
    Public dy_ArrayChannellogMin() As Integer
    Public dy_ArrayChannellogMax() As Integer
    Public dy_ArrayDisplayMin() As Double
    Public dy_ArrayDisplayMax() As Double
    Public dy_ArrayDisplayLogMin() As Integer
    Public dy_ArrayDisplayLogMax() As Integer

    Public gl_dtPCCurrentUTC As DateTime
    Public gl_iPCCurrentOffset As Integer    '=TimeZone.CurrentTimeZone.GetUtcOffset(timDate)
    Public gl_dtPCCurrentTimeZone As TimeZone   '= TimeZone.CurrentTimeZone()
    Public gl_bPCIsDaylightSavingTimeActive As Boolean    '=True/False
    Public gl_bPCDaylightSavingTimeIsSet As Boolean          '= gl_dtPCCurrentTimeZone.IsDaylightSavingTime(timDate)

    Public gl_sPCCurTimeZoneName As String                 '= gl_dtPCCurrentTimeZone.StandardName()
    Public gl_dtDaylightStart As DateTime                  '= gl_dtPCCurrentTimeZone.GetDaylightChanges(timDate.Year).Start.DateTime()
    Public gl_dtDaylightEnd As DateTime                    ' = gl_dtPCCurrentTimeZone.GetDaylightChanges(timDate.Year).End.DateTime()
    Public gl_iDaylightDelta As Integer                    '= gl_dtPCCurrentTimeZone.GetDaylightChanges(timDate.Year).Delta.Minutes
#End Region

    ''' <summary>
    ''' fkt_MainRead hands this object gl_sPathAllUserApplication and gl_sEventlogRate, so it holds
    ''' real values only after that call.
    ''' </summary>
    Public norviZa As New norviza.cls_data

#Region "Lizenz Variable"
    ''' <summary>
    ''' This starts as True. fkt_ReadRegistrySettings replaces it with the negation of
    ''' fkt_SerialCheckOK for today's date, so the program stays in demo mode until a check passes.
    ''' </summary>
    Public gl_bDemoVersion As Boolean = True
    Public gl_sLicenceName As String = ""
    Public gl_sLicenceSerialno As String = ""
    ''' <summary>
    ''' checklic writes this. When it differs from gl_sLicenceSerialno and the check passed,
    ''' fkt_SerialCheckOK saves it to the .crc file as c2, replacing the stored serial.
    ''' </summary>
    Public gl_sLicenceSerialnoCry As String = ""
    ''' <summary>
    ''' fkt_SerialCheckOK reads this only when gl_bLicence90Days is set. It prefixes "20" to the
    ''' first two characters and joins the character pairs at offsets 2 and 4 into a date. Text
    ''' shorter than six characters throws inside the Try, so the check fails.
    ''' </summary>
    Public gl_sLicenceDate As String = ""
    ''' <summary>
    ''' fkt_SerialCheckOK tries these IDs in this order and stops at the first one for which
    ''' checklic returns 0. If none is accepted, the outputs of the last attempt stay in the
    ''' globals.
    ''' </summary>
    Public gl_sLicenceProgID() As String = {"R", "S", "T", "C"}
    ''' <summary>
    ''' These flags keep their defaults whenever fkt_SerialCheckOK returns early because
    ''' fkt_SerialRead found no stored serial. Only the bit loop overwrites them.
    ''' </summary>
    Public gl_bLicence90Days As Boolean = True
    Public gl_bLicenceOneProject As Boolean = True
    Public gl_bLicenceOption3 As Boolean = True
    Public gl_bLicenceOption4 As Boolean = True
    Public gl_bLicenceOption5 As Boolean = True
    Public gl_bLicenceWelbetorOnly As Boolean = False
#End Region

#Region "Globale Variable"
    ' Globale Variable mit Pfaden und allgemeiner Info
    Public gl_sAppExeName As String = ""       ' aktuell ausgeführtes Programm mit Vollpfad 
    Public gl_sExeName As String = ""
    Public gl_sExeVersion As String = ""
    Public gl_sLocalPCName As String = ""      ' Name des lokalen Rechners
    ''' <summary>
    ''' fkt_ReadVersion fills this with a trailing backslash, so callers can append a file name
    ''' directly.
    ''' </summary>
    Public gl_sPathApplication As String = ""
    ''' <summary>
    ''' This holds CommonApplicationData plus gl_sPrgName, ending in a backslash, and
    ''' fkt_ReadVersion creates the folder if it is missing. The ini, crc and debug.txt paths are
    ''' all built by appending to it.
    ''' </summary>
    Public gl_sPathAllUserApplication As String = ""
    Public gl_iEventlogRate As Integer = 0              'Eventlogging Prioritäten
#End Region

#Region "Error Strings für Err-Handling"
    ''' <summary>
    ''' fkt_ReadRegistrySettings overwrites this with "Error line: " and Err.Erl, the last numbered
    ''' label passed before the exception, and then logs it.
    ''' </summary>
    Public dy_sErrorMessage As String = ""
    Public dy_sErrorProzedure As String = ""
#End Region

#Region "MultiLanguage"
    Public ti_O As String = ""
    Public ti_B As String = ""
    Public ti_C As String = ""
    Public ti_C1 As String = ""
    Public ti_C2 As String = ""
    Public ti_C3 As String = ""

    Public ti_L As String = ""
    Public ti_LL As String = ""
    Public ti_LLL As String = ""
    Public ti_LLLL As String = ""

    Public ti_F As String = ""
    Public ti_DD As String = ""
    Public ti_MM As String = ""
    Public ti_YY As String = ""
    Public ti_YYYY As String = ""
    Public ti_HH As String = ""
    Public ti__mm As String = ""
    Public ti_SS As String = ""
    Public ti_S As String = ""

    Public ti_1 As String = ""
    Public ti_2 As String = ""
    Public ti_3 As String = ""
    Public ti_4 As String = ""
    Public ti_5 As String = ""
    Public ti_6 As String = ""
    Public ti_7 As String = ""
    Public ti_8 As String = ""
    Public ti_9 As String = ""
    Public ti_10 As String = ""
    Public ti_11 As String = ""
    Public ti_12 As String = ""
    Public ti_13 As String = ""
    Public ti_14 As String = ""
    Public ti_15 As String = ""
    Public ti_16 As String = ""
    Public ti_17 As String = ""
    Public ti_18 As String = ""
    Public ti_19 As String = ""
    Public ti_20 As String = ""
    Public ti_21 As String = ""
    Public ti_22 As String = ""
    Public ti_23 As String = ""
    Public ti_24 As String = ""
    Public ti_25 As String = ""
    Public ti_26 As String = ""
    Public ti_27 As String = ""
    Public ti_28 As String = ""
    Public ti_29 As String = ""
    Public ti_30 As String = ""
    Public ti_31 As String = ""
    Public ti_32 As String = ""
    Public ti_33 As String = ""
    Public ti_34 As String = ""
    Public ti_35 As String = ""
    Public ti_36 As String = ""
    Public ti_R As String = ""
    Public gl_sLanguageFile As String = ""
#End Region

#Region "Systemeinstellungen der Regional Settings"
    Public gl_sSerialNo As String = ""
    ''' <summary>
    ''' These separators come from CurrentCulture at module initialisation. The decimal and
    ''' thousands values use the currency format, which can differ from the number-format values
    ''' held in gl_sDecSeparator and gl_sThousSeparator.
    ''' </summary>
    Public gl_sCulture As String = System.Globalization.CultureInfo.CurrentCulture.ToString
    Public gl_sSystemListSeparator As String = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator
    Public gl_sSystemDecSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
    Public gl_sSystemThousSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator
    Public gl_sSystemDateSeparator As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
    Public gl_sSystemTimeSeparator As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator
    ''' <summary>
    ''' This keeps a reference to the culture in effect at first use, so later changes to
    ''' CurrentCulture do not alter it.
    ''' </summary>
    Public gl_CultureOriginal As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture

    ''' <summary>
    ''' These start equal to the system values but are separate fields, so they can be changed while
    ''' the system values stay available.
    ''' </summary>
    Public gl_sListSeparator As String = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator
    Public gl_sDecSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    Public gl_sThousSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
    Public gl_sDateSeparator As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
    Public gl_sTimeSeparator As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator

    Public gl_sHelpfile As String = ""
    Public gl_sWebsite As String = "http://www.vendor.example"
    Public gl_iPopupdelaytime As Integer = 5000
#End Region

#Region "Device und Einstellungen"
    Public gl_sItemDescription As String = ""
    Public gl_sDeviceType As String = ""
    Public gl_lMeasChannelCount As Integer = 48
    Public gl_lMathChannelCount As Integer = 160
    Public gl_lExtChannelCount As Integer = 320
    Public gl_lMathChannelStart As Integer = 101
    Public gl_lExtChannelStart As Integer = 201

    Public gl_lCtrChannelStart As Integer = 0
    Public gl_lCtrChannelCount As Integer = 0

    Public gl_sSampleRate As String = ""
    Public gl_sStartDate As String = ""
    Public gl_sStartTimeMsec As String = ""
#End Region

#Region "Class Files"
    ''' <summary>
    ''' fkt_ReadRegistrySettings creates its own local cls_NGSRegistry and cls_FileUtilities instead
    ''' of using these shared instances.
    ''' </summary>
    Public clsFU As New cls_FileUtilities
    Public clsTAp As New cls_ThisApp
    Public clsReg As New cls_NGSRegistry
    Public clsConvert As New yadv_basicfunctions.cls_convert
#End Region

#Region "Variable zum Kopieren"
    ''' <summary>
    ''' fkt_ReadRegistrySettings sets this to gl_sPathAllUserApplication &amp; gl_sPrgName &amp;
    ''' ".ini", and DAQStandard and EventlogRateBit are read from it.
    ''' </summary>
    Public gl_sDAQStandard As String = ""
    Public gl_sIniFile As String = ""
    Public gl_iPenWidth As Integer = 1

    Public gl_ListMeasurementValueFile As New List(Of norviza.cls_ListMeasurementValues)
    ''' <summary>
    ''' fkt_ReadRegistrySettings sets this to True only when debug.txt exists in the all-users
    ''' application folder.
    ''' </summary>
    Public gl_bDebug As Boolean = False
    Public gl_bShowChartAbbruch As Boolean = False
    ''' <summary>
    ''' fkt_MainRead sets ApplicationName, PathAllUserApplication and EventlogRateBit on this
    ''' object. Log calls made before that run with its defaults.
    ''' </summary>
    Public clsLog As New cls_LogEvents
    Public gl_iStatus As Integer = 0
    ''' <summary>
    ''' Kept as text, as read from the ini file with default "0", and handed on to clsLog and
    ''' norviZa.
    ''' </summary>
    Friend gl_sEventlogRate As String = "0"
    Public gl_sFilename As String = ""
    ''' <summary>
    ''' ProcessCommandArgs fills this either from a /FILE: switch or from a bare argument naming an
    ''' existing file that passes IsValidWelbetorFile.
    ''' </summary>
    Public gl_sCommandSourceFile As String = ""
    Friend AppStatus As New cls_ApplicationStatus

#End Region

End Module
