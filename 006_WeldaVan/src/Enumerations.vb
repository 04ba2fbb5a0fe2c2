''' <summary>
''' Groups enumerations as nested types; all but SendToApplication are marked visible to COM, so COM
''' clients can use them as plain integers.
''' </summary>
Public Class Enumerations

    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Enum CurrencyFormatStyle
        Native = 0
        StringFormatForDisplay = 1
        DecimalFormat = 2
    End Enum

    Public Enum SendToApplication
        Excel = 0
        ''' <summary>
        ''' Default is an alias equal to Excel (0), so both names give the same value.
        ''' </summary>
        [Default] = Excel
    End Enum


    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Enum InitialiseResponses
        ''' <summary>
        ''' Only Success is positive, and AlreadyConnected is zero.
        ''' </summary>
        Success = 1
        AlreadyConnected = 0
        ''' <summary>
        ''' Every failure value is negative.
        ''' </summary>
        UnknownError = -1
        LoginScreenWasCancelled = -2
        InvalidProfile = -9998
        InvalidKeys = -9999
        IntegratedLoginFailed = -8999
        InvalidPBDs = -7999
        ConnectionStringBlank = -9980
        MissingVersionSpecific = -7998
    End Enum

    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Enum QuantityFormatStyle
        ''' <summary>
        ''' Same numbers as CurrencyFormatStyle for the first three members.
        ''' </summary>
        Native = 0
        StringFormatForDisplay = 1
        DecimalFormat = 2
        WholeItems = 3
        ''' <summary>
        ''' Standard is an alias equal to Native (0), not a separate style.
        ''' </summary>
        Standard = Native
        RemainingParts = 4
    End Enum

    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Enum RoundingStyle
        RoundDown = 0
        RoundNearest = 1
        RoundUp = 2
        ''' <summary>
        ''' Nearest is an alias equal to RoundNearest (1).
        ''' </summary>
        Nearest = RoundNearest
    End Enum

End Class
