Imports WeldaVan.Database
Imports WeldaVan.Core
Imports WeldaVan.Integration
Imports WeldaVan.Import

Public Class StockItemsUDFImportItem
    Inherits AccessUDFImportItem

    Protected Overrides ReadOnly Property AccPrimaryKeyColumn As String
        Get
            Return "STK_STOCK.STKCODE"
        End Get
    End Property

    Protected Overrides ReadOnly Property AccTables As Dictionary(Of String, String)
        Get
            Return New Dictionary(Of String, String) From {{"STK_STOCK", "STK_PRIMARY"}, {"STK_STOCK_2", "STK_PRIMARY_2"}, {"STK_STOCK3", "STK_PRIMARY_3"}, {"STK_STOCK4", "STK_PRIMARY_4"}}
        End Get
    End Property

    Protected Overrides ReadOnly Property AccAdditionalTables As String()
        Get
            Return New String() {"SYS_DATAINFO"}
        End Get
    End Property

    Protected Overrides ReadOnly Property CrmPrimaryKeyColumn As String
        Get
            Return "prodref"
        End Get
    End Property

    Protected Overrides ReadOnly Property OpCoColumnName As String
        Get
            Return "opco_code"
        End Get
    End Property

    Protected Overrides ReadOnly Property SourceReportSql As String
        Get
            Return My.Resources.SQL_UDF_STOCKITEM
        End Get
    End Property

    Protected Overrides ReadOnly Property TableName As String
        Get
            Return "proditem"
        End Get
    End Property

    Protected Overrides ReadOnly Property AccCustomSortColumn As String
        Get
            Return "customsort"
        End Get
    End Property

    Protected Overrides ReadOnly Property CrmCustomSortColumn As String
        Get
            ' The sort key is the upper-cased hash of prodref, aliased customsort to match
            ' AccCustomSortColumn on the Access side.
            Return "UPPER(HASH(proditem.prodref)) AS customsort"
        End Get
    End Property

    Public Overrides Function GetTitle() As String
        Return "Stock Item UDF"
    End Function

    Protected Overrides ReadOnly Property DataTableArgs As List(Of SqlArgument)
        Get
            Return New List(Of SqlArgument) From {New SqlArgument("from", GetImportItemSettings().From, GetType(String)), New SqlArgument("to", GetImportItemSettings().To, GetType(String)), New SqlArgument("userange", GetImportItemSettings().RangeTypeString, GetType(Integer))}
        End Get
    End Property

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New FromToImportItemSettings(AppObject)
    End Function

    Public Shadows Function GetImportItemSettings() As FromToImportItemSettings
        ' The cast succeeds only when the base returns a FromToImportItemSettings, which is the
        ' type GetNewIntegrationItemSettings creates.
        Return DirectCast(MyBase.GetImportItemSettings(), FromToImportItemSettings)
    End Function

    Public Overrides Function GetSourceArgs() As Object()
        ' Holds the same three values as DataTableArgs, passed by position in the order from, to,
        ' range type.
        Return New Object() {GetImportItemSettings().From, GetImportItemSettings().To, GetImportItemSettings().RangeTypeString}
    End Function

    Public Sub New(appObject As App)
        MyBase.New(appObject, ConnectionModule.Stock)
    End Sub

End Class
