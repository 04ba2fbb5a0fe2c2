Namespace Validation
''' <summary>
''' A higher value means a more severe error.
''' </summary>
Public Enum ErrorSeverity
    Warning = 1
    CriticalError = 9 'Give the chance for Warning/Info/Debug severities for the future
    Fatal = CriticalError ' 011's name
End Enum
End Namespace
