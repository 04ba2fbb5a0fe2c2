Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports WeldaVan.Configuration
Imports WeldaVan.UI.Config
Imports WeldaVan.Extensibility
Imports WeldaVan.XmlApi
Imports WeldaVan.CrmCore.EventSpy

Namespace CrmCore.Integration
''' <summary>
''' Provides the default implementation of the <see cref="CrmEventManager">CrmEventManager</see> class.
''' </summary>
''' <remarks></remarks>
''' <conditions>Single instance of this object is created when the point of entry (subroutine "Main") is executed.</conditions>
<ComClass(EventManager.ClassId, EventManager.InterfaceId, EventManager.EventsId)>
Public Class EventManager
    Inherits CrmEventManager

    Protected Const LOG_SECTION As String = "eventmanager"
    Protected Const LOG_SECTION_VERBOSE As String = "eventmanager_verbose"
    Protected Const LOG_SECTION_TIMER As String = "eventmanager_timer"

    Private _eventSpyEnabled As Boolean
    Private _debugOutputEventData As Boolean
    Private _standardRetrievalEngine As New StandardRetrievalEngine("", App.SharedInstance)
    Private _pluginIdToName As New Dictionary(Of String, String)
    Private _eventMessage As New EventMessage

    Friend Class EventRegistration
        Private _eventId As String
        Private _regexMatch As Text.RegularExpressions.Regex
        Public PluginName As String
        Public Sequence As Integer
        Public Property EventId() As String
            Get
                Return _eventId
            End Get
            Set(ByVal value As String)
                _eventId = value
                ' Setting EventId compiles it as a case-insensitive regular expression, so an
                ' invalid pattern throws here. Other regex characters in the event text, such as
                ' ".", keep their regex meaning.
                _regexMatch = New Text.RegularExpressions.Regex(value, Text.RegularExpressions.RegexOptions.IgnoreCase)
            End Set
        End Property
        Public Function Matches(ByVal eventName As String) As Boolean
            ' The pattern has no anchors, so it can match anywhere in the name. "save.*" matches
            ' both "save" and "contact.save.done". EventId must be set before this is called.
            Return _regexMatch.IsMatch(eventName)
        End Function
    End Class

    Friend Class PluginContainer
        Implements IDisposable

        Public PluginObj As Object
        Public InitialisationObject As String
        Public Enabled As Boolean
        Public Sequence As Integer
        Public Version As String
        Public Description As String
        Public Name As String
        Private disposedValue As Boolean

        ''' <summary>
        ''' Only PluginBase instances are disposed. COM objects are only released by clearing the
        ''' reference. disposedValue makes repeated calls do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If PluginObj IsNot Nothing Then
                        If TypeOf PluginObj Is PluginBase Then
                            PluginObj.dispose()
                        End If
                    End If
                End If
                PluginObj = Nothing
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class


#Region " COM GUIDs "
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "72b06372-36b1-48f7-b953-3ee306018257"
    Public Const InterfaceId As String = "504c8348-82ca-4a3c-b061-af1d92585ec6"
    Public Const EventsId As String = "5758dd7d-e09c-47cf-934a-6c82b56d6e9d"
#End Region

    ''' <summary>
    ''' Entries are keyed by InitialisationObject. The names passed to the Get functions are these
    ''' keys.
    ''' </summary>
    Friend Property Plugins As New Generic.Dictionary(Of String, PluginContainer)
    Friend Property Events As New Generic.List(Of EventRegistration)
    Private _stopWatch As New System.Diagnostics.Stopwatch

    ''' <summary>
    ''' Default construtor.
    ''' </summary>
    ''' <remarks>User should never call this constructor directly. Only the one instance 
    '''          of this object is instantiated in runtime envinment.</remarks>
    ''' <conditions>Single instance of this object is created when the point of entry 
    '''             (subroutine "Main") is executed.</conditions>
    Public Sub New()
        MyBase.New(App.SharedInstance)
        Try
            ' If the spy cannot be initialised, it stays off and construction continues.
            InitialiseEventSpy()
        Catch ex As System.Exception
            _eventSpyEnabled = False 'Oh well, never mind
            AppObject.GetLogger.WriteLine("Unable to initialise Eveny Spy: " & ex.ToString, LOG_SECTION)
        End Try
        ' This is read once, when the instance is constructed.
        _debugOutputEventData = AppObject.GetLogger.IsLogSectionEnabled(LOG_SECTION_VERBOSE)
    End Sub

    Private Sub InitialiseEventSpy()
        ' The default "0" applies when the value is missing, and a missing key yields Nothing.
        ' Only the string "1" turns the spy on.
        _eventSpyEnabled = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\EventSpy", "EventSpyEnabled", "0") = "1"
        If _eventSpyEnabled Then
            EventSpyHandler.SetEnabled(True)
        End If
    End Sub

#Region " Initialisation "

    ''' <summary>
    ''' Indicates whether the application can initialise the plugin 
    ''' specified in <paramref name="ao_plugin"/>.
    ''' </summary>
    ''' <param name="ao_plugin">The plugin instance to be tested.</param>
    ''' <returns>True if the application can initialise the plugin otherwise False.</returns>
    ''' <remarks></remarks>
    ''' <conditions>A valid ao_plugin instance must be specified.</conditions>
    Public Function CanInitialisePlugin(ByVal ao_plugin As Object) As Boolean
        Try
            Dim o_Plugin As Object

            Dim exceptionAlreadyThrown As Boolean = False
            Try
                ' The .NET assembly is tried first and COM second. If the loader returns Nothing,
                ' COM is tried and the flag makes a COM exception rethrow, so COM is not tried a
                ' second time in the Catch.
                o_Plugin = InitialiseDotNetPlugin(ao_plugin)
                If o_Plugin Is Nothing Then
                    exceptionAlreadyThrown = True
                    o_Plugin = InitialiseCOMPlugin(ao_plugin)
                End If
            Catch e As System.Exception
                ' A rethrow reaches the outer Catch, which logs the error and returns False.
                If exceptionAlreadyThrown Then Throw
                o_Plugin = InitialiseCOMPlugin(ao_plugin)
            End Try

            ' The instance only shows that the plugin loads; InitialisePlugin creates the one that is kept.
            TryCast(o_Plugin, IDisposable)?.Dispose()
            Return o_Plugin IsNot Nothing
        Catch e As System.Exception
            AppObject.GetLogger.WriteLine("Unable to initialise Plugin: " & ao_plugin.InitialisationObject & vbCrLf & e.ToString, LOG_SECTION)
            Return False
        End Try
    End Function

    Private Function InitialiseDotNetPlugin(ByVal ao_plugin As Object) As Object
        Dim installation As New Installation(AppObject)
        Dim path As String = installation.GetInstallationString(WeldaVan.Configuration.InstallationString.CRMCore)
        ' For example, an install root "C:\Crm", PluginId "P1" and TargetVersion "2" give
        ' "C:\Crm\P1\2".
        path = IO.Path.Combine(path, CStr(ao_plugin.PluginId), CStr(ao_plugin.TargetVersion))
        Return _standardRetrievalEngine.LoadAssembly(Of Object)(ao_plugin.InitialisationObject, path)
    End Function

    Private Function InitialiseCOMPlugin(ByVal ao_plugin As Object) As Object
        ' InitialisationObject is used as the COM ProgID, and all later calls on the object are
        ' late-bound.
        Return CreateObject(ao_plugin.InitialisationObject)
    End Function

    ''' <summary>
    ''' Initialises the plugin specified in <paramref name="ao_plugin"/>.
    ''' </summary>
    ''' <param name="ao_plugin">The plugin instance to be initialised.</param>
    ''' <returns>Returns -1 if a plugin with this name is already initialised, otherwise 1.</returns>
    ''' <remarks></remarks>
    ''' <conditions>A valid ao_plugin instance must be specified.</conditions>
    Public Function InitialisePlugin(ByVal ao_plugin As Object) As Integer
        Try
            AppObject.GetLogger.WriteLine("Initialising Plug-in: " & ao_plugin.InitialisationObject)

            'defend against double registration
            If Plugins.ContainsKey(ao_plugin.InitialisationObject) AndAlso Plugins(ao_plugin.InitialisationObject).Enabled Then
                MsgBox("A plugin with this name has already been initialised: " & ao_plugin.InitialisationObject)
                Return -1
            End If

            'load the plugin
            Dim o_Plugin = Nothing
            Try
                Dim exceptionAlreadyThrown As Boolean = False
                Try
                    o_Plugin = InitialiseDotNetPlugin(ao_plugin)
                    If o_Plugin Is Nothing Then
                        exceptionAlreadyThrown = True
                        o_Plugin = InitialiseCOMPlugin(ao_plugin)
                    End If
                Catch e As System.Exception
                    If exceptionAlreadyThrown Then
                        o_Plugin = Nothing
                    Else
                        Try
                            o_Plugin = InitialiseCOMPlugin(ao_plugin)
                        Catch ex As System.Exception
                            o_Plugin = Nothing
                        End Try
                    End If
                End Try

                If o_Plugin IsNot Nothing Then
                    'we've got a valid plugin instance, lets find out about it
                    Dim strPluginDescription As String = Nothing
                    Dim strPluginName As String = Nothing
                    Try
                        ' Name and description are optional. Failures are ignored here and
                        ' RegisterPlugin fills in a substitute.
                        strPluginDescription = CStr(o_Plugin.GetPluginDescription)
                    Catch ex As System.Exception
                    End Try
                    Try
                        strPluginName = CStr(o_Plugin.getpluginname)
                    Catch ex As System.Exception
                    End Try

                    'save plugin in the internal list of plugin instances, postpone the initialisation
                    RegisterPlugin(ao_plugin.InitialisationObject, o_Plugin.GetPluginVersion, strPluginDescription, o_Plugin, strPluginName)
                Else
                    MsgBox("An error occurred connecting to the plugin " & ao_plugin.InitialisationObject & ". Check that the initialisation object is correct. ")
                End If
            Catch e As System.Exception
                MsgBox("An error occurred connecting to the plugin " & ao_plugin.InitialisationObject & ". Check that the initialisation object is correct. " & e.Message)
            End Try
        Catch e As System.Exception
            AppObject.GetLogger.WriteLine(ao_plugin.InitialisationObject & ": " & e.ToString)
            MsgBox("An error occurred while loading the plugin " & ao_plugin.InitialisationObject & "." & vbNewLine & e.Message)
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Registers the specified plugin with the internal list of plugin instances.
    ''' </summary>
    ''' <param name="initialisationObject">The initialisation object.</param>
    ''' <param name="version">The version of the plugin.</param>
    ''' <param name="description">The plugin's description.</param>
    ''' <param name="plugin">The plugin instance.</param>
    ''' <param name="name">The plugin's name.</param>
    ''' <remarks></remarks>
    Friend Sub RegisterPlugin(initialisationObject As String, version As String, description As String, ByVal plugin As Object, name As String)
        Dim pluginAlreadyRegistered As Boolean = Plugins.ContainsKey(initialisationObject)
        Dim existingContainer As PluginContainer = Nothing
        If pluginAlreadyRegistered Then
            existingContainer = Plugins(initialisationObject)
        End If

        ' A blank value falls back to the existing entry's value, then to "Not Available".
        If String.IsNullOrWhiteSpace(name) Then
            name = If(existingContainer IsNot Nothing, existingContainer.Name, Nothing)
            If name Is Nothing Then name = "Not Available"
        End If

        If String.IsNullOrWhiteSpace(description) Then
            description = If(existingContainer IsNot Nothing, existingContainer.Description, Nothing)
            If description Is Nothing Then description = "Not Available"
        End If

        ' The sequence is the count before adding, so the first plugin gets 0 and the second gets
        ' 1. A re-registered plugin keeps its original Sequence, so the value logged below may
        ' differ from the stored one.
        Dim ll_cnt As Integer = Plugins.Count
        AppObject.GetLogger.WriteLine(initialisationObject & ": InitialisationObject: " & initialisationObject, LOG_SECTION)
        AppObject.GetLogger.WriteLine(initialisationObject & ": Sequence: " & ll_cnt, LOG_SECTION)
        AppObject.GetLogger.WriteLine(initialisationObject & ": Version: " & version, LOG_SECTION)
        AppObject.GetLogger.WriteLine(initialisationObject & ": Description: " & description, LOG_SECTION)

        ' Re-registration keeps the entry's Enabled flag and Sequence and replaces only the object
        ' and its details.
        If pluginAlreadyRegistered Then
            If Plugins(initialisationObject).PluginObj IsNot plugin Then TryCast(Plugins(initialisationObject).PluginObj, IDisposable)?.Dispose()
            Plugins(initialisationObject).PluginObj = plugin
            Plugins(initialisationObject).Version = version
            Plugins(initialisationObject).Name = name
            Plugins(initialisationObject).Description = description
        Else
            ' New entries start disabled until Initialise gets 1 back from the plugin.
            Plugins.Add(initialisationObject, New PluginContainer With {.PluginObj = plugin, .Name = name, .InitialisationObject = initialisationObject, .Enabled = False, .Sequence = ll_cnt, _
                                        .Version = version, .Description = description})
        End If
    End Sub

    ''' <summary>
    ''' Returns the developer registration ID of the specified plugin, i.e. ODBC.
    ''' </summary>
    ''' <param name="pluginname">The plugin name whose developer ID is required.</param>
    ''' <returns>The developer registration ID, i.e. ODBC.</returns>
    ''' <remarks>This function calls the plugin function <c>GetDeveloperId</c>.</remarks>
    Public Function GetDeveloperId(ByVal pluginname As String) As String
        ' An unknown name throws KeyNotFoundException, and the member is called late-bound.
        Return Plugins(pluginname).PluginObj.GetDeveloperId
    End Function

    ''' <summary>
    ''' Returns the plugin ID of the specified plugin, i.e. "ODBC0005:1" = (plugin registration no:version number).
    ''' </summary>
    ''' <param name="pluginname">The plugin name whose plugin ID is required.</param>
    ''' <returns>The plugin ID.</returns>
    ''' <remarks>This function calls the plugin function <c>GetPluginID</c>.</remarks>
    Public Function GetPluginId(ByVal pluginname As String) As String
        Return Plugins(pluginname).PluginObj.GetPluginID
    End Function

    ''' <summary>
    ''' Loads the latest events arrray from plug-in specified.
    ''' </summary>
    ''' <param name="pluginname">The plugin name.</param>
    ''' <param name="sequence">Internal plugin load sequence.</param>
    ''' <returns>Returns 1 if successful, otherwise -1.</returns>
    ''' <remarks>This function calls the plugin functions <c>GetEventListCount()</c> first
    '''          and then <c>GetEventList</c> to retrieve the event array.</remarks>
    Private Function LoadEventList(ByVal pluginname As String, ByVal sequence As Integer) As Integer
        'get event list
        Try
            Dim ll_rtn As Integer
            ' The event list is 1-based. A count of zero or less adds nothing. The Short counter
            ' overflows above 32767.
            ll_rtn = Plugins(pluginname).PluginObj.GetEventListCount
            Dim event_number As Short
            AppObject.GetLogger.WriteLine(pluginname & ": " & ll_rtn, LOG_SECTION)
            For event_number = 1 To ll_rtn
                Dim eventText As String = CStr(Plugins(pluginname).PluginObj.GetEventList(event_number))
                AppObject.GetLogger.WriteLine(pluginname & ": " & event_number & ":" & eventText, LOG_SECTION)
                ' "%" is the wildcard, so "contact%" becomes "contact.*". Registrations are
                ' appended, so loading the same plugin twice without ReloadEventList delivers each
                ' matching event once per copy. If an error occurs, registrations added before it
                ' stay.
                _Events.Add(New EventRegistration With {.EventId = eventText.Replace("%", ".*"), .PluginName = pluginname, .Sequence = sequence})
            Next
        Catch e As System.Exception
            AppObject.GetLogger.WriteLine(pluginname & ": Error: " & e.ToString)
            MsgBox(e.ToString)
            Return -1
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Reloads the entire event array from all active plug-ins.
    ''' </summary>
    ''' <returns>Returns 1 if successful.</returns>
    ''' <remarks>This function calls the <see cref="LoadEventList">LoadEventlist</see> 
    '''          function internally.</remarks>
    Public Function ReloadEventList() As Integer
        ' All registrations are rebuilt from enabled plugins only. Enumeration order does not
        ' matter because _ProcessEvent sorts by Sequence. Results from LoadEventList are ignored,
        ' so this always returns 1.
        _Events.Clear()
        For Each plugin As EventManager.PluginContainer In Me.Plugins.Values
            If plugin.Enabled Then LoadEventList(plugin.InitialisationObject, plugin.Sequence)
        Next
        Return 1
    End Function

    ''' <summary>
    ''' Performs the plug-in's initialisation.
    ''' </summary>
    ''' <param name="pluginname">The plugin name.</param>
    ''' <returns>Returns raw plug-in's initialisation response otherwise -1 when error occurred.</returns>
    ''' <remarks>This function calls the plugin function <c>Initialise</c> and then
    ''' <c>LoadEventList</c>.</remarks>
    Public Function Initialise(ByVal pluginname As String) As Integer
        Try
            Dim plugin As EventManager.PluginContainer = Me.Plugins(pluginname)
            ' Any return other than 1 leaves the plugin disabled and is passed back unchanged. An
            ' unknown name is reported and gives -1.
            Dim ll_rtn As Integer = plugin.PluginObj.Initialise
            If ll_rtn = 1 Then
                ' Enabled is set before events load, so the plugin stays enabled even when
                ' LoadEventList returns -1.
                plugin.Enabled = True
                ll_rtn = LoadEventList(pluginname, plugin.Sequence)
            End If
            Return ll_rtn
        Catch x As System.Exception
            Dim ls_msg As String = "An error occurred while initialising " & pluginname & vbNewLine
            MsgBox(ls_msg & x.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Indicates whether the specified plug-in is running.
    ''' </summary>
    ''' <param name="pluginname">The plugin name to check.</param>
    ''' <returns>Returns True if the plug-in exists in this instance and is enabled.</returns>
    ''' <remarks>This is a pure application internal function, with no other dependencies.</remarks>
    Public Function IsPluginRunning(ByVal pluginname As String) As Boolean
        'don't need a function to disable a plugin - all that happens is you can register 
        'a plugin again (to update the plugin)
        If Plugins.ContainsKey(pluginname) Then
            Return Plugins(pluginname).Enabled
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the plug-in name of the specified plug-in.
    ''' </summary>
    ''' <param name="pluginname">The plugin name whose plugin name is required.</param>
    ''' <returns>The plugin name.</returns>
    ''' <remarks>This function calls the plugin function <c>GetPluginName</c>.</remarks>
    Public Function GetPluginName(ByVal pluginname As String) As String
        Try
            ' The error is shown and then rethrown to the caller.
            Return Plugins(pluginname).PluginObj.GetPluginName
        Catch x As System.Exception
            MsgBox(x.ToString)
            Throw
        End Try
    End Function

    Public Function GetPluginNameFromId(ByVal id As String) As String
        ' Lookup is case-insensitive because both the cache keys and the requested id are
        ' upper-cased. A Nothing id throws here.
        id = id.ToUpper
        If _pluginIdToName.ContainsKey(id) Then
            Return _pluginIdToName(id)
        Else
            For Each pluginEntry As KeyValuePair(Of String, PluginContainer) In Plugins
                ' The cache fills gradually. Plugins already cached or without an object are
                ' skipped, and the scan stops at the first match.
                If Not _pluginIdToName.ContainsValue(pluginEntry.Key) AndAlso pluginEntry.Value.PluginObj IsNot Nothing Then
                    ' A Nothing id from PluginManager is stored as "".
                    Dim pluginToNameId As String = If(CrmCore.Application.PluginManager.GetPluginId(CStr(pluginEntry.Value.PluginObj.GetPluginId)), "").ToUpper
                    ' Two plugins that yield the same id make Add throw.
                    _pluginIdToName.Add(pluginToNameId, pluginEntry.Key)
                    If pluginToNameId = id Then Return pluginEntry.Key
                End If
            Next
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the plug-in's description of the specified plug-in, i.e. "ODBC".
    ''' </summary>
    ''' <param name="pluginname">The plugin name whose plugin name is required.</param>
    ''' <returns>The plugin's description.</returns>
    ''' <remarks>This function calls the plugin function <c>GetPluginDescription</c>.</remarks>
    Public Function GetPluginDescription(ByVal pluginname As String) As String
        Try
            Return Plugins(pluginname).PluginObj.GetPluginDescription
        Catch x As System.Exception
            MsgBox(x.ToString)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the version of the specified plug-in, i.e. "1" = (major no. + minor no.).
    ''' </summary>
    ''' <param name="pluginname">The plugin's name.</param>
    ''' <returns>The plug-in's version.</returns>
    ''' <remarks>This function calls the plugin function <c>GetPluginVersion</c>.</remarks>
    Public Function GetPluginVersion(ByVal pluginname As String) As String
        Try
            Return Plugins(pluginname).PluginObj.GetPluginVersion
        Catch x As System.Exception
            MsgBox(x.ToString)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the internal list of plugin instances, as string.
    ''' </summary>
    ''' <returns>A string value containing the internal list of plugin instances.</returns>
    ''' <remarks>This function produces a string value containing the internal 
    '''          list of plugin instances.</remarks>
    Public Function GetPluginDetails() As String
        Dim ls_msg As String = ""
        For Each plugin As EventManager.PluginContainer In Plugins.Values
            ' The comparison is true for any non-empty string, so entries are separated by a blank
            ' line.
            If ls_msg > "" Then ls_msg &= vbNewLine & vbNewLine
            If plugin.Enabled Then
                ' Only enabled entries query the plugin. Disabled ones show their
                ' InitialisationObject.
                ls_msg &= plugin.PluginObj.GetpluginName & vbNewLine & "Version: " & plugin.PluginObj.GetpluginVersion
            Else
                ls_msg &= plugin.InitialisationObject & vbNewLine & "(Disabled)"
            End If
        Next
        Return ls_msg
    End Function

#End Region

#Region " ProcessEvent "

    Public Overrides Function IsRegisteredEvent(ByVal eventid As String) As Boolean
        ' While Event Spy is on, every event counts as registered, so the spy sees all of them.
        Return _eventSpyEnabled OrElse _Events.Any(Function(x) x.Matches(eventid))
    End Function

    Public Overrides Function ProcessEvent(ByVal eventid As String) As Integer
        Try
            ' If _ProcessEvent throws, the shared error handler reports it and this returns 0.
            Return _ProcessEvent(eventid)
        Catch ex As System.Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Processes the specified event.
    ''' </summary>
    ''' <param name="eventid">The event id that occurred.</param>
    ''' <returns>Returns 1 if successful, otherwise -1.</returns>
    ''' <remarks>This function calls the plugin function <c>ProcessEvent</c>.</remarks>
    Public Function _ProcessEvent(ByVal eventid As String) As Integer
        ' This holds the plugin being called, so the outer Catch can name it.
        Dim lastPlugInName As String = "" 'need to declare here so that Catch block has a value

        ' This is read once per event, not once per plugin.
        Dim logEventTimer As Boolean = AppObject.GetLogger.IsLogSectionEnabled(LOG_SECTION_TIMER)
        Try
            ' Regex matching ignores case anyway, but the pause lists below are checked against
            ' this lowercased id.
            eventid = LCase(eventid)
            AppObject.GetLogger.WriteLine("Event Fired: " & eventid, LOG_SECTION)

            If _eventSpyEnabled Then
                EventSpyHandler.HandleEvent(eventid)
            End If

            ' This works on a snapshot sorted by load Sequence. OrderBy is stable, so one plugin's
            ' registrations keep their load order. A plugin with several patterns that match is
            ' called once per matching registration.
            Dim listeningPlugins = _Events.Where(Function(x) x.Matches(eventid)).OrderBy(Function(x) x.Sequence).ToList()

            If EventSpy.EventSpyHandler.PauseBeforeEvents.Contains(eventid) Then
                EventSpy.EventSpyHandler.ShowPauseForm(PauseEventType.Before)
            End If

            For Each registration In listeningPlugins
                lastPlugInName = registration.PluginName
                ' This lookup is outside the per-plugin Try. A name missing from Plugins goes to
                ' the outer Catch, which skips the remaining plugins and the after-event pause.
                Dim plugin As PluginContainer = Me.Plugins(lastPlugInName)
                Try
                    ' Enabled is checked on every call, so a plugin that failed on an earlier
                    ' registration of this event is skipped for the rest.
                    If plugin.Enabled Then
                        AppObject.GetLogger.WriteLine("Firing event for plug-in: " & lastPlugInName, LOG_SECTION)

                        ' The stopwatch is shared and reset for each plugin, so each logged time
                        ' covers a single plugin call.
                        If logEventTimer Then
                            _stopWatch.Reset()
                            _stopWatch.Start()
                        End If

                        _eventMessage.SetEventID(eventid.ToLower)
                        Dim ll_rtn As Integer = plugin.PluginObj.ProcessEvent(eventid.ToLower)

                        If logEventTimer Then
                            _stopWatch.Stop()
                            AppObject.GetLogger.WriteLine("Time taken to process event: " & _stopWatch.Elapsed.ToString, LOG_SECTION_TIMER)
                        End If
                    End If
                Catch err As System.Exception
                    ' The plugin's registrations stay in _Events but are skipped from now on.
                    ' Because it is no longer enabled, InitialisePlugin will accept it again.
                    plugin.Enabled = False
                    AppObject.GetLogger.WriteLine("Error in plug-in: " & err.ToString)
                    MsgBox("An unexpected error occurred processing the plugin " & lastPlugInName & ". You will not be able to use this plugin again until you restart the application." & vbNewLine & vbNewLine & err.Message)
                End Try
            Next

            If EventSpy.EventSpyHandler.PauseAfterEvents.Contains(eventid) Then
                EventSpy.EventSpyHandler.ShowPauseForm(PauseEventType.After)
            End If
            Return 1
        Catch e As System.Exception
            AppObject.GetLogger.WriteLine("Error in plug-in: " & e.ToString)
            MsgBox("An unexpected error occurred processing the plugin " & lastPlugInName & vbNewLine & vbNewLine & e.Message)
            Return -1
        End Try
    End Function

#End Region

#Region " Initialised "

    ''' <summary>
    ''' Sets the initialisation status to True or False.
    ''' </summary>
    ''' <param name="value">A boolean value to indicate whether the EventManager is initialised.</param>
    ''' <remarks></remarks>
    Public Sub SetInitialised(ByVal value As Boolean)
        _initialised = value

        ' Every call registers this instance with the UI configuration, whatever value is passed.
        WeldaVan.UI.Config.SetCrmEventManager(Me)
    End Sub

    Private _initialised As Boolean
    ''' <summary>
    ''' Gets the initialisation status (True or False).
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Initialised() As Boolean
        Get
            Return _initialised
        End Get
    End Property

#End Region



End Class
End Namespace
