' Configures the shared Access UDF import for sales ledger accounts. Access rows keyed by
' SL_ACCOUNTS.CUCODE, spread over three account tables plus lookup tables, are matched to CRM
' sledger rows keyed by sledgerid and split by the opco column. Like the stock and price items, it
' reads from/to and range settings. It also adjusts keys before each target row is updated, so
' that a CRM key extending an Access key is copied onto the source row.
Imports WeldaVan.Database
Imports WeldaVan.Core
Imports WeldaVan.Integration
Imports WeldaVan.Import

Public Class SalesLedgerUDFImportItem
    Inherits AccessUDFImportItem

    ''' <summary>
    ''' Report column that holds the CRM key in both reports. It is set once, in the constructor.
    ''' </summary>
    Private ReadOnly KeyCol As String

    Protected Overrides ReadOnly Property AccPrimaryKeyColumn As String
        Get
            Return "SL_ACCOUNTS.CUCODE"
        End Get
    End Property

    Protected Overrides ReadOnly Property AccTables As Dictionary(Of String, String)
        Get
            Return New Dictionary(Of String, String) From {{"SL_ACCOUNTS", "CU_PRIMARY"}, {"SL_ACCOUNTS2", "CU_PRIMARY_2"}, {"SL_ACCOUNTS3", "CU_PRIMARY_3"}}
        End Get
    End Property

    Protected Overrides ReadOnly Property AccAdditionalTables As String()
        Get
            Return New String() {"SYS_DATAINFO", "SYS_CURRENCY", "SYS_CURRENCY_REC", "SL_ADDRESSES", "SL_ANALYSIS"}
        End Get
    End Property

    Protected Overrides ReadOnly Property CrmPrimaryKeyColumn As String
        Get
            Return "sledgerid"
        End Get
    End Property

    Protected Overrides ReadOnly Property AccCustomSortColumn As String
        Get
            Return "customsort"
        End Get
    End Property

    Protected Overrides ReadOnly Property CrmCustomSortColumn As String
        Get
            Return "UPPER(HASH(sledger.sledgerid)) AS customsort"
        End Get
    End Property

    Protected Overrides ReadOnly Property OpCoColumnName As String
        Get
            Return "opco"
        End Get
    End Property

    Protected Overrides ReadOnly Property SourceReportSql As String
        Get
            Return My.Resources.SQL_UDF_SLEDGER
        End Get
    End Property

    Protected Overrides ReadOnly Property TableName As String
        Get
            Return "sledger"
        End Get
    End Property

    Public Overrides Function GetTitle() As String
        Return "Sales Ledger UDF"
    End Function

    Protected Overrides ReadOnly Property DataTableArgs As List(Of SqlArgument)
        Get
            ' Throws FormatException when From or To contains an apostrophe or semicolon.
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

    ''' <summary>
    ''' Key reconciliation runs before the base update, so the base compares and writes using the
    ''' adjusted source key.
    ''' </summary>
    Protected Overrides Function UpdateTargetRow(ai_sourceRow As Integer, ai_targetRow As Integer) As Long
        Dim ls_sourceKey As String = SourceReport.GetItem(ai_sourceRow, KeyCol)
        Dim ls_targetKey As String = TargetReport.GetItem(ai_targetRow, KeyCol)
        ' Example: source ABC and target ABC01 match, so the source row takes ABC01. Target XYZ
        ' does not match, so the source stays ABC. An empty source key matches any target key.
        If ls_targetKey.StartsWith(ls_sourceKey) Then
            SourceReport.SetItem(ai_sourceRow, KeyCol, ls_targetKey)
        End If
        Return MyBase.UpdateTargetRow(ai_sourceRow, ai_targetRow)
    End Function

    Public Sub New(appObject As App)
        MyBase.New(appObject, ConnectionModule.SalesLedger)
        ' Built as sledger_sledgerid, in the same table_column form that
        ' FieldMapping.CrmReportField produces.
        KeyCol = TableName & "_" & CrmPrimaryKeyColumn
    End Sub

End Class
