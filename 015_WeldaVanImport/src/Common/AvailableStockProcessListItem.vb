Imports WeldaVan.DataWindow

Namespace Common
''' <summary>
''' Works out each CRM product's available stock (physical stock less the stock on sales orders, over all its
''' warehouses) from dba.stockbywarehouse and keeps it on the product (dba.proditem.availablestock). Offered by the
''' accounting plug-ins after their stock level imports.
''' </summary>
Public Class AvailableStockProcessListItem
    Inherits ProcessListItem

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Available Stock"
    End Function

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_process_availablestock", MyBase.AppObject)
    End Function

    Public Overrides Function GetSourceArgs() As Object()
        Return New Object() {MyBase.OperatingCompany}
    End Function

    Public Overrides Function ProcessRow(ai_row As Integer) As Long
        Return GetSourceConnection(False).ExecuteNonQuery("UPDATE dba.proditem SET availablestock = ? WHERE opco_code = ? AND prodref = ?",
                                                          SourceReport.GetItemDecimal(ai_row, "availablestock"), SourceReport.GetItemString(ai_row, "opco"), SourceReport.GetItemString(ai_row, "stockref"))
    End Function
End Class

''' <summary>
''' The same per warehouse: dba.stockbywarehouse.availablestock = physical stock less the stock on sales orders.
''' </summary>
Public Class AvailableStockWarehouseProcessListItem
    Inherits AvailableStockProcessListItem

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Available Stock by Warehouse"
    End Function

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_process_availablestock_warehouse", MyBase.AppObject)
    End Function

    Public Overrides Function ProcessRow(ai_row As Integer) As Long
        Return GetSourceConnection(False).ExecuteNonQuery("UPDATE dba.stockbywarehouse SET availablestock = ? WHERE opco = ? AND stockref = ? AND warehousecode = ?",
                                                          SourceReport.GetItemDecimal(ai_row, "availablestock"), SourceReport.GetItemString(ai_row, "opco"), SourceReport.GetItemString(ai_row, "stockref"), SourceReport.GetItemString(ai_row, "warehousecode"))
    End Function
End Class
End Namespace
