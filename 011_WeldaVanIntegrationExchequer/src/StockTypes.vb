''' <summary>
''' The stock types as the price list items compare them (the stock record's stType): the priced types lie strictly
''' between NonStock (a group) and Service (a description-only line).
''' </summary>
Public Enum StockType
    NonStock = Enterprise04.TStockType.stTypeGroup
    Product = Enterprise04.TStockType.stTypeProduct
    Discontinued = Enterprise04.TStockType.stTypeDiscontinued
    BillOfMaterials = Enterprise04.TStockType.stTypeBillOfMaterials
    Service = Enterprise04.TStockType.stTypeDescription
End Enum

Partial Public Class StockConverter

    ''' <summary>The stock types an ExchProduct's Type holds (the stock record's stType).</summary>
    Public Enum ExchProductType
        ssGroup = Enterprise04.TStockType.stTypeGroup
        ssProduct = Enterprise04.TStockType.stTypeProduct
        ssDiscontinued = Enterprise04.TStockType.stTypeDiscontinued
        ssBillOfMaterials = Enterprise04.TStockType.stTypeBillOfMaterials
        ssDocument = Enterprise04.TStockType.stTypeDescription
    End Enum

End Class
