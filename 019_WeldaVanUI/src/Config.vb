''' <summary>
''' Process-wide settings and services for the UI library, held in Shared fields so every caller
''' sees the same instances. The app profile and theme are created lazily on first read; the theme
''' defaults to the branded one and is initialised once. The data window factory and CRM event
''' manager proxy are created with the class. Initialise makes the factory the default and sets up
''' the exception manager under the given application name. The parent window can be given as a
''' window, an IntPtr or an Integer handle. A handle is wrapped in a NativeWindow, and replacing an
''' earlier NativeWindow parent releases its handle first. GetNewDrillDownService creates a new
''' instance of the stored type by reflection on each call, so that type needs a public
''' parameterless constructor.
''' </summary>
Public Class Config
    Private Shared _theme As WeldaVan.UI.Themes.Theme
    Private Shared _appObject As Object
    Private Shared _drillDownServiceType As Type = GetType(DataWindow.DrillDownService)
    Private Shared _crmEventManager As New CrmEventManagerProxy
    Public Shared Property StylesEnabled As Boolean = True

    Private Shared _dwFactory As New DataWindow.DataWindowFactory

    Private Shared _appProfile As AppProfile

    Public Shared ReadOnly Property AppProfile() As AppProfile
        Get
            If _appProfile Is Nothing Then
                _appProfile = New AppProfile(App.SharedInstance)
            End If
            Return _appProfile
        End Get
    End Property

    Public Shared Property ActiveTheme As Themes.Theme
        Get
            If _theme Is Nothing Then
                _theme = Themes.ThemeFactory.GetTheme(Themes.ThemeFactory.ThemeEnum.Branded)
                _theme.Initialise()
            End If
            Return _theme
        End Get
        Set(value As Themes.Theme)
            _theme = value
        End Set
    End Property

    Private Shared _parentForm As IWin32Window

    Public Shared ReadOnly Property ParentForm() As IWin32Window
        Get
            Return _parentForm
        End Get
    End Property

    Public Shared Property ApplicationTitle As String = "Prospect 365"

    Public Shared Sub SetParentForm(parentHandle As Integer)
        SetParentForm(New IntPtr(parentHandle))
    End Sub

    Public Shared Sub SetParentForm(parentHandle As IntPtr)
        Dim frame = New NativeWindow()
        frame.AssignHandle(parentHandle)
        SetParentForm(frame)
    End Sub


    Public Shared Function GetDataWindowFactory() As DataWindow.DataWindowFactory
        Return _dwFactory
    End Function

    Public Shared Sub SetParentForm(parentForm As IWin32Window)
        If _parentForm IsNot Nothing Then
            If TypeOf _parentForm Is NativeWindow Then
                DirectCast(_parentForm, NativeWindow).ReleaseHandle()
            End If
            _parentForm = Nothing
        End If

        _parentForm = parentForm

    End Sub

    Public Shared Sub Initialise(appName As String)
        _dwFactory.SetAsDefault()
        ErrorHandler.ExceptionManager.Initialise(appName)
    End Sub

    Private Shared Sub SetDrillDownServiceType(type As Type)
        _drillDownServiceType = type
    End Sub

    Public Shared Function GetNewDrillDownService() As DataWindow.DrillDownService
        Return DirectCast(Activator.CreateInstance(_drillDownServiceType), DataWindow.DrillDownService)
    End Function

    Public Shared Sub SetCrmEventManager(crmEventManager As Extensibility.CrmEventManager)
        _crmEventManager.SetCrmEventManager(crmEventManager)
    End Sub

    Friend Shared Function GetCrmEventManager() As CrmEventManagerProxy
        Return _crmEventManager
    End Function
End Class
