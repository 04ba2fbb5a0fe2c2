' Plain data holder for one schedule record, with a separate flag for each weekday, an interval, a
' sequence and an optional port; it has no logic of its own.
Namespace Models

    Public Class AutomationSchedule
        Property ScheduleId As Integer
        Property DisplayName As String
        Property OperatingCompanyCode As String
        Property ExtensionId As String
        Property Interval As Integer
        ''' <summary>
        ''' The weekday flags are Byte rather than Boolean, so callers compare them to numbers.
        ''' </summary>
        Property RunOnMonday As Byte
        Property RunOnTuesday As Byte
        Property RunOnWednesday As Byte
        Property RunOnThursday As Byte
        Property RunOnFriday As Byte
        Property RunOnSaturday As Byte
        Property RunOnSunday As Byte
        Property MachineName As String
        ''' <summary>
        ''' Nullable, so a schedule may have no port; check HasValue before reading it.
        ''' </summary>
        Property Port As Integer?
        Property Sequence As Integer
        Property Obsolete As Integer
        Property RunType As Integer
    End Class

End Namespace
