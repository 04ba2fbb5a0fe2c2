' Lets the host application call functions on a `window.app` object in a Chromium page and await
' their results. Each wrapper method passes its arguments to Invoke, which uses the wrapper's own
' name as the JavaScript function name, JSON-encodes the arguments and evaluates the call in the
' browser. The page must answer at once with a callback number, which the shared AppHostChannel
' later resolves to the real result. The browser and channel are set once in the constructor and
' used by every call.
Imports System.Runtime.CompilerServices
Imports CefSharp
Imports CefSharp.WinForms
Imports Newtonsoft.Json

Namespace CrmCore.Cef.Browser

    Public Class AppHostInterface

        Private _browser As ChromiumWebBrowser
        Private _channel As AppHostChannel

        Public Property Browser As ChromiumWebBrowser
            Get
                Return _browser
            End Get
            Private Set(value As ChromiumWebBrowser)
                _browser = value
            End Set
        End Property

        Public Property Channel As AppHostChannel
            Get
                Return _channel
            End Get
            Private Set(value As AppHostChannel)
                _channel = value
            End Set
        End Property

        Public Sub New(channel As AppHostChannel, browser As ChromiumWebBrowser)
            Me.Channel = channel
            Me.Browser = browser
        End Sub

        ''' <summary>
        ''' Null becomes the JavaScript literal null, and every other value is serialised by
        ''' JsonConvert, so the string abc becomes a quoted JSON string and the integer 3 stays 3,
        ''' which keeps the generated script a valid call.
        ''' </summary>
        Private Function ObjectToJson(obj As Object) As String
            Dim result As String

            If obj Is Nothing Then
                result = "null"
            ElseIf obj.GetType() = GetType(String) Then
                result = JsonConvert.SerializeObject(obj.ToString())
            ElseIf obj.GetType().IsPrimitive Then
                result = JsonConvert.SerializeObject(obj)
            Else
                result = JsonConvert.SerializeObject(obj)
            End If

            Return result
        End Function

        ''' <summary>
        ''' The task from Invoke is not awaited, so this returns before the page answers, and an
        ''' exception from the call does not reach the caller.
        ''' </summary>
        Friend Sub CloseWindow(id As Integer)
            Invoke(New Object() {id})
        End Sub

        ''' <summary>
        ''' CallerMemberName supplies the calling wrapper's name, so renaming a wrapper changes
        ''' which window.app function is called.
        ''' </summary>
        Private Async Function Invoke(args As Object(), <CallerMemberName> Optional method As String = Nothing) As Task(Of Object)
            If args Is Nothing Then
                ' With no arguments the join yields an empty list, giving a call such as
                ' window.app.WaitForLoad();.
                args = New Object(-1) {}
            End If

            ' For example, GetValueFromWindow(4, "name") evaluates
            ' window.app.GetValueFromWindow(4, "name");.
            Dim response = Await Browser.EvaluateScriptAsync(String.Format("window.app.{0}({1});", method, String.Join(", ", args.Select(AddressOf ObjectToJson))))
            ' The page must return a callback number synchronously, and a script error or a
            ' missing return value ends the call with this exception.
            If Not response.Success OrElse response.Result Is Nothing Then
                Throw New System.InvalidOperationException(String.Format("window.app.{0} did not return a callback number: {1}", method, response.Message))
            End If
            ' CInt converts the returned number, and the actual result arrives later through the
            ' channel under that number.
            Return Await Channel.AwaitCallback(CInt(response.Result))
        End Function

        Public Async Function WaitForLoad() As Task
            Await Invoke(New Object() {})
        End Function

        Public Async Function Initialise(config As AppHostConfig) As Task
            Await Invoke(New Object() {config})
        End Function

        Public Async Sub SelectWindow(id As Integer)
            Try
                Await Invoke(New Object() {id})
            Catch ex As System.Exception
                ' Nothing awaits this call, so a failed select is not passed on.
            End Try
        End Sub

        ''' <summary>
        ''' The resolved result is converted to Integer with CInt and returned as the new window's
        ''' id.
        ''' </summary>
        Public Async Function CreateDetail(config As WebDetailWindowConfig) As Task(Of Integer)
            Dim id = Await Invoke(New Object() {config})
            Return CInt(id)
        End Function

        Friend Async Function LoadWindow(id As Integer) As Task
            Await Invoke(New Object() {id})
        End Function

        Friend Async Function RefreshWindow(id As Integer) As Task
            Await Invoke(New Object() {id})
        End Function

        Friend Async Function ModifyWindow(id As Integer) As Task
            Await Invoke(New Object() {id})
        End Function

        Friend Async Function AcceptWindow(id As Integer) As Task
            Await Invoke(New Object() {id})
        End Function

        Friend Async Function RejectWindow(id As Integer) As Task
            Await Invoke(New Object() {id})
        End Function

        Friend Async Function GetValueFromWindow(id As Integer, [field] As String) As Task(Of Object)
            Return Await Invoke(New Object() {id, [field]})
        End Function

        Friend Async Function DeleteRecord(id As Integer) As Task
            Await Invoke(New Object() {id})
        End Function

        Friend Async Function SetValueIntoWindow(id As Integer, [field] As String, value As Object) As Task
            Await Invoke(New Object() {id, [field], value})
        End Function

        Friend Async Function GetAncestors(id As Integer) As Task(Of Dictionary(Of String, Object))
            ' DirectCast requires the channel's result to be a Dictionary(Of String, Object), and
            ' any other type throws InvalidCastException.
            Return DirectCast(Await Invoke(New Object() {id}), Dictionary(Of String, Object))
        End Function

    End Class

End Namespace
