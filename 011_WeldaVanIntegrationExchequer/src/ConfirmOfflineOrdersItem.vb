' Confirms pending offline orders by pulling quotes from the OData service and handing each one to
' a SopFactory for processing. The query takes only quotes for the current operating company that
' have status 1, a status flag other than 'D', are not on hold, and have an empty plugin hold.
' Each quote with an id is tagged on the schedule item, moved to status 10, and then processed. A
' failure on one quote is reported to the schedule item and to OnError, and the loop moves on to
' the next quote. Label updates are marshalled onto the UI thread through the visual component.
Imports WeldaVan.Integration
Imports WeldaVan.Integration.Exchequer.Models
Imports WeldaVan.Integration.Exchequer.Plugin
Public Class ConfirmOfflineOrdersItem
    Inherits BatchIntegrationItem

    Private _integrationExtension As IntegrationExtension

    Public Sub New(ByVal app As WeldaVan.App, ByVal integrationExtension As IntegrationExtension)
        MyBase.New(app)

        _integrationExtension = integrationExtension
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Confirm Offline Orders"
    End Function

    Public Overrides Sub Start()
        Dim countProcessed As Integer = 0
        Dim filter = $"Quotes?$Filter=OperatingCompanyCode eq '{OperatingCompany}' and StatusId eq 1 and StatusFlag ne 'D' and OnHold eq 0 and (PluginOnHold eq null or PluginOnHold eq '')"
        Dim quotes = AppObject.ODataHelper.GetRequest(Of Quote)(filter).Value
        UpdateLabel($"Processing {quotes.Count()} Orders")
        For Each eligibleOrder In quotes
            If eligibleOrder.QuoteId.HasValue Then
                Try
                    ScheduleItem.SetEntity(NameOf(Quote), CStr(eligibleOrder.QuoteId.Value))
                    ' The status changes to 10 before processing starts, so the StatusId eq 1
                    ' filter will not select this quote on a later run, even if ProcessOrder
                    ' throws.
                    AppObject.ODataHelper.PatchRequest(Of Quote)($"Quotes", eligibleOrder.QuoteId, New With {.StatusId = 10})
                    ' A new factory is built for each quote, so no factory state carries over from
                    ' one order to the next.
                    Dim sopFactory = New SopFactory(AppObject, OperatingCompany, ScheduleItem, _integrationExtension)
                    UpdateLabel($"Processing Quote {eligibleOrder.QuoteId}")
                    sopFactory.ProcessOrder(eligibleOrder.QuoteId.Value)
                    countProcessed += 1
                Catch ex As Exception
                    ' The schedule item records the failure against this quote id, and the loop
                    ' then carries on with the remaining quotes.
                    ScheduleItem.HandleOrderConfirmationFailure(eligibleOrder.QuoteId.Value, ex)
                    OnError(ex)
                End Try
            End If
        Next
        OnMessage($"Processed {countProcessed} Orders")
        UpdateLabel("Exchequer Order Confirmation")
    End Sub

    Protected Overrides Function GetNewVisualComponent() As WeldaVan.Integration.IntegrationItemControl
        Return New OrderConfirmationVisualControl()
    End Function

    Public Function GetVisualComponent() As OrderConfirmationVisualControl
        Return DirectCast(MyBase.GetVisualComponent, OrderConfirmationVisualControl)
    End Function
    Private Sub UpdateLabel(as_message As String)
        ' Invoke needs a window handle, so label updates are silently skipped until the control
        ' has been created.
        If GetVisualComponent.IsHandleCreated Then
            GetVisualComponent.Invoke(Sub() GetVisualComponent.lblMessage.Text = as_message)
        End If
    End Sub
End Class
