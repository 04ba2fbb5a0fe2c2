Imports WeldaVan.UI.Vcl
Imports WeldaVan.XmlApi

''' <summary>
''' Forwards UI events to an optional extensibility manager. With no manager set, IsRegisteredEvent
''' and Initialised return False and ProcessEvent does nothing.
''' </summary>
Friend Class CrmEventManagerProxy

 Private _crmEventManager As Extensibility.CrmEventManager
 Private _eventMessage As EventMessage = New EventMessage()

 Public Sub SetCrmEventManager(crmEventManager As Extensibility.CrmEventManager)
  _crmEventManager = crmEventManager
 End Sub

 Public Function GetCrmEventManager() As Extensibility.CrmEventManager
  Return _crmEventManager
 End Function

 Public Function IsCrmEventManagerSet() As Boolean
  Return _crmEventManager IsNot Nothing
 End Function

 Public Function IsRegisteredEvent(eventid As String) As Boolean
  If _crmEventManager IsNot Nothing Then Return _crmEventManager.IsRegisteredEvent(eventid)
  Return False
 End Function

 Friend Function ProcessEvent(eventid As String, control As WeldaVan.UI.Forms.IControl, responseAction As System.Action(Of EventArgs), e As EventArgs) As Integer
  If _crmEventManager IsNot Nothing Then
   ' Get data from the current form
   If control IsNot Nothing Then
    ' Each IControl from this control up to the top-level parent adds its details before the
    ' manager sees the event.
    PopulateEventMessage(control)
   End If

   ' Process the event
   Dim iRes As Integer = _crmEventManager.ProcessEvent(eventid)

   ' Execute any callback
   If responseAction IsNot Nothing Then
    ' The callback runs after the manager has processed the event and before the control handles
    ' the feedback.
    responseAction.Invoke(e)
   End If

   ' Process the event response
   If control IsNot Nothing Then
    control.HandleGeneralEventFeedback()
   End If

   Return iRes
  End If

  Return -2
 End Function

 Public ReadOnly Property Initialised() As Boolean
  Get
   If _crmEventManager IsNot Nothing Then Return _crmEventManager.Initialised
   Return False
  End Get
 End Property

 ''' <summary>
 ''' Controls that are not IControl are skipped, but the walk continues through them. It stops when
 ''' Parent is Nothing.
 ''' </summary>
 Private Sub PopulateEventMessage(ctrl As Control)
  If ctrl IsNot Nothing Then
   Dim _control As WeldaVan.UI.Forms.IControl = TryCast(ctrl, WeldaVan.UI.Forms.IControl)
   If _control IsNot Nothing Then
    _control.PopulateEventDetails()
   End If

   ' Recurse through the control's parents up to the top level parent
   PopulateEventMessage(ctrl.Parent)
  End If
 End Sub

End Class
