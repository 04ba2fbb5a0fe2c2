Namespace Validation
''' <summary>
''' A higher value means a more severe error.
''' </summary>
Public Enum ErrorSeverity
    Warning = 1
    CriticalError = 9 'Give the chance for Warning/Info/Debug severities for the future
End Enum
End Namespace
