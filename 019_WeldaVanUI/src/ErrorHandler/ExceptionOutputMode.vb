Namespace ErrorHandler
    ''' <summary>How ExceptionManager reports an error: dialogs and log (Standard) or the log only.</summary>
    Public Enum ExceptionOutputMode
        Standard = 0
        LogFileOnly = 1
    End Enum
End Namespace
