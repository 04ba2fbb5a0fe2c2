' Gives CRM plugins a common base: subclasses supply descriptive metadata and a register that maps
' event-name patterns to handler delegates. Initialise must run first, because it builds the
' register that GetEventListCount, GetEventList and ProcessEvent read. ProcessEvent matches an
' incoming event id against every registered pattern and calls each matching handler with a new
' EventMessage, whose data is shared across all instances.
Namespace XmlApi
Public MustInherit Class PluginBase

    'Event Registry - Option Compare must be Binary for this to work

    Public Delegate Sub CRMEvent(ByVal e As EventMessage)

    'This object is created on (or after) initialisation, based on the result of 
    'GetEventRegister
    Private _eventRegister As Dictionary(Of String, CRMEvent)

    Public MustOverride Function GetPluginVersion() As String
    Public MustOverride Function GetPluginName() As String
    Public MustOverride Function GetPluginDescription() As String
    Public MustOverride Function GetDeveloperName() As String
    Public MustOverride Function GetDeveloperWeb() As String
    Public MustOverride Function GetDeveloperEmail() As String
    Public MustOverride Function GetDeveloperPhone() As String
    Public MustOverride Function GetDeveloperId() As String
    Public MustOverride Function GetPluginId() As String

    Protected Sub New()
        'Construct
    End Sub

    Public Overridable Function GetEventListCount() As Integer
        Return _eventRegister.Count
    End Function

    ''' <summary>
    ''' eventno is 1-based and follows the dictionary's enumeration order.
    ''' </summary>
    Public Overridable Function GetEventList(ByVal eventno As Integer) As String
        Return _eventRegister.Keys(eventno - 1)
    End Function

    Public Overridable Function ProcessEvent(ByVal eventid As String) As Integer
        Try

            ' Patterns use SQL-style wildcards that are rewritten for VB Like: "_" becomes "?",
            ' "%" becomes "*", and "^" becomes "!". For example, "contact_%" becomes "contact?*",
            ' which matches "contact_save". More than one handler can match a single event id.
            Dim matchingEvents = From mo_event In _eventRegister _
                    Let ls_pattern = mo_event.Key.Replace("_", "?").Replace("%", "*").Replace("^", "!") _
                    Where eventid Like ls_pattern _
                    Select mo_event.Value

            For Each x In matchingEvents
                x(New EventMessage())
            Next

            Return 1

        Catch e As Exception
            ' Any exception from matching or from a handler ends the loop, so later handlers do
            ' not run.
            Return HandleProcessEventException(e)
        End Try
    End Function

    Protected Overridable Function HandleProcessEventException(ex As Exception) As Integer
        MsgBox("An error has occurred processing a plug-in event for '" & GetPluginName() & "'" & vbNewLine & _
            "The plug-in will be unloaded to prevent data corruption.  " & _
            "Please restart CRM to enable this functionality again.", , GetPluginName())

        Return -1
    End Function

    Public Overridable Function Initialise() As Integer
        Try
            ' If GetEventRegister returns Nothing, the constructor throws ArgumentNullException,
            ' which is an ArgumentException, so Initialise also returns -1 in that case.
            _eventRegister = New Dictionary(Of String, CRMEvent)(GetEventRegister())
        Catch e As ArgumentException
            'Thrown if duplicate event is registered
            Return -1
        End Try

        Return 1
    End Function

    ''' <summary>
    ''' The default register is empty, so a subclass that does not override it handles no events.
    ''' </summary>
    Protected Overridable Function GetEventRegister() As IDictionary(Of String, CRMEvent)

        Return New Dictionary(Of String, CRMEvent)(0)

    End Function
End Class
End Namespace
