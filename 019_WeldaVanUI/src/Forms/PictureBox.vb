' Picture boxes that take part in the CRM's extensibility events. OnClick raises ClickedBefore,
' stops if a handler cancels, and otherwise runs the normal click and then raises ClickedAfter.
' The shown state is the AND of the requested Visible value and the customisation flag, kept in
' two fields so that either can change without losing the other. SelectablePictureBox adds focus
' and keyboard activation on top of this.
Imports System.ComponentModel

Namespace Forms
    ''' <summary>
    ''' A picture box that raises the CRM's click events (ClickedBefore can cancel the click) and
    ''' can be hidden by customisation, like the other controls of this namespace.
    ''' </summary>
    Public Class PictureBox
        Inherits System.Windows.Forms.PictureBox
        Implements IControl

        Public Event ClickedBefore As CancelEventHandler Implements IControl.ClickedBefore
        Public Event ClickedAfter As EventHandler Implements IControl.ClickedAfter

        ''' <summary>
        ''' The handler is created once, in the constructor, and is shared by FullName and
        ''' PopulateEventDetails.
        ''' </summary>
        Private _eventHandler As PsControlEventHandler
        Private _customisationVisible As Boolean = True
        ''' <summary>
        ''' Remembers the Visible value callers asked for, separately from the customisation flag.
        ''' </summary>
        Private _visible As Boolean = True
        Private _fullName As String

        Public Sub New()
            _eventHandler = New PsControlEventHandler(Me)
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            Dim args As New CancelEventArgs()
            RaiseEvent ClickedBefore(Me, args)
            If args.Cancel Then Return
            MyBase.OnClick(e)
            RaiseEvent ClickedAfter(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Example: Visible = True with customisation False shows nothing; a later
        ''' SetCustomisationVisible(True) shows the box without Visible being set again.
        ''' </summary>
        Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
            _visible = value
            MyBase.SetVisibleCore(_visible And _customisationVisible)
        End Sub

        Public Sub SetCustomisationVisible(ByVal value As Boolean) Implements IControl.SetCustomisationVisible
            ' SetVisibleCore writes its argument into _visible, so the requested value is saved
            ' and restored around the call that re-applies visibility under the new flag.
            Dim visible = _visible
            _customisationVisible = value
            SetVisibleCore(_visible)
            _visible = visible
        End Sub

        Public Function GetCustomisationVisible() As Boolean Implements IControl.GetCustomisationVisible
            Return _customisationVisible
        End Function

        Public ReadOnly Property PsControlEventHandler As PsControlEventHandler
            Get
                Return _eventHandler
            End Get
        End Property

        Public Property CompatibilityName As String Implements IControl.CompatibilityName

        Public Property FullName As String Implements IControl.FullName
            Get
                ' The generated name is cached; setting FullName to Nothing or "" makes the next
                ' read generate it again.
                If String.IsNullOrEmpty(_fullName) Then _fullName = PsControlEventHandler.GenerateFullName(Me)
                Return _fullName
            End Get
            Set(ByVal value As String)
                _fullName = value
            End Set
        End Property

        Public Sub PopulateEventDetails() Implements IControl.PopulateEventDetails
            ' Reports the effective Visible value, which customisation may have turned off, under
            ' the key FullName plus ".visible".
            PsControlEventHandler.EventMessage.SetDataString(String.Concat(FullName, ".visible"), If(Visible, "true", "false"))
        End Sub

        Public Sub HandleGeneralEventFeedback() Implements IControl.HandleGeneralEventFeedback
        End Sub
    End Class

    ''' <summary>A picture box that takes the focus, so it can act as a button from the keyboard.</summary>
    Public Class SelectablePictureBox
        Inherits PictureBox

        ''' <summary>
        ''' Selectable plus TabStop let the box take the focus by mouse or by the Tab key.
        ''' </summary>
        Public Sub New()
            SetStyle(ControlStyles.Selectable, True)
            TabStop = True
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            ' Focusing on mouse down moves the keyboard to the box, so Enter and Space then reach
            ' OnKeyDown.
            Focus()
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            ' Enter and Space go through OnClick, so ClickedBefore can cancel them as it can a
            ' mouse click; the base key handling still runs afterwards.
            If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Space Then OnClick(EventArgs.Empty)
            MyBase.OnKeyDown(e)
        End Sub
    End Class
End Namespace
