' Imports purchase orders from the Access data with the delete and insert flags set, rows matched
' on customsort, both reports treated as pre-ordered and catalogue priority checks off. Start
' caches whether the company uses a consolidated warehouse, and GetSourceColumnValue relies on
' that flag when producing warehousecode. Quantity columns are rebuilt from the raw Access
' quantity, qtyfactor and qtydecimals.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration

Public Class PurchaseOrdersImportItem
    Inherits AccessImportItem

    Public Sub New(ByVal appObject As App, ao_connectionModule As Database.ConnectionModule)
        MyBase.New(appObject, ao_connectionModule)
        Me.PerformCataloguePriorityChecks = False
        Me.ImportProperties = ImportProperties.DELETE_DISABLED Or ImportProperties.INSERT_DISABLED
        Me.SetTargetPrimaryKeys("customsort")
    End Sub

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_dimensions_purchaseorder_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_dimensions_purchaseorder_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Purchase Orders"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New TransactionsFromToImportItemSettings(Me.AppObject, True)
    End Function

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

    ''' <summary>
    ''' Set only in Start, so GetSourceColumnValue sees False until a run has begun.
    ''' </summary>
    Dim _useConsolidatedWarehouse As Boolean

    ''' <summary>
    ''' The flag is read before MyBase.Start so it is set before any work the base Start does.
    ''' </summary>
    Public Overrides Sub Start()
        _useConsolidatedWarehouse = AccessFunctions.UseConsolidatedWarehouse(Me.AppObject, Me.OperatingCompany)
        MyBase.Start()
    End Sub

    Protected Overrides Function GetSourceColumnValue(ByVal ai_sourceRow As Integer, ByVal as_column As String) As String
        Select Case as_column
            Case "inv_orderqty"
                ' Order quantity inputs are read through this override, which hands those column
                ' names straight to the base.
                Return AccessFunctions.ConvertAccessQtyToPscrm(GetSourceColumnValue(ai_sourceRow, "pop_detail_pod_qtyord"), GetSourceColumnValue(ai_sourceRow, "qtyfactor"), GetSourceColumnValue(ai_sourceRow, "qtydecimals"))
            Case "inv_invoiceqty"
                ' Reads through MyBase because the column name matches this case label; going
                ' through the override would call itself forever.
                Return AccessFunctions.ConvertAccessQtyToPscrm(PBCast(MyBase.GetSourceColumnValue(ai_sourceRow, "inv_invoiceqty")), GetPBSourceValue(ai_sourceRow, "qtyfactor"), GetPBSourceValue(ai_sourceRow, "qtydecimals"))
            Case "qtydelivered"
                Return AccessFunctions.ConvertAccessQtyToPscrm(GetPBSourceValue(ai_sourceRow, "pop_detail_pod_qtydelvd"), GetPBSourceValue(ai_sourceRow, "qtyfactor"), GetPBSourceValue(ai_sourceRow, "qtydecimals"))
            Case "inv_extendeddesc"
                Return AccessFunctions.ConvertText(MyBase.GetSourceColumnValue(ai_sourceRow, "inv_extendeddesc"))
            ' With the consolidated flag, every row gets "TOTAL". Otherwise a value such as
            ' "<Multiple>" (compared in lower case) becomes an empty string, and any other code,
            ' e.g. "MAIN", passes through.
            Case "warehousecode"
                If _useConsolidatedWarehouse Then
                    Return "TOTAL"
                Else
                    Dim ls_warehouse As String = MyBase.GetSourceColumnValue(ai_sourceRow, "warehousecode")
                    If ls_warehouse.ToLower = "<multiple>" Then
                        Return ""
                    Else
                        Return ls_warehouse
                    End If
                End If
            Case Else
                Return MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
        End Select
    End Function

End Class
