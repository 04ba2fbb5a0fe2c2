' Extends the Windows Forms tab page so it takes part in a control framework. Clicks are wrapped
' in cancellable before and after events. Visibility combines the requested value with a separate
' customisation flag. The page's Text is exchanged with a server event message under the key
' "<FullName>.text". Each constructor creates the PsControlEventHandler that holds that message
' and generates the name.
#Region "Imports"

Imports System.ComponentModel
Imports System.Windows.Forms

#End Region

Namespace Forms
Public Class TabPage
    Inherits System.Windows.Forms.TabPage
    Implements IControl

#Region "Fields"

    Public Event ClickedBefore As CancelEventHandler Implements IControl.ClickedBefore
    Public Event ClickedAfter As EventHandler Implements IControl.ClickedAfter
    Private _eventHandler As PsControlEventHandler
    Private _customisationVisible As Boolean = True
    Private _visible As Boolean
    Private _fullName As String
    Private _compatibilityName As String

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        _eventHandler = New PsControlEventHandler(Me)
    End Sub

    Public Sub New(ByVal text As String)
        MyBase.New(text)
        InitializeComponent()
        _eventHandler = New PsControlEventHandler(Me)
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' A ClickedBefore handler that sets Cancel suppresses both the base click handling and
    ''' ClickedAfter.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        Dim args As New CancelEventArgs
        OnClickBefore(args)
        If args.Cancel Then
            Exit Sub
        End If
        MyBase.OnClick(e)
        OnClickAfter(EventArgs.Empty)
    End Sub

    Protected Overridable Sub OnClickBefore(ByVal e As CancelEventArgs)
        RaiseEvent ClickedBefore(Me, e)
    End Sub

    Protected Overridable Sub OnClickAfter(ByVal e As EventArgs)
        RaiseEvent ClickedAfter(Me, e)
    End Sub

    ''' <summary>
    ''' _visible keeps the requested value, so the page shows only when both flags are True. For
    ''' example, Visible=True with customisation False stays hidden until
    ''' SetCustomisationVisible(True) reapplies True.
    ''' </summary>
    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        _visible = value
        MyBase.SetVisibleCore(_visible And _customisationVisible)
    End Sub

    Public Sub SetCustomisationVisible(ByVal value As Boolean) Implements IControl.SetCustomisationVisible
        ' This reapplies the last requested visibility with the new customisation flag, and leaves
        ' the stored request unchanged.
        Dim old As Boolean = _visible
        _customisationVisible = value
        SetVisibleCore(_visible)
        _visible = old
    End Sub

    Public Function GetCustomisationVisible() As Boolean Implements IControl.GetCustomisationVisible
        Return _customisationVisible
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets the event handler anytime an event occurs.
    ''' </summary>
    Public ReadOnly Property PsControlEventHandler() As PsControlEventHandler
        Get
            Return _eventHandler
        End Get
    End Property

    Property CompatibilityName() As String Implements IControl.CompatibilityName
        Get
            Return _compatibilityName
        End Get
        Set(ByVal Value As String)
            _compatibilityName = Value
        End Set
    End Property

    ''' <summary>
    ''' Represents Form.Control.Name
    ''' </summary>
    Property FullName() As String Implements IControl.FullName
        Get
            ' The name is generated on first read and cached. Assigning an empty string makes the
            ' next read generate it again.
            If String.IsNullOrEmpty(_fullName) Then
                _fullName = PsControlEventHandler.GenerateFullName(Me)
            End If
            Return _fullName
        End Get
        Set(ByVal Value As String)
            _fullName = Value
        End Set
    End Property

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Handles the general server feedback populating the control.
    ''' </summary>
    Public Sub HandleGeneralEventFeedback() Implements IControl.HandleGeneralEventFeedback
        Dim dataName As String
        Dim newText As String

        dataName = FullName & ".text"
        newText = PsControlEventHandler.EventMessage.GetDataValueString(dataName)
        ' A blank or missing server value leaves the current text, so the server can change the
        ' caption but cannot clear it.
        If Me.Text <> newText And Trim(newText) <> "" Then
            Me.Text = newText
        End If
    End Sub

    ''' <summary>
    ''' Sets the server event message details when performing a Framework request intercepted by the client.
    ''' </summary>
    Public Sub PopulateEventDetails() Implements IControl.PopulateEventDetails
        With PsControlEventHandler.EventMessage
            ' This writes under the same key that HandleGeneralEventFeedback reads, so the caption
            ' can make a round trip through the server message.
            .SetDataString(FullName & ".text", Me.Text)
        End With
    End Sub
#End Region

End Class
End Namespace
