Namespace CRM.Detail
Public Class ProductSpecialPricingQuantityChangedEventArgs
    Inherits EventArgs
    Public Sub New(ByVal quoteNo As Integer, ByVal opco As String, ByVal prodref As String, ByVal qty As Decimal)
        Me.QuoteNo = quoteNo
        Me.OperatingCompany = opco
        Me.ProductCode = prodref
        Me.Quantity = qty
    End Sub
    Public Property QuoteNo As Integer
    Public Property OperatingCompany As String
    Public Property ProductCode As String
    Public Property Quantity As Decimal
End Class

Public Class ProductsSpecialPricingTabItem
    Inherits ReportDetailTabItem

    ''' <summary>
    ''' Shared event: one call to OnMloeQuantityChanged reaches every instance not yet disposed. Each
    ''' instance re-raises it as its own QuantityChanged.
    ''' </summary>
    Public Shared Event MloeQuantityChanged As EventHandler(Of ProductSpecialPricingQuantityChangedEventArgs)
    Public Event QuantityChanged As EventHandler(Of ProductSpecialPricingQuantityChangedEventArgs)

    Sub New()
        MyBase.New("Special Pricing", "d_list_proditem_specialpricing", "tabpage_specialpricing")
    End Sub
    Public Overrides Function GetNewVisualControl() As DetailTabPageControl
        Return New ProductsSpecialPricingTabItemControl
    End Function
    Protected Sub OnQuantityChanged(ByVal sender As Object, ByVal e As ProductSpecialPricingQuantityChangedEventArgs)
        RaiseEvent QuantityChanged(sender, e)
    End Sub
    Public Sub OnMloeQuantityChanged(ByVal sender As Object, ByVal e As ProductSpecialPricingQuantityChangedEventArgs)
        RaiseEvent MloeQuantityChanged(sender, e)
    End Sub
    ''' <summary>
    ''' Handles Me on a shared event subscribes each instance. That is how a single shared raise
    ''' fans out to every instance's QuantityChanged. Dispose drops the subscription.
    ''' </summary>
    Private Sub ProductsSpecialPricingTabItem_MloeQuantityChanged(ByVal sender As Object, ByVal e As ProductSpecialPricingQuantityChangedEventArgs) Handles Me.MloeQuantityChanged
        OnQuantityChanged(sender, e)
    End Sub
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        RemoveHandler MloeQuantityChanged, AddressOf ProductsSpecialPricingTabItem_MloeQuantityChanged
    End Sub
End Class
End Namespace
