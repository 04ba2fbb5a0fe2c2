Namespace CrmCore
''' <summary>
''' Plain settings holder. The string fields start as empty strings, but ArgumentNames and
''' ArgumentList start as Nothing until assigned.
''' </summary>
Public Class ReportStructure
    Public DataWindow As String = ""
    Public Title As String = ""
    Public InternalReport As Boolean = False
    Public Definition As String = ""
    Public Arg1 As String = ""
    Public Arg2 As String = ""
    Public Arg3 As String = ""
    Public Arg4 As String = ""
    Public ArgumentNames As String()
    Public ArgumentsForm As String = ""
    Public ArgumentList As String() 'This variable is used only at runtime to load the reports parameters. It stores the actual parameter values.

    'initial design time settings
    Public MenuType As String = ""
    Public DbConnectionName As String = ""
    Public UseQueryMode As Boolean = False
    Public RequiresRecentHistory As Boolean = False

    Public Parameters As String = ""
    Public Property PbWindowName As String = ""
End Class
End Namespace
