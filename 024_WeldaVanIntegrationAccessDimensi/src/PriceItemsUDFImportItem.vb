' Configures the shared Access UDF import for price records. Access rows keyed by
' PRC_PRICE_RECS.PRCODE are matched to CRM proditem rows keyed by prodref and split by the
' opco_code column. The source query comes from the SQL_UDF_PRICEITEM resource. The item runs on
' the Stock connection module. It reads a from/to range and a range type from its
' FromToImportItemSettings, and these feed both the named SQL arguments and the positional source
' arguments. Both sides expose a column named customsort so their rows can be ordered by the same
' column.
Imports WeldaVan.Database
Imports WeldaVan.Integration
Imports WeldaVan.Import
Imports WeldaVan.Core

Public Class PriceItemsUDFImportItem
    Inherits AccessUDFImportItem

    Protected Overrides ReadOnly Property AccPrimaryKeyColumn As String
        Get
            Return "PRC_PRICE_RECS.PRCODE"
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
            Return My.Resources.SQL_UDF_PRICEITEM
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
            ' The CRM sort key is the upper-cased hash of prodref, named to match
            ' AccCustomSortColumn.
            Return "UPPER(HASH(proditem.prodref)) AS customsort"
        End Get
    End Property

    Public Overrides Function GetTitle() As String
        Return "Price Item UDF"
    End Function

    Protected Overrides ReadOnly Property AccAdditionalTables As String()
        Get
            Return New String() {"SL_ANALYSIS", "SYS_DATAINFO"}
        End Get
    End Property

    Protected Overrides ReadOnly Property DataTableArgs As List(Of SqlArgument)
        Get
            ' From and To are quoted as strings, while the range type is emitted unquoted as an
            ' Integer. Building each argument throws FormatException if its value contains an
            ' apostrophe or semicolon.
            Return New List(Of SqlArgument) From {New SqlArgument("from", GetImportItemSettings().From, GetType(String)), New SqlArgument("to", GetImportItemSettings().To, GetType(String)), New SqlArgument("userange", GetImportItemSettings().RangeTypeString, GetType(Integer))}
        End Get
    End Property

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New FromToImportItemSettings(AppObject)
    End Function

    Public Shadows Function GetImportItemSettings() As FromToImportItemSettings
        Return DirectCast(MyBase.GetImportItemSettings(), FromToImportItemSettings)
    End Function

    Public Overrides Function GetSourceArgs() As Object()
        Return New Object() {GetImportItemSettings().From, GetImportItemSettings().To, GetImportItemSettings().RangeTypeString}
    End Function

    Public Sub New(appObject As App)
        MyBase.New(appObject, ConnectionModule.Stock)
    End Sub

    Protected Overrides ReadOnly Property AccTables As Dictionary(Of String, String)
        Get
            ' The single price table maps to Nothing, while the stock and ledger items pair each
            ' table with a second name.
            Return New Dictionary(Of String, String) From {{"PRC_PRICE_RECS", Nothing}}
        End Get
    End Property

End Class
