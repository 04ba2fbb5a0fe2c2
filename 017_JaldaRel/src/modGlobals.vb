''' <summary>
''' Holds state and named constants shared across the program: two mutable globals, a debug flag,
''' and string names of settings sections and keys. Most key names are paired with a same-named
''' _DEFAULT constant whose type (String, Integer or Short) matches the kind of value stored under
''' that key.
''' </summary>
Module modGlobals

    ''' <summary>
    ''' A Public Boolean field starts as False until some code sets it.
    ''' </summary>
    Public gb_configFormOpen As Boolean

    ''' <summary>
    ''' Being Const, its value is fixed at compile time, so switching it needs a rebuild.
    ''' </summary>
    Public Const gb_debug As Boolean = True

    Public Const LOG_SECTION As String = "crmtapi"

    ''' <summary>
    ''' Starts as Nothing until assigned, which is not the same as an empty string.
    ''' </summary>
    Public gs_regAppExtension As String

    Public Const CONST_REG_SECTION_ADVANCED As String = "Advanced"
    ''' <summary>
    ''' The stored section name is spelled "Dialling" while the identifier says DIALING, so lookups
    ''' depend on the value and not the identifier.
    ''' </summary>
    Public Const CONST_REG_SECTION_DIALING As String = "Dialling"
    Public Const CONST_REG_SECTION_DEVICECONFIG As String = "DeviceConfig"

    Public Const CONST_REG_KEY_CALLERID As String = "CallerIDEvents"
    Public Const CONST_REG_KEY_EXTERNALPREFIX As String = "ExternalPrefix"
    Public Const CONST_REG_KEY_INTERNALNUMBERLENGTH As String = "InternalNumberLength"
    Public Const CONST_REG_KEY_STRIPPREFIXONINCOMING As String = "StripPrefixOnIncoming"
    Public Const CONST_REG_KEY_DEVICENAME As String = "DeviceName"
    Public Const CONST_REG_KEY_DEVICEID As String = "DeviceID"
    Public Const CONST_REG_KEY_ENABLED As String = "Enabled"

    Public Const CONST_REG_KEY_CALLERID_DEFAULT As Integer = 0
    Public Const CONST_REG_KEY_EXTERNALPREFIX_DEFAULT As String = ""
    Public Const CONST_REG_KEY_INTERNALNUMBERLENGTH_DEFAULT As Integer = 0
    Public Const CONST_REG_KEY_STRIPPREFIXONINCOMING_DEFAULT As Integer = 0
    Public Const CONST_REG_KEY_DEVICENAME_DEFAULT As String = ""
    Public Const CONST_REG_KEY_DEVICEID_DEFAULT As Integer = 0
    ''' <summary>
    ''' Enabled defaults to 1, unlike the other numeric flags here, which default to 0.
    ''' </summary>
    Public Const CONST_REG_KEY_ENABLED_DEFAULT As Integer = 1

    Public Const CONST_REG_SECTION_APPCONFIGURED As String = "AppConfigured"
    Public Const CONST_REG_SECTION_APPCONFIG As String = "AppSettings"

    Public Const CONST_REG_KEY_CONFIGCOMPLETE As String = "ConfigComplete"
    Public Const CONST_REG_KEY_CONFIGCOMPLETE_DEFAULT As Integer = 0

    Public Const CONST_REG_KEY_NOTIFYACTION As String = "NotifyAction"
    Public Const CONST_REG_KEY_NOTIFYACTION_DEFAULT As Integer = 0

    ''' <summary>
    ''' The logging keys below have no paired default constants.
    ''' </summary>
    Public Const CONST_LOG_REG_SECTION As String = "Logging"
    Public Const CONST_LOG_REG_KEY_DO_LOGGING As String = "Log"
    Public Const CONST_LOG_REG_KEY_LOG_FILE As String = "LogFile"

    'recent
    Public Const CONST_REG_SECTION_RECENT As String = "RecentlyDialled"
    Public Const CONST_REG_KEY_MAXRECENTSIZE As String = "MenuSize"

    ''' <summary>
    ''' Declared Short, so the default of 30 sits well within its range of -32768 to 32767.
    ''' </summary>
    Public Const CONST_REG_KEY_MAXRECENTSIZE_DEFAULT As Short = 30

    Public Const CONST_REG_SECTION_CALLHISTORY As String = "CallHistory"
    Public Const CONST_REG_KEY_LOGMISSEDCALLS As String = "LogMissedCalls"

    Public Const CONST_REG_KEY_LOGMISSEDCALLS_DEFAULT As Short = 1

End Module
