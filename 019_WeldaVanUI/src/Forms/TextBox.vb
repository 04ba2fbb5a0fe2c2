Imports System.ComponentModel

Namespace Forms
    ''' <summary>
    ''' Text box with vetoable clicks and combined visibility. Text and focus changes are sent to
    ''' scripts through PsTextBoxEventHandler.
    ''' </summary>
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Public Class TextBox
        Inherits System.Windows.Forms.TextBox
        Implements IControl

        ''' <summary>
        ''' The text-box handler adds TextChanged and GotFocus forwarding on top of click
        ''' forwarding.
        ''' </summary>
        Private _eventHandler As PsTextBoxEventHandler = New PsTextBoxEventHandler(Me)
        Private _customisationVisible As Boolean = True
        ''' <summary>
        ''' Last requested Visible value. It starts True, like a new text box, until
        ''' SetVisibleCore first runs.
        ''' </summary>
        Private _visible As Boolean = True

#Region "Click events"
#Region "Click before event"

        Public Event ClickedBefore As CancelEventHandler Implements IControl.ClickedBefore
        ''' <exclude />
        Protected Overloads Overrides Sub OnClick(ByVal e As System.EventArgs)
            Dim args As New CancelEventArgs()
            OnClickBefore(args)
            ' A cancelled click skips both the base OnClick and ClickedAfter.
            If args.Cancel Then Return Else MyBase.OnClick(e)
            OnClickAfter(EventArgs.Empty)
        End Sub
        ''' <exclude />
        Protected Overridable Overloads Sub OnClickBefore(ByVal e As CancelEventArgs)
            RaiseEvent ClickedBefore(Me, e)
        End Sub

#End Region
#Region "Click after event"

        Public Event ClickedAfter As EventHandler Implements IControl.ClickedAfter
        ''' <exclude />
        Protected Overridable Overloads Sub OnClickAfter(ByVal e As System.EventArgs)
            RaiseEvent ClickedAfter(Me, e)
        End Sub

#End Region
#End Region

#Region "Visible property"

        ''' <summary>
        ''' <p>This method overloads the SetVisibleCore method
        ''' and makes a call to the base class with the visibility
        ''' combined with the customisation visibility.</p>
        ''' </summary>
        ''' <param name="value">
        ''' A VBoolean specifying the visibility of the
        ''' component.
        ''' </param>
        ''' <remarks>
        ''' This code is called after the Visible property has been set.
        ''' The property stores the value and this method is then called to perform 
        ''' any other actions required to fully set the new visibility of the
        ''' component. 
        ''' </remarks>
        ''' <exclude />
        Protected Overloads Overrides Sub SetVisibleCore( _
            ByVal value As Boolean)

            _visible = value

            ' Visible only when both flags are True; customisation False hides the box whatever
            ' Visible says.
            MyBase.SetVisibleCore(_visible And _customisationVisible)

        End Sub

        ''' <summary>
        ''' <p>Sets the visibility of the component by the 
        ''' Customisation layer.</p>
        ''' </summary>
        ''' <param name="value">
        ''' A VBoolean specifying the visibility of the
        ''' component.
        ''' </param>
        ''' <threadsafety static="true" instance="false" />
        ''' <remarks>
        ''' <p>Setting the visibility of the component by the
        ''' customisation layer stores the value locally and then
        ''' sets the visibility based on both this value and the
        ''' value set using the Visible property. This enables
        ''' the control to be hidden either programatically or 
        ''' via the customisation layer.</p>
        ''' </remarks>
        Sub SetCustomisationVisible(ByVal value As Boolean) Implements IControl.SetCustomisationVisible

            Dim _currentSetting As Boolean = _visible
            _customisationVisible = value
            ' Re-applies the requested visibility under the new customisation flag without
            ' altering the requested value.
            SetVisibleCore(_visible)
            _visible = _currentSetting

        End Sub

        ''' <summary>
        ''' <p>Gets the customisation visibility within a
        ''' Boolean value.</p>
        ''' </summary>
        ''' <returns>
        '''A VBoolean specifying the customisation visibilty.
        '''</returns>
        ''' <threadsafety static="true" instance="false" />
        ''' <remarks>
        ''' <p>See also SetCustomisationVisible.</p>
        ''' </remarks>
        ''' <seealso cref="WeldaVan.UI.Forms.PsListView.SetCustomisationVisible">
        ''' PsListView.SetCustomisationVisible Method</seealso>
        Function GetCustomisationVisible() As Boolean Implements IControl.GetCustomisationVisible

            Return _customisationVisible

        End Function

#End Region

        Public ReadOnly Property PsControlEventHandler() As PsControlEventHandler

            Get
                Return _eventHandler
            End Get

        End Property

        Public Property CompatibilityName() As String Implements IControl.CompatibilityName

        Public Property FullName() As String Implements IControl.FullName
            Get
                ' Cached after the first generation from the parent chain. An empty assignment
                ' forces regeneration on the next read.
                If String.IsNullOrEmpty(_fullName) Then
                    _fullName = PsControlEventHandler.GenerateFullName(Me)
                End If

                Return _fullName
            End Get
            Set(ByVal value As String)
                _fullName = value
            End Set
        End Property
        Dim _fullName As String

        Public Sub HandleGeneralEventFeedback() Implements IControl.HandleGeneralEventFeedback

            ' Reads ".value", whereas ComboBox and Button use ".text".
            Dim value As String = PsControlEventHandler.EventMessage.GetDataValueString(String.Concat(FullName, ".value"))
            ' Blank or unchanged values leave the text as is, so a script cannot empty the box.
            If (Me.Text <> value And Trim(value) <> "") Then
                Me.Text = value
            End If

        End Sub

        Public Sub PopulateEventDetails() Implements IControl.PopulateEventDetails

            With PsControlEventHandler.EventMessage
                ' Published as the strings "true" or "false". Feedback never reads this key, so a
                ' script cannot change Enabled through it.
                .SetDataString(String.Concat(FullName, ".enabled"), IIf(Me.Enabled, "true", "false"))
                ' Same ".value" key that HandleGeneralEventFeedback reads back.
                .SetDataString(String.Concat(FullName, ".value"), Me.Text)
            End With

        End Sub

    End Class
End Namespace
