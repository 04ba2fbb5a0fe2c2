''' <summary>
''' Data holder describing a product item: descriptions, cost price, decimal settings for selling,
''' cost and quantity, quantity factor and type, default warehouse and operating company code.
''' </summary>
Public Class Product
    Property ProductItemId As String
    Property Description As String
    Property ExtendedDescription As String
    Property UseOverallDiscount As Integer
    Property CostPrice As Integer
    Property SellDecimals As Integer
    Property CostDecimals As Integer
    Property QuantityFactor As String
    Property QuantityType As String
    Property QuantityDecimals As Integer
    Property DefaultWarehouse As String
    Property OperatingCompanyCode As String

End Class
