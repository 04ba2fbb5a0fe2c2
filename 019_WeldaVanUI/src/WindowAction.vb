Imports Microsoft.Win32

''' <summary>
''' Carries an action, a window handle (0 = the CRM's main frame) and named parameters to the
''' running CRM and gets its answer: 1 = done, -1 = failed (text in parameter "error"), -100 = the
''' CRM does not know the action. DoAction waits for the receiver, PostAction does not.
''' Within the CRM process the frame's receiver is called directly. From another process the
''' request travels through HKCU\Software\WeldaVanCRM\Events, the values PSUIMessageQueue writes:
''' the request's own key Events\&lt;guid&gt; holds the action, method, handle, parameters and the
''' process id of the CRM it is for (the running CRM writes its id as ReceiverProcessId),
''' Request/Action/Method name the latest request and Update changes with every request; the
''' running CRM polls for new request keys and writes a doaction's answer back into its key.
''' </summary>
Public Class WindowAction
    Public Const RESULT_OK As Integer = 1
    Public Const RESULT_ERROR As Integer = -1
    Public Const RESULT_NOT_SUPPORTED As Integer = -100

    Friend Const EVENTS_KEY As String = "Software\WeldaVanCRM\Events"
    Private Const PARAMETER_PREFIX As String = "parameter:"
    Private Const RECEIVER_VALUE As String = "ReceiverProcessId"

    Public Shared Property DoActionTimeout As TimeSpan = TimeSpan.FromSeconds(30)
    Public Shared Property StartTimeout As TimeSpan = TimeSpan.FromSeconds(60)

    Private _action As String = ""
    Private _windowHandle As Integer
    Private ReadOnly _parameters As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The list a record was opened from (in-process only; across processes it travels as parameter "fullstate").</summary>
    Public Property FullState As Sybase.DataWindow.DataWindowFullState

    Public Sub SetAction(action As String)
        _action = If(action, "")
    End Sub

    Public Function GetAction() As String
        Return _action
    End Function

    Public Sub SetWindowHandle(handle As Integer)
        _windowHandle = handle
    End Sub

    Public Function GetWindowHandle() As Integer
        Return _windowHandle
    End Function

    Public Sub SetParameter(key As String, value As String)
        _parameters(key) = value
    End Sub

    ''' <summary>The value of a parameter, or "" when it is not set. Keys ignore case.</summary>
    Public Function GetParameterValue(key As String) As String
        Dim value As String = Nothing
        If _parameters.TryGetValue(key, value) AndAlso value IsNot Nothing Then Return value
        Return ""
    End Function

    Public Function GetParameters() As IDictionary(Of String, String)
        Return _parameters
    End Function

    Public Function DoAction() As Integer
        Return Send("doaction")
    End Function

    Public Function PostAction() As Integer
        Return Send("postaction")
    End Function

    ''' <summary>True when a CRM frame receives actions, in this process or another.</summary>
    Public Function IsAppRunning() As Boolean
        If _receiver IsNot Nothing Then Return True
        Return GetRunningReceiverProcess() IsNot Nothing
    End Function

    ''' <summary>Brings the CRM's frame to the front.</summary>
    Public Sub ShowApplication()
        SetAction("showapplication")
        PostAction()
    End Sub

    ''' <summary>
    ''' Starts the CRM when it is not running (the executable registered under App Paths\pscrm7.exe)
    ''' and waits until its frame receives actions. Returns True when it runs.
    ''' </summary>
    Public Function StartApplication() As Boolean
        If IsAppRunning() Then Return True

        Dim exePath = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\pscrm7.exe", "", Nothing))
        If String.IsNullOrEmpty(exePath) OrElse Not IO.File.Exists(exePath) Then Return False

        Process.Start(New ProcessStartInfo(exePath) With {.UseShellExecute = False, .WorkingDirectory = IO.Path.GetDirectoryName(exePath)})

        Dim timer = Stopwatch.StartNew()
        While timer.Elapsed < StartTimeout
            If IsAppRunning() Then Return True
            Threading.Thread.Sleep(250)
        End While
        Return False
    End Function

    ''' <summary>Opens a record in the CRM.</summary>
    Public Shared Sub LoadRecordInWeldaVanCRM(objectType As String, objectId As String)
        LoadRecordInWeldaVanCRM(objectType, objectId, Nothing)
    End Sub

    Public Shared Sub LoadRecordInWeldaVanCRM(objectType As String, objectId As String, owner As IWin32Window)
        LoadRecordInWeldaVanCRM(objectType, objectId, Nothing, 0, owner)
    End Sub

    ''' <summary>
    ''' Opens a record in the CRM, handing on the list it was picked from and the row, so the record
    ''' window can step to the next and previous rows. A failure is shown over the owner.
    ''' </summary>
    Public Shared Sub LoadRecordInWeldaVanCRM(objectType As String, objectId As String, fullState As Sybase.DataWindow.DataWindowFullState, currentRow As Integer, owner As IWin32Window)
        Dim action As New WindowAction()
        action.SetAction("openwindow")
        action.SetWindowHandle(0)
        action.SetParameter("objecttype", objectType)
        action.SetParameter("objectid", objectId)
        If fullState IsNot Nothing Then
            action.FullState = fullState
            action.SetParameter("currentrow", CStr(currentRow))
        End If

        Dim result = action.DoAction()
        If result <> RESULT_OK Then
            Dim text = If(result = RESULT_NOT_SUPPORTED, "The CRM cannot open records of type '" & objectType & "'.", action.GetParameterValue("error"))
            MessageBox.Show(owner, If(text = "", "The record could not be opened.", text), Config.ApplicationTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

#Region "Receiving side (the CRM frame)"
    Private Shared _receiver As Func(Of WindowAction, Integer)
    Private Shared _receiverOwner As Control
    Private Shared _pollTimer As Threading.Timer
    Private Shared ReadOnly _pollLock As New Object

    ''' <summary>
    ''' Called by the CRM's frame: from now on actions of this process go straight to the handler,
    ''' and requests of other processes are picked up from the registry and run on the owner's
    ''' thread. "showapplication" is answered here by bringing the owner's form to the front.
    ''' </summary>
    Public Shared Sub RegisterReceiver(owner As Control, handler As Func(Of WindowAction, Integer))
        _receiverOwner = owner
        _receiver = handler
        Using key = Registry.CurrentUser.CreateSubKey(EVENTS_KEY)
            key.SetValue(RECEIVER_VALUE, Process.GetCurrentProcess().Id.ToString(), RegistryValueKind.String)
        End Using
        If _pollTimer Is Nothing Then _pollTimer = New Threading.Timer(AddressOf PollRequests, Nothing, 250, 250)
    End Sub

    Public Shared Sub UnregisterReceiver()
        _pollTimer?.Dispose()
        _pollTimer = Nothing
        _receiver = Nothing
        _receiverOwner = Nothing
        Using key = Registry.CurrentUser.CreateSubKey(EVENTS_KEY)
            If CStr(key.GetValue(RECEIVER_VALUE, "")) = Process.GetCurrentProcess().Id.ToString() Then key.DeleteValue(RECEIVER_VALUE, False)
        End Using
    End Sub

    ''' <summary>Runs an action on the receiver's thread and returns its code.</summary>
    Private Shared Function Receive(action As WindowAction, wait As Boolean) As Integer
        Dim handler = _receiver
        Dim owner = _receiverOwner
        If handler Is Nothing Then Return RESULT_ERROR

        Dim run As Func(Of Integer) = Function()
                                          Try
                                              If action.GetAction().Equals("showapplication", StringComparison.OrdinalIgnoreCase) Then
                                                  Dim form = owner?.FindForm()
                                                  If form IsNot Nothing Then
                                                      If form.WindowState = FormWindowState.Minimized Then form.WindowState = FormWindowState.Normal
                                                      form.Show()
                                                      form.Activate()
                                                  End If
                                                  Return RESULT_OK
                                              End If
                                              Return handler(action)
                                          Catch ex As Exception
                                              action.SetParameter("error", ex.Message)
                                              Return RESULT_ERROR
                                          End Try
                                      End Function

        If owner Is Nothing OrElse owner.IsDisposed OrElse Not owner.IsHandleCreated OrElse Not owner.InvokeRequired Then
            Return run()
        ElseIf wait Then
            Return CInt(owner.Invoke(run))
        Else
            owner.BeginInvoke(run)
            Return RESULT_OK
        End If
    End Function

    ''' <summary>Takes the requests other processes left in the registry, oldest first.</summary>
    Private Shared Sub PollRequests(state As Object)
        If Not Threading.Monitor.TryEnter(_pollLock) Then Return
        Try
            Dim pending As New List(Of Tuple(Of Long, String))
            Dim myId = Process.GetCurrentProcess().Id.ToString()
            Using events = Registry.CurrentUser.OpenSubKey(EVENTS_KEY)
                If events Is Nothing Then Return
                For Each name In events.GetSubKeyNames()
                    Using request = events.OpenSubKey(name)
                        If request IsNot Nothing AndAlso request.GetValue("Result") Is Nothing AndAlso request.GetValue("Method") IsNot Nothing AndAlso
                           CStr(request.GetValue(RECEIVER_VALUE, myId)) = myId Then
                            pending.Add(Tuple.Create(CLng(request.GetValue("Created", "0")), name))
                        End If
                    End Using
                Next
            End Using

            For Each item In pending.OrderBy(Function(p) p.Item1)
                Dim action As New WindowAction()
                Dim method As String
                Using request = Registry.CurrentUser.OpenSubKey(EVENTS_KEY & "\" & item.Item2)
                    If request Is Nothing Then Continue For
                    method = CStr(request.GetValue("Method", ""))
                    action.SetAction(CStr(request.GetValue("Action", "")))
                    action.SetWindowHandle(CInt(request.GetValue("Handle", "0")))
                    For Each valueName In request.GetValueNames()
                        If valueName.StartsWith(PARAMETER_PREFIX) Then action.SetParameter(valueName.Substring(PARAMETER_PREFIX.Length), CStr(request.GetValue(valueName)))
                    Next
                End Using
                action.RestoreFullState()

                If method = "doaction" Then
                    Dim result = Receive(action, True)
                    Using request = Registry.CurrentUser.CreateSubKey(EVENTS_KEY & "\" & item.Item2)
                        For Each kvp In action.GetParameters()
                            request.SetValue(PARAMETER_PREFIX & kvp.Key, If(kvp.Value, ""), RegistryValueKind.String)
                        Next
                        request.SetValue("Result", CStr(result), RegistryValueKind.String)
                    End Using
                Else
                    Registry.CurrentUser.DeleteSubKeyTree(EVENTS_KEY & "\" & item.Item2, False)
                    Receive(action, False)
                End If
            Next
        Catch ex As Exception
            Trace.WriteLine("WindowAction: " & ex.Message)
        Finally
            Threading.Monitor.Exit(_pollLock)
        End Try
    End Sub

    Private Sub RestoreFullState()
        Dim data = GetParameterValue("fullstate")
        If data <> "" Then
            FullState = Sybase.DataWindow.DataWindowFullState.FromByteArray(Convert.FromBase64String(data))
            _parameters.Remove("fullstate")
        End If
    End Sub
#End Region

#Region "Sending side"
    Private Function Send(method As String) As Integer
        If _receiver IsNot Nothing Then
            Return Receive(Me, method = "doaction")
        End If

        Dim receiver = GetRunningReceiverProcess()
        If receiver Is Nothing Then
            SetParameter("error", "WeldaVan CRM is not running.")
            Return RESULT_ERROR
        End If

        Dim requestId = Guid.NewGuid().ToString()
        Dim requestPath = EVENTS_KEY & "\" & requestId
        Using request = Registry.CurrentUser.CreateSubKey(requestPath)
            request.SetValue("Action", _action, RegistryValueKind.String)
            request.SetValue("Handle", CStr(_windowHandle), RegistryValueKind.String)
            request.SetValue("Created", CStr(DateTime.UtcNow.Ticks), RegistryValueKind.String)
            request.SetValue(RECEIVER_VALUE, receiver.Id.ToString(), RegistryValueKind.String)
            For Each kvp In _parameters
                request.SetValue(PARAMETER_PREFIX & kvp.Key, If(kvp.Value, ""), RegistryValueKind.String)
            Next
            If FullState IsNot Nothing Then request.SetValue(PARAMETER_PREFIX & "fullstate", Convert.ToBase64String(FullState.ToByteArray()), RegistryValueKind.String)
            request.SetValue("Method", method, RegistryValueKind.String)
        End Using
        Using events = Registry.CurrentUser.CreateSubKey(EVENTS_KEY)
            events.SetValue("Request", requestId, RegistryValueKind.String)
            events.SetValue("Action", _action, RegistryValueKind.String)
            events.SetValue("Method", method, RegistryValueKind.String)
            events.SetValue("Update", Guid.NewGuid().ToString(), RegistryValueKind.String)
        End Using

        If method <> "doaction" Then Return RESULT_OK

        Dim timer = Stopwatch.StartNew()
        While timer.Elapsed < DoActionTimeout
            Threading.Thread.Sleep(100)
            Using request = Registry.CurrentUser.OpenSubKey(requestPath)
                If request Is Nothing Then Exit While
                Dim result = request.GetValue("Result")
                If result IsNot Nothing Then
                    For Each valueName In request.GetValueNames()
                        If valueName.StartsWith(PARAMETER_PREFIX) AndAlso valueName <> PARAMETER_PREFIX & "fullstate" Then SetParameter(valueName.Substring(PARAMETER_PREFIX.Length), CStr(request.GetValue(valueName)))
                    Next
                    request.Close()
                    Registry.CurrentUser.DeleteSubKeyTree(requestPath, False)
                    Return CInt(result)
                End If
            End Using
        End While

        Registry.CurrentUser.DeleteSubKeyTree(requestPath, False)
        SetParameter("error", "WeldaVan CRM did not answer.")
        Return RESULT_ERROR
    End Function

    Private Shared Function GetRunningReceiverProcess() As Process
        Using events = Registry.CurrentUser.OpenSubKey(EVENTS_KEY)
            If events Is Nothing Then Return Nothing
            Dim pid As Integer
            If Not Integer.TryParse(CStr(events.GetValue(RECEIVER_VALUE, "")), pid) Then Return Nothing
            Try
                Dim p = Process.GetProcessById(pid)
                If p.HasExited Then Return Nothing
                Return p
            Catch ex As ArgumentException
                Return Nothing
            End Try
        End Using
    End Function
#End Region
End Class
