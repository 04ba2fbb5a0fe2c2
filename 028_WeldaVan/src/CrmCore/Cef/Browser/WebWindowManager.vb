' Hands out detail windows that share a pool of embedded Chromium browser hosts. Create asks
' GetBrowser for a host with spare capacity, and GetBrowser builds and initialises a new host when
' none has room. Create then records the window against its host and by its Id. Window_Closed
' removes a window from both records when it closes. Search popup requests from any host's channel
' are re-raised as ShowSearch.
Imports System.Collections.Concurrent
Imports CefSharp
Imports CefSharp.WinForms

Namespace CrmCore.Cef.Browser
Public Class WebWindowManager

    ''' <summary>
    ''' Attached to each new browser, it empties the menu model before display so the menu offers no
    ''' entries, and returns False to leave command handling and menu running to the default.
    ''' </summary>
    Private Class DisabledMenuHandler
        Implements IContextMenuHandler

        Public Sub OnBeforeContextMenu(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, model As IMenuModel) Implements IContextMenuHandler.OnBeforeContextMenu
            model.Clear()
        End Sub

        Public Sub OnContextMenuDismissed(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame) Implements IContextMenuHandler.OnContextMenuDismissed

        End Sub

        Public Function OnContextMenuCommand(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, commandId As CefMenuCommand, eventFlags As CefEventFlags) As Boolean Implements IContextMenuHandler.OnContextMenuCommand
            Return False
        End Function

        Public Function RunContextMenu(browserControl As IWebBrowser, browser As IBrowser, frame As IFrame, parameters As IContextMenuParams, model As IMenuModel, callback As IRunContextMenuCallback) As Boolean Implements IContextMenuHandler.RunContextMenu
            Return False
        End Function
    End Class

    Public Event ShowSearch As EventHandler(Of ShowSearchEventArgs)

    ''' <summary>
    ''' Maps each host to its windows for capacity checks; a host appears here only after it has
    ''' fully initialised, starting with an empty list.
    ''' </summary>
    Private _browserInstances As New Dictionary(Of AppHostInterface, List(Of WebDetailWindow))
    ''' <summary>
    ''' Every window handed out by Create, keyed by its Id.
    ''' </summary>
    Private _openWindows As New ConcurrentDictionary(Of Integer, WebDetailWindow)

    Public ReadOnly Property OpenWindows As IEnumerable(Of WebDetailWindow)
        Get
            Return _openWindows.Values
        End Get
    End Property

    ''' <summary>
    ''' With the default of 25, a host holding 24 windows is reused and a host holding 25 is
    ''' skipped.
    ''' </summary>
    Public Property MaxWindowsPerInstance As Integer = 25

    Private _showDevTools As Boolean
    Public Property ShowDevTools As Boolean
        Get
            Return _showDevTools
        End Get
        Private Set(value As Boolean)
            _showDevTools = value
        End Set
    End Property

    Private _config As AppHostConfig
    Public Property Config As AppHostConfig
        Get
            Return _config
        End Get
        Private Set(value As AppHostConfig)
            _config = value
        End Set
    End Property

    Public Sub New(config As AppHostConfig, showDevTools As Boolean)
        Me.Config = config
        Me.ShowDevTools = showDevTools
    End Sub

    ''' <summary>
    ''' The host is dropped from the pool and its browser disposed only when ShowDevTools is set and
    ''' no windows remain on it. Otherwise the empty host stays available for reuse.
    ''' </summary>
    Private Sub Window_Closed(sender As Object, e As EventArgs)
        Dim window As WebDetailWindow = sender
        _browserInstances(window.Host).Remove(window)
        If ShowDevTools AndAlso _browserInstances(window.Host).Count = 0 Then
            _browserInstances.Remove(window.Host)
            window.Host.Browser.Dispose()
        End If
        _openWindows.TryRemove(window.Id, window)
    End Sub

    ''' <summary>
    ''' The dictionary indexer throws KeyNotFoundException when no open window has this id.
    ''' </summary>
    Friend Function GetWindowById(id As Integer) As WebDetailWindow
        Return _openWindows(id)
    End Function

    ''' <summary>
    ''' Returns the first pooled host below MaxWindowsPerInstance. Otherwise it completes only after
    ''' the new page signals ready, loads and is initialised with Config.
    ''' </summary>
    Public Async Function GetBrowser() As Task(Of AppHostInterface)
        ' Try to find slot
        Dim kvp = _browserInstances.Where(Function(i) i.Value.Count < MaxWindowsPerInstance)
        If kvp.Any Then Return kvp.First.Key

        ' Need to create a new instance
        Dim env As String = "li"
        Select Case Config.Environment
            Case "crm-dev.example"
                env = "dv"
            Case "crm-qa.example"
                env = "qa"
        End Select

        Dim chromiumWebBrowser As New ChromiumWebBrowser("https://" & env & "assets.example/crm/" & Config.Version & "/index.html")
        chromiumWebBrowser.MenuHandler = New DisabledMenuHandler

        ' Setup Communication Channel and Initialise CEFSharp
        Dim channel As New AppHostChannel(Me, chromiumWebBrowser)
        ' Page script reaches the channel under the name AppHost, and that is how AppReady and
        ' ShowSearchPopup get raised.
        chromiumWebBrowser.RegisterAsyncJsObject("AppHost", channel, False)
        chromiumWebBrowser.CreateControl()

        ' Handle ShowDevTools
        AddHandler chromiumWebBrowser.IsBrowserInitializedChanged, Sub(s, e)
                                                                       If e.IsBrowserInitialized AndAlso ShowDevTools Then
                                                                           chromiumWebBrowser.ShowDevTools()
                                                                       End If
                                                                   End Sub

        Using resetEvent As New System.Threading.ManualResetEvent(False)
            AddHandler channel.AppReady, Sub(s, e)
                                             resetEvent.Set()
                                         End Sub

            ' The blocking wait runs on a pool thread so the caller stays free. The await resumes
            ' only after the channel raises AppReady.
            Await Task.Run(Sub() resetEvent.WaitOne())
        End Using

        AddHandler channel.ShowSearchPopup, Sub(s, e)
                                                RaiseEvent ShowSearch(s, e)
                                            End Sub


        ' Wrap with convenience class and set environment
        Dim appHost As New AppHostInterface(channel, chromiumWebBrowser)
        Await appHost.WaitForLoad()
        Await appHost.Initialise(Config)

        _browserInstances.Add(appHost, New List(Of WebDetailWindow))

        Return appHost

    End Function

    Public Async Function Create(config As WebDetailWindowConfig) As Task(Of WebDetailWindow)
        Dim appHost = Await GetBrowser()
        Dim window As New WebDetailWindow(config, appHost)

        ' Recorded before Initialise, so the window counts toward its host's capacity from this
        ' point.
        _browserInstances(appHost).Add(window)
        _openWindows.TryAdd(window.Id, window)

        AddHandler window.Closed, AddressOf Window_Closed

        Try

            Await window.Initialise()
        Catch ex As JavascriptException
            window.Close()
            If ex.Error.GetType Is GetType(Dictionary(Of String, Object)) Then
                Dim dic As Dictionary(Of String, Object) = ex.Error
                If dic.ContainsKey("statusText") Then
                    Throw New ApplicationException("Unable to load detail record: " & dic("statusText").ToString())
                Else
                    Throw
                End If
            Else
                Throw
            End If
        Catch ex As Exception
            window.Close()
            Throw
        End Try

        Return window

    End Function

End Class
End Namespace
