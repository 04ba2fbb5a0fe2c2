' Base class for imports that read Sage invoice documents line by line into the salestrans table.
' Subclasses choose the document type, whether the run is limited to posted documents, a suffix
' for invoice numbers and a value multiplier. They also supply the where clause that limits the
' target report. LoadSource walks every invoice header through SdoHelper, follows each matching
' header's link to its items and writes one source row per item. Both reports are built over the
' same updateable salestrans columns.
Imports WeldaVan.DataWindow
Imports WeldaVan.Database
Imports Sybase.DataWindow

Public MustInherit Class TransactionsImportItem
    Inherits SageImportItem

    Protected _postedOnly As Boolean
    Protected _docType As InvoiceHeader.DocType
    Protected _docPostfix As String 'Allow distinguishing between sales/credits using different accentuations (Applies in some weird cases like using Prestashop adaptor that does not use credit note ranges for Sage)
    ''' <summary>
    ''' Applied to the price and to every value column. An unset field stays 0, so a subclass must
    ''' assign it; for example, -1 turns a line value of 50 into -50.
    ''' </summary>
    Protected _valueMultiplier As Integer

    Private _dataStoreFactory As DataWindow.DataStoreFactory
    Public Sub New(ao_connectionModule As Database.ConnectionModule, app As WeldaVan.App)
        MyBase.New(ao_connectionModule, app)
        ' Created once per item, so both reports come from the same factory and App object.
        _dataStoreFactory = New DataWindow.DataStoreFactory(MyBase.AppObject)

        PerformCataloguePriorityChecks = False
        ImportProperties = Import.ImportProperties.AllowInsert Or Import.ImportProperties.AllowSourceOnlyInsert
    End Sub

    Protected MustOverride Function GetTargetReportWhereClause() As Database.WhereClause
    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Return _dataStoreFactory.GetUpdateableReport("salestrans")
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        ' Source and target share the salestrans layout; only the target is filtered, by the
        ' subclass where clause.
        Return _dataStoreFactory.GetUpdateableReport("salestrans", _dataStoreFactory.GetUpdateableColumns("salestrans", True), GetTargetReportWhereClause())
    End Function
    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New TransactionsFromToImportItemSettings(Me.AppObject)
    End Function

    Public Overrides Function LoadSource() As Long

        Dim lo_invoiceTable As InvoiceHeader
        Dim lo_invoiceItemTable As InvoiceItem
        Dim lase_invoice As Object
        Dim lase_detail As Object
        ' The helper is tied to the source connection's name and is disposed when the Using block
        ' ends.
        Using lo_sdoHelper As SdoHelper = New SdoHelper(GetSourceConnection(True).ConnectionName, Me.AppObject)


            Dim ll_detail As Long

            'Examine each invoice header
            Dim li_sourceCount As Integer
            li_sourceCount = 0
            lo_invoiceTable = New InvoiceHeader(lo_sdoHelper)
            Dim lb_ret As Boolean
            ' MoveFirst returns False when there are no headers, so an empty ledger skips the loop
            ' and reports a count of 0.
            lb_ret = lo_invoiceTable.MoveFirst


            ' The raw header record is kept so the loop can follow its Link and advance it
            ' directly, while lo_invoiceTable reads the fields of the current header.
            lase_invoice = lo_invoiceTable._invoiceRecord

            lo_invoiceItemTable = New InvoiceItem(lo_sdoHelper)
            lase_detail = lo_invoiceItemTable._invoiceItem
            lase_invoice.MoveFirst()
            Do While lb_ret
                ' = binds tighter than And, so a header qualifies only when its type equals
                ' _docType and _postedOnly is True. When _postedOnly is False, no rows are loaded.
                If lo_invoiceTable.DocumentType = Me._docType And Me._postedOnly Then
                    lase_detail = lase_invoice.Link

                    ' Pointing the wrapper at the linked items makes its properties, such as
                    ' StockCode and Price, read the current line of this header.
                    lo_invoiceItemTable._invoiceItem = lase_detail

                    lb_ret = lase_detail.MoveFirst
                    'Create a new row and populated it with invoice data
                    While lb_ret
                        ll_detail = SourceReport.InsertRow
                        SourceReport.SetItem(ll_detail, "salestrans_inv_document", lo_invoiceTable.GetSalesTransField("inv_document"))
                        SourceReport.SetItem(ll_detail, "salestrans_invoiceno", lo_invoiceTable.GetSalesTransField("invoiceno") & Me._docPostfix) 'Add the pre/postfix of the sales transaction
                        SourceReport.SetItem(ll_detail, "salestrans_inv_orderno", lo_invoiceTable.GetSalesTransField("inv_orderno"))
                        SourceReport.SetItem(ll_detail, "salestrans_prodref", lo_invoiceItemTable.StockCode)
                        SourceReport.SetItem(ll_detail, "salestrans_inv_line", lo_invoiceItemTable.ItemNumber)
                        SourceReport.SetItem(ll_detail, "salestrans_inv_productdesc", lo_invoiceItemTable.Description)
                        SourceReport.SetItem(ll_detail, "salestrans_inv_price", lo_invoiceItemTable.Price * _valueMultiplier)
                        SourceReport.SetItem(ll_detail, "salestrans_inv_orderqty", lo_invoiceItemTable.OrderQty)
                        ' The invoiced quantity and, further down, the delivered quantity are both
                        ' taken from the order quantity, so all three always match.
                        SourceReport.SetItem(ll_detail, "salestrans_inv_invoiceqty", lo_invoiceItemTable.OrderQty)
                        SourceReport.SetItem(ll_detail, "salestrans_inv_linevalue", lo_invoiceItemTable.LineValue * _valueMultiplier)
                        SourceReport.SetItem(ll_detail, "salestrans_inv_invoicedate", lo_invoiceTable.InvoiceDate)
                        SourceReport.SetItem(ll_detail, "salestrans_inv_account", lo_invoiceTable.AccountRef)
                        SourceReport.SetItem(ll_detail, "salestrans_inv_ledger", lo_invoiceTable.AccountRef)
                        'Additional fields loaded from InvoiceItem
                        SourceReport.SetItem(ll_detail, "salestrans_valuegross", lo_invoiceItemTable.ValueGross * _valueMultiplier)
                        SourceReport.SetItem(ll_detail, "salestrans_selldecimals", lo_invoiceItemTable.SellDecimals)
                        ' Currency decimals are fixed at 2 here, whatever the currency.
                        SourceReport.SetItem(ll_detail, "salestrans_currdecimals", 2)
                        'Additional Fields loaded from InvoiceHeader
                        SourceReport.SetItem(ll_detail, "salestrans_currcode", lo_invoiceTable.CurrencyCode)
                        SourceReport.SetItem(ll_detail, "salestrans_basevaluegross", lo_invoiceItemTable.BaseGrossValue * _valueMultiplier)
                        SourceReport.SetItem(ll_detail, "salestrans_basevalue", lo_invoiceItemTable.BaseValue * _valueMultiplier)
                        SourceReport.SetItem(ll_detail, "salestrans_qtytype", "D") 'only tracking delivery note qty
                        SourceReport.SetItem(ll_detail, "salestrans_qtydecimals", lo_invoiceItemTable.QtyDecimals)
                        SourceReport.SetItem(ll_detail, "salestrans_custref", lo_invoiceTable.CustomerRef)
                        SourceReport.SetItem(ll_detail, "salestrans_analysis1", lo_invoiceItemTable.NominalCode)
                        SourceReport.SetItem(ll_detail, "salestrans_shuser1", lo_invoiceTable.DeliveryAddress5)
                        SourceReport.SetItem(ll_detail, "salestrans_qtydelivered", lo_invoiceItemTable.OrderQty)
                        SourceReport.SetItem(ll_detail, "salestrans_analysis1", lo_invoiceItemTable.NominalCode)

                        li_sourceCount = li_sourceCount + 1
                        OnSourceRetrieved("Loading " & li_sourceCount & "...")
                        OnSourceRowRetrieved(li_sourceCount)

                        ' lb_ret is shared with the outer loop. It ends False after the last item,
                        ' and the header loop continues only because the next statement reassigns
                        ' it.
                        lb_ret = lase_detail.MoveNext()
                    End While
                End If
                lb_ret = lase_invoice.MoveNext()
            Loop

            OnSourceEndRetrieved(li_sourceCount)

            ' Nothing converts to 0 for a Long, so a completed load returns 0.
            Return Nothing
        End Using
    End Function
End Class
