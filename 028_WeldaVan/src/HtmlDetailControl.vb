' Hosts a browser-based detail view for one CRM record inside a window. A shared WebWindowManager
' is built once from the app's token, environment, user and web UI version. ShowFrame starts Init,
' which reads the object type's display name and icon from a lazily filled shared cache, collects
' ancestor keys from the parent window, creates the WebDetailWindow, wires a RequestHandler, adds
' the browser control and loads it. Frame events (title, icon, window events, close, new record
' id) are relayed to this form and the CRM application. HtmlDetail reaches the frame through
' GetProperty, SetProperty and GetAncestorKeys, which use _frame without a null check and so
' depend on Init having created it.
Imports WeldaVan.Cef
Imports WeldaVan.CrmCore.Cef.Browser
Imports WeldaVan.UI.DataWindow
Imports WeldaVan.UI.CRM
Imports System.IO
Imports System.Threading.Tasks
Imports WeldaVan.UI.CRM.Controls
Imports WeldaVan.UI.CRM.Detail


Public Class HtmlDetailControl

    ''' <summary>
    ''' Shared and WithEvents, so the single WindowManager_ShowSearch handler serves the search
    ''' requests of every instance.
    ''' </summary>
    Private Shared WithEvents WindowManager As WebWindowManager

    ''' <summary>
    ''' Stays Nothing until Init's awaited Create completes; the Handles clauses below attach to the
    ''' frame when it is assigned.
    ''' </summary>
    Private WithEvents _frame As WebDetailWindow
    Private Shared _objectNames As New Dictionary(Of String, ObjectConfig)
    Private Shared _webUIVersion As String = Nothing
    Private Shared _initialised As Boolean = False

    Private _objectId As String
    Private _objectType As String
    Private _parentHandle As IntPtr

    Private _Detail As HtmlDetail

    Public ReadOnly Property Detail() As HtmlDetail
        Get
            Return _Detail
        End Get
    End Property

    Protected Friend ReadOnly Property Frame As WebDetailWindow
        Get
            Return _frame
        End Get
    End Property

    ''' <summary>
    ''' Queried on first access, then kept for the life of the process.
    ''' </summary>
    Protected Shared ReadOnly Property WebUIVersion As String
        Get
            If _webUIVersion Is Nothing Then
                _webUIVersion = App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteScalar("SELECT dba.db_webui_version()").ToString()
            End If
            Return _webUIVersion
        End Get
    End Property

    ''' <summary>
    ''' Runs before any shared member is first used and reads WebUIVersion, so the version query
    ''' happens here. Dev tools are on only when the registry value ShowDevTools is the string "1";
    ''' a missing value falls back to "0", which gives False.
    ''' </summary>
    Shared Sub New()
        WindowManager = New WebWindowManager(New AppHostConfig() With {.Token = App.SharedInstance.AccessToken, .Environment = App.SharedInstance.GetInstallation().Get365Domain(), .UserId = App.SharedInstance.GetUserID(), .Version = WebUIVersion},
                                             "1".Equals(Global.Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\WeldaVan\WeldaVan CRM 7", "ShowDevTools", "0")))
    End Sub

    ''' <summary>
    ''' The flag is set before GetBrowser runs, so GetBrowser is called at most once, even if that
    ''' call fails.
    ''' </summary>
    Public Shared Sub InitaliseCef()
        If Not _initialised Then
            _initialised = True
            WindowManager.GetBrowser()
        End If
    End Sub

    ''' <summary>
    ''' parentHandle identifies the CRM window whose detail later supplies ancestor keys in Init.
    ''' </summary>
    Public Sub New(objectType As String, objectId As String, parentHandle As IntPtr)
        InitializeComponent()
        _objectType = objectType
        _objectId = objectId
        _parentHandle = parentHandle
        _Detail = New HtmlDetail(Me)
    End Sub

    ''' <summary>
    ''' Errors from base initialisation are reported here rather than passed to the caller.
    ''' </summary>
    Public Overrides Sub Initialise(handle As Integer)
        Try
            MyBase.Initialise(handle)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Shared ReadOnly Property ObjectNames() As Dictionary(Of String, ObjectConfig)
        Get
            ' Count is checked outside and again inside the lock, so only the first caller runs
            ' the query. If the query returns no rows, it runs again on every access.
            If _objectNames.Count = 0 Then
                SyncLock _objectNames
                    If _objectNames.Count = 0 Then
                        Using reader As IDataReader = App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteReader("
                            select objecttype, friendlyname, icon1616
                            from dba.system_object o
                            join dba.system_image on imageindex = explorerpicture
                            join dba.system_tabledef t on o.tablename = t.tablename And o.tableowner = t.tableowner")

                            Do While reader.Read
                                ' Add throws on a duplicate objecttype, so each type must appear
                                ' once in the query result.
                                _objectNames.Add(reader("objecttype").ToString(), New ObjectConfig(reader("friendlyname").ToString(), reader("icon1616").ToString()))
                            Loop
                        End Using
                    End If
                End SyncLock
            End If
            Return _objectNames
        End Get
    End Property

    Private Class ObjectConfig

        Public ReadOnly Property FriendlyName() As String
            Get
                Return _FriendlyName
            End Get
        End Property
        Private _FriendlyName As String

        Public ReadOnly Property PluralName() As String
            Get
                Return _PluralName
            End Get
        End Property
        Private _PluralName As String

        Public ReadOnly Property Image() As String
            Get
                Return _Image
            End Get
        End Property
        Private _Image As String

        ''' <summary>
        ''' The plural name is derived from the friendly name; only the friendly name and image come
        ''' from the database.
        ''' </summary>
        Public Sub New(friendlyName As String, image As String)
            _FriendlyName = friendlyName
            _PluralName = BusinessObjects.Data.NamingConventions.FormatNamePlural(friendlyName)
            Dim size As String = "16"
            image = WeldaVan.UI.Resources.ResourceManager.ProcessSystemImagePath(image, size)
            ' A size folder is inserted before the file name: if ProcessSystemImagePath returned
            ' "images\contact.png", the stored path becomes "images\16\contact.png".
            _Image = Path.Combine(Path.GetDirectoryName(image), size, Path.GetFileName(image))
        End Sub

    End Class

    Public ReadOnly Property ObjectId() As String
        Get
            Return _objectId
        End Get
    End Property


    Public ReadOnly Property ObjectType() As String
        Get
            Return _objectType
        End Get
    End Property

    ''' <summary>
    ''' Returns the same value as ObjectId, including an id set later by
    ''' _frame_SetRecordIdRequested.
    ''' </summary>
    Function GetObjectId() As String
        Return _objectId
    End Function


    Protected Overrides Sub ShowFrame()
        ' Init is Async Sub and is not awaited, so the base ShowFrame runs once Init reaches its
        ' first unfinished Await.
        Init()
        MyBase.ShowFrame()
    End Sub

    Private Async Sub Init()
        Try
            ' The indexer throws for an unknown object type; the outer Catch reports it, and no
            ' frame is created.
            Dim config As ObjectConfig = ObjectNames(_objectType)

            Dim ancestors As New Dictionary(Of String, String)

            Try
                ' FindWindow returning Nothing makes parentDetail Nothing, so the record opens
                ' with no ancestors.
                Dim parentDetail As IDetail = CrmCore.Application.CRM.FindWindow(_parentHandle)?.Detail
                If parentDetail IsNot Nothing Then
                    ancestors = Await parentDetail.GetAncestorKeysAsync()
                End If
            Catch ex As Exception
                ' A failed ancestor lookup is fatal only for a new record (no id): the error is
                ' reported and the window closed. An existing record continues with an empty
                ' ancestor set.
                If String.IsNullOrEmpty(_objectId) Then
                    WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
                    CrmCore.Application.CRM.FindWindow(Me.CrmWindowHandle).Close()
                    Exit Sub
                End If

            End Try

            ' The window handle is passed as Int32, and ancestor keys travel in the config.
            _frame = Await WindowManager.Create(CType(New WebDetailWindowConfig() With {.Ancestors = ancestors, .EntityKey = "SystemObjectsKey", .EntityName = config.FriendlyName, .EntityPlural = config.PluralName, .Image = config.Image, .ObjectId = _objectId, .ObjectType = _objectType, .ParentHandle = Me.CrmWindowHandle.ToInt32()}, WebDetailWindowConfig))

            ' The handler is attached before the browser is added and loaded, so NewRecordCreated
            ' raised by any request reaches the frame's channel.
            _frame.Host.Browser.RequestHandler = New RequestHandler()
            AddHandler CType(_frame.Host.Browser.RequestHandler, RequestHandler).NewRecordCreated, AddressOf _frame.Host.Channel.NewRecordCreated

            Me.Controls.Add(_frame.Host.Browser)
            ' Only after loading completes is the host form refreshed and Detail told that data
            ' has loaded.
            Await _frame.Load()
            CrmCore.UI.CrmHostForm.Instance.UpdateDetail()
            Detail.DataLoaded()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Friend Async Function GetAncestorKeys() As Task(Of Dictionary(Of String, String))
        Try
            Dim values As Dictionary(Of String, Object) = Await _frame.GetAncestors()
            ' Each value becomes its ToString form; Nothing values stay Nothing instead of
            ' throwing.
            Return values.ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value?.ToString())
        Catch ex As Exception
            ' Failures are passed on to the caller, which decides how to handle them.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing both on failure (after reporting it) and when the value itself is Nothing,
    ''' so callers cannot tell the two apart.
    ''' </summary>
    Friend Async Function GetProperty(name As String) As Task(Of Object)
        Try
            Return Await _frame.GetValue(name)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
        Return Nothing
    End Function

    Friend Async Function SetProperty(name As String, value As String) As Task
        Try
            Await _frame.SetValue(name, value)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Function


    Public Sub Frame_Closed(sender As Object, e As EventArgs) Handles _frame.Closed
    End Sub

    ''' <summary>
    ''' Failures here are only logged, so a bad icon never shows an error to the user.
    ''' </summary>
    Public Sub Frame_IconChanged(sender As Object, e As EventArgs) Handles _frame.IconChanged

        Try
            Dim icon As String = Frame.Icon

            ' A name with no scheme prefix is treated as a system image: "contact" becomes
            ' "system:contact", while "a:b" is used unchanged.
            If Not icon.Contains(":") Then
                icon = "system:" & icon
            End If

            Dim img As Bitmap = WeldaVan.UI.Resources.ResourceManager.GetImage(icon)
            Me.Icon = img
        Catch ex As Exception
            App.SharedInstance.GetLogger().WriteLine(ex.ToString())
        End Try
    End Sub

    Public Sub Frame_TitleChanged(sender As Object, e As EventArgs) Handles _frame.TitleChanged
        Try
            Me.Text = Frame.Title
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub _frame_WindowEvent(sender As Object, e As WindowEventArgs) Handles _frame.WindowEvent
        Try
            ' The event id is raised under the class name of the CRM window that wraps this
            ' control.
            CrmCore.Application.CRM.TriggerEvent(CrmCore.Application.CRM.FindWindow(CrmWindowHandle).PBClassName, e.EventId)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only once the browser has initialised; on each activation the frame is selected and its
    ''' browser is added to this control again.
    ''' </summary>
    Protected Overrides Sub OnActivated(e As EventArgs)

        MyBase.OnActivated(e)

        Try
            If _frame IsNot Nothing AndAlso _frame.Host.Browser.IsBrowserInitialized Then
                _frame.Select()
                Me.Controls.Add(_frame.Host.Browser)
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' True maps to the "modify" action and False to "reject".
    ''' </summary>
    Public Sub SetEditMode(editing As Boolean)
        Try
            If editing Then
                Detail.TriggerAction("modify")
            Else
                Detail.TriggerAction("reject")
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Shared Sub WindowManager_ShowSearch(sender As Object, e As ShowSearchEventArgs) Handles WindowManager.ShowSearch
        Try
            ' Invoke runs the dialog on the sender control's UI thread and waits, so e.ObjectId is
            ' set before the handler returns. A cancelled dialog leaves e.ObjectId unchanged. A
            ' sender that is not a Control fails the cast, and that error is reported.
            CType(sender, Control).Invoke(New Action(Sub()
                                                         Dim searchData As DrillDownService.DrillDownValue = Search.SearchFactory.LoadSearchDialog(e.ObjectType)
                                                         If searchData Is Nothing Then
                                                             Return
                                                         End If
                                                         e.ObjectId = searchData.ObjectId
                                                     End Sub))
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)

        End Try
    End Sub

    Private Sub _frame_CloseRequested(sender As Object, e As EventArgs) Handles _frame.CloseRequested
        Try
            Me.Close()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the id of a newly created record, so ObjectId and GetObjectId return it afterwards.
    ''' </summary>
    Private Sub _frame_SetRecordIdRequested(sender As Object, e As RecordCreatedEventArgs) Handles _frame.SetRecordIdRequested
        _objectId = e.RecordId
    End Sub

    Public Overrides Sub Close()
        ' The frame may still be Nothing if the window closes before Init finishes creating it.
        If _frame IsNot Nothing Then
            Me.Controls.Remove(_frame.Host.Browser)
        End If
        MyBase.Close()
    End Sub

End Class
