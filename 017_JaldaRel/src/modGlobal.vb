Module modGlobal
    Public Const gb_debug = True
    Public go_logger As WeldaVan.Configuration.FileLogger

    Public gs_mibelorAppName As String ' eg. MIBELOR_Sage // This also determines the registry key where the settings will be stored - HKCU\Software\[WeldaVan]JaldaRel
    ''' <summary>
    ''' Fixed application name used for registry settings.
    ''' </summary>
    Public Const CONST_REG_APP_NAME = "JaldaRel"
    Public gs_fullRegAppName As String
    Public gl_notifyAction As Integer
    Public gs_inNumReport As String
    Public go_inNumReportObject As New WeldaVan.XmlApi.Report
    Public gb_logMissedCalls As Boolean

    ''' <summary>
    ''' CR LF pair used as the line break in systray notification text.
    ''' </summary>
    Public Const SYSTRAYNOTIFY_NEWLINE = Chr(13) + Chr(10)

    ' Notification actions
    Public Const CONST_NOTIFYACTION_SHOWTAB = 0
    ''' <summary>
    ''' Action codes: 0 shows a tab, 1 answers a call.
    ''' </summary>
    Public Const CONST_NOTIFYACTION_ANSWERCALL = 1

    Public Const CONST_HELPER_EXE_NAME = "PSCRMTAPIHelper.exe"
End Module
