' Shapes one schedule run as a Json.NET model in which every property is nullable and marked
' NullValueHandling.Ignore. Serializing therefore omits any member still Nothing, and
' deserializing skips JSON nulls, which leaves those members Nothing. No behavior lives here;
' callers fill or read the properties directly.
Imports Newtonsoft.Json
Imports System

Namespace Models
    ''' <summary>
    ''' Property names map straight to JSON keys because no PropertyName is given; the bracketed
    ''' [End] only escapes the VB keyword, so its key is still End.
    ''' </summary>
    Public Class AutomationScheduleRun
        ''' <summary>
        ''' ScheduleRunId
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property ScheduleRunId As Integer?

        ''' <summary>
        ''' ScheduleId
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property ScheduleId As Integer?

        ''' <summary>
        ''' Start
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Start As Date?

        ''' <summary>
        ''' End
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property [End] As Date?

        ''' <summary>
        ''' Status
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Status As String

        ''' <summary>
        ''' MachineName
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property MachineName As String

        ''' <summary>
        ''' WindowsUser
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property WindowsUser As String

        ''' <summary>
        ''' AutomationManagerVersion
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property AutomationManagerVersion As String

    End Class
End Namespace
