''' <summary>
''' Constants with values.
''' </summary>
Module Constants

    ' Logging
    Public Const LOGGING_ALWAYS As String = ""
    ''' <summary>
    ''' Default log category name.
    ''' </summary>
    Public Const LOGGING_DEFAULT As String = "automationmonitor"
    ''' <summary>
    ''' Verbose category derived from the default, giving "automationmonitor_verbose".
    ''' </summary>
    Public Const LOGGING_VERBOSE As String = LOGGING_DEFAULT & "_verbose"

    Public Const REG_SETTINGSLOCATION As String = "HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration"

    ' Registry keys
    Public Const REGKEY_AUTOMONLASTEMAIL As String = "AutomationMonitorLastEmail"

End Module
