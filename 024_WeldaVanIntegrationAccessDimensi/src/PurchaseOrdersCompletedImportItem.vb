' Imports completed purchase orders from the Access data with the delete and insert flags set,
' rows matched on customsort and both reports treated as pre-ordered. Quantity columns are rebuilt
' from the raw Access quantity plus the row's qtyfactor and qtydecimals, and the extended
' description is converted from Access text.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration

Public Class PurchaseOrdersCompletedImportItem
    Inherits AccessImportItem

    Public Sub New(ByVal appObject As App, ao_connectionModule As Database.ConnectionModule)
        MyBase.New(appObject, ao_connectionModule)
        Me.PerformCataloguePriorityChecks = False
        Me.ImportProperties = ImportProperties.DELETE_DISABLED Or ImportProperties.INSERT_DISABLED
        Me.SetTargetPrimaryKeys("customsort")
    End Sub

    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_dimensions_purchaseordercomp_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_dimensions_purchaseordercomp_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Purchase Orders (Completed)"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New TransactionsFromToImportItemSettings(Me.AppObject, True)
    End Function

    ''' <summary>
    ''' Each quantity column is computed by ConvertAccessQtyToPscrm from a source quantity column
    ''' together with the same row's qtyfactor and qtydecimals. inv_orderqty reads its inputs
    ''' through this override itself, which falls through to the base for those column names, while
    ''' the other two read via GetPBSourceValue.
    ''' </summary>
    Protected Overrides Function GetSourceColumnValue(ByVal ai_sourceRow As Integer, ByVal as_column As String) As String
        Select Case as_column
            Case "inv_orderqty"
                Return AccessFunctions.ConvertAccessQtyToPscrm(GetSourceColumnValue(ai_sourceRow, "pop_detail_pod_qtyord"), GetSourceColumnValue(ai_sourceRow, "qtyfactor"), GetSourceColumnValue(ai_sourceRow, "qtydecimals"))
            Case "inv_invoiceqty"
                ' inv_invoiceqty shares its name with the source column, so it must read through
                ' MyBase; calling this override would recurse without end.
                Return AccessFunctions.ConvertAccessQtyToPscrm(PBCast(MyBase.GetSourceColumnValue(ai_sourceRow, "inv_invoiceqty")), GetPBSourceValue(ai_sourceRow, "qtyfactor"), GetPBSourceValue(ai_sourceRow, "qtydecimals"))
            Case "qtydelivered"
                Return AccessFunctions.ConvertAccessQtyToPscrm(GetPBSourceValue(ai_sourceRow, "pop_detail_pod_qtydelvd"), GetPBSourceValue(ai_sourceRow, "qtyfactor"), GetPBSourceValue(ai_sourceRow, "qtydecimals"))
            Case "inv_extendeddesc"
                Return AccessFunctions.ConvertText(MyBase.GetSourceColumnValue(ai_sourceRow, "inv_extendeddesc"))
            Case Else
                Return MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
        End Select
    End Function
End Class
