' Builds the WeldaVan product list from Exchequer stock records and keeps proditem in line with
' it. LoadSourceFromExchequer first reads several per-company system options. It then walks the
' stock file in code order, starting at the settings' From code when a range is set, and fills one
' source row per product. StockConverter and CurrencyConverter turn prices, costs and quantities
' into WeldaVan values. Source and target rows are matched on customsort, a hash of the
' upper-cased product code. After the base import finishes, OnFinished makes sure every proditem
' row has a matching proditem_xtra row.
Imports WeldaVan.DataWindow
Imports WeldaVan.Database.ModuleBase
Imports Sybase.DataWindow
Imports System.Runtime.InteropServices
Imports Enterprise04

''' <summary>
''' Loads one proditem row per non-group Exchequer stock record. It converts prices, costs,
''' quantities and weights into WeldaVan's integer-plus-decimals form. Target products with no
''' matching source row are marked obsolete and are never deleted.
''' </summary>
Public Class ProductItemsImportItem

    Inherits Integration.Exchequer.ExchequerImportItem
    ''' <summary>
    ''' Friend so other types in the assembly can log under the same section. It is also passed to
    ''' both converters.
    ''' </summary>
    Friend Const LOG_SECTION = "exchproductimport"
    Private Const LOG_SECTION_VERBOSE = "exchproductimport_verbose"

    Public Sub New(appObject As App)

        MyBase.New(appObject)

        ' The flags are combined by adding their values: source filters, a target filter and a
        ' transaction.
        ImportProperties = Import.ImportProperties.SourceFilters + Import.ImportProperties.UseTransaction + Import.ImportProperties.TargetFilter
        ' Target rows are keyed on customsort. The source fills this column from the upper-cased
        ' product code, so codes that differ only in case produce the same key.
        SetTargetPrimaryKeys("customsort")

    End Sub

    ''' <summary>
    ''' Tells the base import that source rows arrive unsorted, while the target property below
    ''' declares the target report already in order.
    ''' </summary>
    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property
    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Updates are applied in blocks of one row.
    ''' </summary>
    Protected Overrides ReadOnly Property UpdateBlockSize() As Integer
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Source and target both use the d_accimp_exch_proditem DataWindow object, so their columns
    ''' line up one for one when rows are compared.
    ''' </summary>
    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore

        Return New DataWindow.DataStore("d_accimp_exch_proditem", GetLibraryLocation(), AppObject)

    End Function

    Public Overrides Function GetNewTargetReport() As DataWindow.DataStore

        Return New DataWindow.DataStore("d_accimp_exch_proditem", GetLibraryLocation(), AppObject)

    End Function

    Public Overrides Function GetTitle() As String

        Return "Product Items"

    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ExchFromToImportItemSettings(AppObject)
    End Function

    ''' <summary>
    ''' Casts the base settings to the From/To type. This works because
    ''' GetNewIntegrationItemSettings creates that type; any other settings object makes DirectCast
    ''' throw.
    ''' </summary>
    Public Shadows Function GetIntegrationItemSettings() As ExchFromToImportItemSettings
        Return DirectCast(MyBase.GetIntegrationItemSettings(), ExchFromToImportItemSettings)
    End Function

    Protected Overrides Function GetConnectionModule() As Database.ConnectionModule
        Return Database.ConnectionModule.WeldaVan
    End Function

    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim li_costDecimals As Integer
        Dim li_sellDecimals As Long
        Dim li_qtyDecimals As Integer
        Dim li_qtyMul As Integer
        Dim li_qty As Integer
        Dim li_rtn As Integer
        Dim ls_prevProdRef As String = ""
        Dim ls_prodRef As String
        Dim ls_error As String
        Dim li_rtnVal As Integer
        Dim ll_sell As Long
        Dim ll_cost As Long
        Dim ldec_cost As Decimal
        Dim ldec_sell As Decimal
        Dim ll_currency As Integer
        Dim li_count As Integer = 0
        Dim ls_pack As String = ""
        Dim ls_cost As String = ""
        Dim ls_purchasecurrency As String
        Dim lb_UseIntrastat As Boolean
        Dim lc_unitWeight As Decimal
        Dim li_unitWeightDecimals As Integer
        Dim mystock As IStock5 = Nothing
        Dim ll_defaultCatNum As Long
        Dim ls_defaultCatOpco As String
        Dim ls_unassignedCategoryAssign As String
        Dim lb_TrimExch_extDesc As Boolean
        Dim li_blockNo As Integer
        Dim ls_customSortHash As String
        Dim [ls_stock] = ""
        Dim li_priceCurrency As Integer
        
        Dim stockConverter = New StockConverter(ExchequerToolkit, LOG_SECTION, AppObject)
        Dim currencyConverter = New CurrencyConverter(ExchequerToolkit, Me, LOG_SECTION)

        Try
            ' ls_purchasecurrency briefly holds this option's text and is later reused for the
            ' currency code. A non-numeric value aborts the load. A value of 1 selects the stock
            ' cost price, and any other number selects the reorder price.
            ls_purchasecurrency = AppObject.GetPsSystem().GetSystemOption("Use Default Cost on Product Items", OperatingCompany)
            Dim useDefaultCostValue As Integer
            If IsNumeric(ls_purchasecurrency) Then
                useDefaultCostValue = CType(ls_purchasecurrency, Integer)
                AppObject.GetLogger().WriteLine("Use Default Cost on Product items:" & ls_purchasecurrency, LOG_SECTION)
            Else
                Throw New ApplicationException("Error reading from the options table.")
            End If


            ls_unassignedCategoryAssign = AppObject.GetPsSystem().GetSystemOption("unassigned product category code", OperatingCompany)
            AppObject.GetLogger().WriteLine("Unassigned Product Category Code: " & ls_unassignedCategoryAssign, LOG_SECTION)

            ' The band letter is upper-cased. An empty value falls back to A, A to H are accepted,
            ' and anything else throws before any stock is read.
            Dim useRRPPriceBand As String = AppObject.GetPsSystem().GetSystemOption("exchequer rrp price band", OperatingCompany).ToUpper()
            AppObject.GetLogger().WriteLine("Use RRP Price Band (Option): " & useRRPPriceBand, LOG_SECTION)
            Select Case useRRPPriceBand
                Case "", "A", "B", "C", "D", "E", "F", "G", "H"
                    If (useRRPPriceBand = "") Or IsNothing(useRRPPriceBand) Then
                        useRRPPriceBand = "A"
                        AppObject.GetLogger().WriteLine("RRP Band set to A as it was not valid in the system option", LOG_SECTION)
                    End If
                Case Else
                    Throw New ApplicationException("Invalid band specified for 'exchequer rrp price band' in the Options Table.  This should be between A and H.")
            End Select

            Dim TrimExchEntendedDesc As String = AppObject.GetPsSystem().GetSystemOption("trim exchequer entended descriptions", OperatingCompany)
            ' Only the exact text "1" turns trimming on. Any other value, including "true", keeps
            ' the multi-line memo.
            lb_TrimExch_extDesc = TrimExchEntendedDesc = "1"
            AppObject.GetLogger().WriteLine("Trim extended descriptions: " & lb_TrimExch_extDesc, LOG_SECTION)

            ' Setup is refreshed once and the converters' auto refresh is turned off. The decimals
            ' read below therefore stay the same for every product in the walk.
            ExchequerToolkit.SystemSetup.Refresh()
            stockConverter.AutoRefreshSystemSetup = False
            currencyConverter.AutoRefreshSystemSetup = False

            li_qtyDecimals = ExchequerToolkit.SystemSetup.ssQtyDecimals
            li_sellDecimals = ExchequerToolkit.SystemSetup.ssSalesDecimals
            li_costDecimals = ExchequerToolkit.SystemSetup.ssCostDecimals
            AppObject.GetLogger().WriteLine("Qty Decimals: " & li_qtyDecimals, LOG_SECTION)
            AppObject.GetLogger().WriteLine("Sell Decimals: " & CStr(li_sellDecimals), LOG_SECTION)
            AppObject.GetLogger().WriteLine("Cost Decimals: " & CStr(li_costDecimals), LOG_SECTION)

            lb_UseIntrastat = ExchequerToolkit.SystemSetup.ssUseIntrastat
            AppObject.GetLogger().WriteLine("Use Intrastat: " & CStr(lb_UseIntrastat), LOG_SECTION)

            li_rtn = 0
            mystock = ExchequerToolkit.Stock
            mystock.Index = TStockIndex.stIdxCode ' index on stock code
            ' With a range, reading starts at the first code at or after the From value. Otherwise
            ' it starts at the first stock record.
            If GetIntegrationItemSettings().RangeType = Import.RangeType.Range Then
                Dim ls_start As String = mystock.BuildCodeIndex(GetIntegrationItemSettings().From)
                li_rtnVal = mystock.GetGreaterThanOrEqual(ls_start)
                AppObject.GetLogger().WriteLine("Do not use range, mystock.GetGreaterThanOrEqual(" & ls_start & ")", LOG_SECTION)
            Else
                AppObject.GetLogger().WriteLine("Do not use range, mystock.GetFirst()", LOG_SECTION)
                li_rtnVal = mystock.GetFirst
            End If

            SourceReport.Reset()

            If li_rtnVal = 0 Then
                ' continue until a fault is returned
                Do While li_rtnVal = 0

                    If ScheduleItem IsNot Nothing AndAlso ScheduleItem.StopRequested Then
                        Return WeldaVan.Import.LoopReturnCode.EndProcess
                    End If

                    ls_prodRef = mystock.stCode.Trim()
                    AppObject.GetLogger().WriteLine("Processing Product: " & ls_prodRef, LOG_SECTION)
                    ' A company COULD set up a serial and batch based product, but not upgrade the serial qty on
                    ' the stock record, meaning that if a transaction is posted that should use a serial number, it doesn't, the stock record
                    ' doesn't update the serial or batch numbers.  If the company then tries to change the product on an account, then the 
                    ' toolkit will tell them that the product is serial or batch based when you call GetNext, but will maintain the context
                    ' after the call to the toolkit.
                    If ls_prevProdRef = ls_prodRef Then
                        OnError(New ApplicationException("The Exchequer toolkit has returned the same product when calling GetNext. Product Reference: " & ls_prevProdRef))
                        li_rtnVal = mystock.GetNext()
                        Continue Do
                    Else
                        ls_prevProdRef = ls_prodRef
                    End If

                    'Add any data needed for the source report here.
                    If Not GetIntegrationItemSettings().IsValueInRange(ls_prevProdRef) Then
                        Exit Do
                    End If

                    ' Group records get no proditem row, but they still count toward li_count and
                    ' raise progress events.
                    If mystock.stType <> TStockType.stTypeGroup Then
                        li_rtn = SourceReport.InsertRow()
                        li_qtyDecimals = ExchequerToolkit.SystemSetup.ssQtyDecimals
                        If li_rtn < 1 Then
                            Throw New ApplicationException("Error while inserting rows.")
                        End If

                        SourceReport.SetItem(li_rtn, "prodref", ls_prevProdRef)
                        ' Upper-casing before hashing makes the key ignore case. For example,
                        ' "ab1" and "AB1" give the same customsort.
                        ls_customSortHash = WeldaVan.Import.ImportItem.HashString(UCase(ls_prevProdRef))
                        SourceReport.SetItem(li_rtn, "customsort", ls_customSortHash)
                        ls_stock = mystock.stAltCode
                        SourceReport.SetItem(li_rtn, "altref1", ls_stock)
                        ls_stock = mystock.stDesc(1)
                        ' A blank first description line falls back to the product code, so
                        ' proddesc is never empty.
                        If ls_stock Is Nothing Or Trim(ls_stock) = "" Then
                            ls_stock = ls_prevProdRef
                        End If
                        SourceReport.SetItem(li_rtn, "proddesc", ls_stock)

                        ' A stock record with no parent code is put in the unassigned category. If
                        ' that option is blank, the name "UNASSIGNED CATEGORY" is used.
                        ls_stock = mystock.stParentCode
                        If ls_stock Is Nothing OrElse Trim(ls_stock) = "" Then
                            If ls_unassignedCategoryAssign Is Nothing OrElse Trim(ls_unassignedCategoryAssign) = "" Then
                                ls_unassignedCategoryAssign = "UNASSIGNED CATEGORY"
                            End If
                            ' ll_defaultCatNum caches the lookup. Once a retrieve finds the
                            ' category (count 1 or more), later products skip the query. If the
                            ' category had to be created, the count stays below 1, so the next
                            ' product without a parent repeats the lookup.
                            If ll_defaultCatNum < 1 Then
                                ls_defaultCatOpco = OperatingCompany
                                Using productCat = New XmlApi.ProductCatgList()
                                    ' Single quotes are doubled in both values so the literal text
                                    ' stays inside the SQL string.
                                    productCat.AddSelectCriteriaSql("prodcatg.prodcateg = '" & Replace(ls_unassignedCategoryAssign, "'", "''") & "' and prodcatg.opco_code = '" & Replace(ls_defaultCatOpco, "'", "''") & "'")
                                    ll_defaultCatNum = productCat.Retrieve()
                                    ' If the stock category doesn't exist in the table, then add it
                                    If ll_defaultCatNum < 1 Then
                                        Dim defaultProductCategory As XmlApi.ProductCatg
                                        defaultProductCategory = New XmlApi.ProductCatg()
                                        defaultProductCategory.NewRecord()
                                        defaultProductCategory.SetItem(1, "prodcatg_prodcateg", ls_unassignedCategoryAssign)
                                        defaultProductCategory.SetItem(1, "prodcatg_categdesc", "Unassigned Category")
                                        defaultProductCategory.SetItem(1, "prodcatg_opco_code", ls_defaultCatOpco)
                                        defaultProductCategory.SetItem(1, "prodcatg_sequence", 0)
                                        defaultProductCategory.SetItem(1, "prodcatg_obsolete", 0)
                                        ' The new category is created with sequence 0, not
                                        ' obsolete, catalogue code 0, and the company's default
                                        ' web catalogue taken from the options table.
                                        Dim ls_defaultWebCat = AppObject.GetPsSystem().GetSystemOption("default web catalogue", OperatingCompany)
                                        defaultProductCategory.SetItem(1, "prodcatg_webcatalog", ls_defaultWebCat)
                                        defaultProductCategory.SetItem(1, "prodcatg_cataloguecode", 0)
                                        defaultProductCategory.Save(True)
                                    End If
                                End Using
                            End If
                            ls_stock = ls_unassignedCategoryAssign
                        End If

                        SourceReport.SetItem(li_rtn, "prodcateg", ls_stock)
                        SourceReport.SetItem(li_rtn, "discmat", mystock.stCode)
                        SourceReport.SetItem(li_rtn, "allowoveralldiscount", 1)
                        ls_stock = mystock.stUnitOfSale
                        SourceReport.SetItem(li_rtn, "unitdescription", ls_stock)

                        ls_stock = mystock.stLocation
                        If Not String.IsNullOrWhiteSpace(ls_stock) Then
                            SourceReport.SetItem(li_rtn, "defaultwarehouse", ls_stock)
                        Else
                            ' A blank stock location is stored as the marker *NOTSET* rather than
                            ' left empty.
                            SourceReport.SetItem(li_rtn, "defaultwarehouse", "*NOTSET*")
                        End If

                        ls_stock = mystock.stBinLocation
                        SourceReport.SetItem(li_rtn, "binlocation", Trim(ls_stock))
                        ls_stock = mystock.stCostCentre
                        SourceReport.SetItem(li_rtn, "costcentre", Trim(ls_stock))
                        ls_stock = mystock.stDepartment
                        SourceReport.SetItem(li_rtn, "department", Trim(ls_stock))

                        ' Chooses which price feeds prodcost. Option value 1 uses the cost price
                        ' and its currency. Any other value uses the reorder price and reorder
                        ' currency.
                        If Not useDefaultCostValue = 1 Then
                            ldec_cost = New Decimal(mystock.stReorder.stReorderPrice)
                            li_priceCurrency = mystock.stReorder.stReorderCur
                        Else
                            ldec_cost = New Decimal(mystock.stCostPrice)
                            li_priceCurrency = mystock.stCostPriceCur
                        End If

                        ' The selling price comes from the configured RRP band, A by default,
                        ' along with that band's currency.
                        ldec_sell = New Decimal(mystock.stSalesBands(useRRPPriceBand).stPrice)
                        ll_currency = mystock.stSalesBands(useRRPPriceBand).stCurrency

                        ' Both amounts are converted at Exchequer's current rate into currency
                        ' number 0 before the unit conversions below.
                        ldec_sell = currencyConverter.ConvertCurrency_UseExchCurrentRate(ldec_sell, ll_currency, 0)
                        ldec_cost = currencyConverter.ConvertCurrency_UseExchCurrentRate(ldec_cost, li_priceCurrency, 0)

                        ' Price_ExchToWeldaVan yields the integer sell value and pack text.
                        ' Cost_ExchToWeldaVan yields the integer cost scaled by li_costDecimals.
                        stockConverter.Price_ExchToWeldaVan(ls_prevProdRef, ldec_sell, ll_sell, ls_pack)
                        stockConverter.Cost_ExchToWeldaVan(ls_prevProdRef, ldec_cost, ll_cost, li_costDecimals, ls_cost)
                        SourceReport.SetItem(li_rtn, "prodsell", CStr(ll_sell))
                        SourceReport.SetItem(li_rtn, "prodcost", CStr(ll_cost))
                        SourceReport.SetItem(li_rtn, "pack", ls_pack)
                        SourceReport.SetItem(li_rtn, "selldecimals", CStr(li_sellDecimals))
                        SourceReport.SetItem(li_rtn, "costdecimals", CStr(li_costDecimals))

                        Dim lList_extDesc As New List(Of String)
                        lList_extDesc.Add(mystock.stDesc(2))
                        lList_extDesc.Add(mystock.stDesc(3))
                        lList_extDesc.Add(mystock.stDesc(4))
                        lList_extDesc.Add(mystock.stDesc(5))
                        lList_extDesc.Add(mystock.stDesc(6))
                        ' For lines "Red", "", " large", "", "", trimming gives "Red large".
                        ' Without trimming, the lines are joined with CR LF, blanks included, and
                        ' the final Trim only strips the trailing breaks.
                        If lb_TrimExch_extDesc = True Then
                            lList_extDesc.RemoveAll(Function(str) String.IsNullOrWhiteSpace(str))
                            ls_stock = String.Join(" ", lList_extDesc.Select(Function(str) Trim(str)))
                        Else
                            ls_stock = String.Join(Chr(13) & Chr(10), lList_extDesc)
                        End If


                        SourceReport.SetItem(li_rtn, "vatcode", Trim(mystock.stVATCode))
                        SourceReport.SetItem(li_rtn, "memo", ls_stock.Trim())
                        ls_stock = mystock.stBarCode
                        SourceReport.SetItem(li_rtn, "barcode", ls_stock)
                        Dim ls_qtyType As String = ""
                        ' A quantity of 1 is converted only to learn the product's quantity type,
                        ' multiplier and decimals.
                        stockConverter.Qty_ExchToWeldaVan(ls_prevProdRef, 1, li_qty, ls_qtyType, li_qtyDecimals, li_qtyMul)
                        SourceReport.SetItem(li_rtn, "qtytype", ls_qtyType)
                        SourceReport.SetItem(li_rtn, "qtyfactor", CStr(li_qtyMul))
                        SourceReport.SetItem(li_rtn, "qtydecimal", CStr(li_qtyDecimals))

                        ' Splitting is allowed when quantities carry decimals or the multiplier
                        ' exceeds 1. Decimals 0 with multiplier 1 gives 0, and decimals 2 gives 1.
                        If li_qtyDecimals > 0 Or li_qtyMul > 1 Then
                            SourceReport.SetItem(li_rtn, "allowsplit", 1)
                        Else
                            SourceReport.SetItem(li_rtn, "allowsplit", 0)
                        End If

                        ' Description-type stock is stored as not stocked, and discontinued stock
                        ' as obsolete. All other types are stocked and active.
                        If mystock.stType = TStockType.stTypeDescription Then
                            SourceReport.SetItem(li_rtn, "stocked", 0)
                        Else
                            SourceReport.SetItem(li_rtn, "stocked", 1)
                        End If

                        If mystock.stType = TStockType.stTypeDiscontinued Then
                            SourceReport.SetItem(li_rtn, "obsolete", 1)
                        Else
                            SourceReport.SetItem(li_rtn, "obsolete", 0)
                        End If

                        ' The cost is read again without currency conversion, so purchasecost
                        ' stays in the price's own currency. purchasecurrency records that
                        ' currency, unlike prodcost, which was converted to currency 0.
                        If Not useDefaultCostValue = 1 Then
                            ldec_cost = New Decimal(mystock.stReorder.stReorderPrice)
                            li_priceCurrency = mystock.stReorder.stReorderCur
                        Else
                            ldec_cost = New Decimal(mystock.stCostPrice)
                            li_priceCurrency = mystock.stCostPriceCur
                        End If

                        ' Currency numbers of 1 or below store an empty purchase currency. Higher
                        ' numbers are mapped to a WeldaVan currency code.
                        If li_priceCurrency <= 1 Then
                            ls_purchasecurrency = ""
                        Else
                            ls_purchasecurrency = currencyConverter.Exch_currencyNo_to_ps_currencyCode(li_priceCurrency)
                        End If

                        SourceReport.SetItem(li_rtn, "purchasecurrency", ls_purchasecurrency)

                        stockConverter.Cost_ExchToWeldaVan(ls_prevProdRef, ldec_cost, ll_cost, li_costDecimals, ls_cost)

                        SourceReport.SetItem(li_rtn, "purchasecost", CStr(ll_cost))
                        SourceReport.SetItem(li_rtn, "purchasecostdecimals", CStr(li_costDecimals))

                        ' With Intrastat on, the weight is stored as an integer with two decimals
                        ' in kg. For example, 1.25 becomes 125 with unitweightdecimals 2. With it
                        ' off, all three weight columns are zeroed or blank.
                        If lb_UseIntrastat = True Then
                            li_unitWeightDecimals = 2
                            lc_unitWeight = CType(mystock.stIntrastat.stSSDSalesUnitWeight, Decimal)
                            SourceReport.SetItem(li_rtn, "unitweight", lc_unitWeight * (10 ^ (li_unitWeightDecimals)))
                            SourceReport.SetItem(li_rtn, "unitweightdecimals", li_unitWeightDecimals)
                            SourceReport.SetItem(li_rtn, "unitweightdesc", "kg")
                        Else
                            SourceReport.SetItem(li_rtn, "unitweight", 0)
                            SourceReport.SetItem(li_rtn, "unitweightdecimals", 0)
                            SourceReport.SetItem(li_rtn, "unitweightdesc", "")
                        End If

                    End If

                    OnSourceRetrieved("Loading Product: " & ls_prevProdRef & " - " & CStr(li_count))
                    ' li_count is only incremented after this check, so a collection runs on the
                    ' first product and then every 2000 products after it.
                    Math.DivRem(li_count, 2000, li_blockNo)
                    If li_blockNo = 0 Then
                        GC.Collect()
                    End If
                    ' Duplicate codes skipped earlier never reach this line, so they are not
                    ' counted.
                    li_count += 1

                    ' go and get the next record
                    li_rtnVal = mystock.GetNext
                    OnSourceRowRetrieved(Me, New RowRetrievedEventArgs(SourceReport.RowCount))
                Loop
                AppObject.GetLogger().WriteLine("Finished looping because GetNext = " & li_rtnVal, LOG_SECTION)
                ' The end event receives the number of products visited, which includes groups,
                ' not the number of rows in the source report.
                OnSourceEndRetrieved(Me, New EndRetrieveEventArgs(li_count))
                SourceReport.ResetUpdateStatus()
                ' Returns the row number of the last inserted row, or 0 if only group records were
                ' found.
                Return li_rtn
            Else
                ls_error = ExchequerToolkit.LastErrorString
                If LCase(ls_error).Contains("end of file reached") Then
                    OnMessage("No products currently setup in the Exchequer data.")
                Else
                    Throw New ApplicationException(ls_error)
                End If
                Return -1
            End If
        Finally
            ' Runs on every exit path, including a stop request or an exception. It disposes both
            ' converters and releases the stock COM object.
            If stockConverter IsNot Nothing Then
                stockConverter.Dispose()
                stockConverter = Nothing
            End If
            If currencyConverter IsNot Nothing Then
                currencyConverter.Dispose()
                currencyConverter = Nothing
            End If

            If mystock IsNot Nothing Then
                Marshal.FinalReleaseComObject(mystock)
            End If

            GC.Collect()
        End Try

    End Function

    ''' <summary>
    ''' Always returns False, so a target product with no source match is never deleted. It is only
    ''' flagged obsolete, after the base class has also allowed the deletion.
    ''' </summary>
    Protected Overrides Function CanDeleteRow(ai_targetRow As Integer) As Boolean
        If Not MyBase.CanDeleteRow(ai_targetRow) Then
            Return False
        End If

        Dim ls_prodref As String

        ' The value is compared as text. A row already marked obsolete skips the update, so no
        ' repeat write is made.
        If TargetReport.GetItem(ai_targetRow, "obsolete") <> "1" Then
            ' The product is no longer active on Exchequer so set a flag in WeldaVan so the products aren't offered for sale
            ls_prodref = CStr(TargetReport.GetItem(ai_targetRow, "prodref"))
            Dim obsoleteSql = "update dba.proditem set obsolete = 1 where opco_code = ? and prodref = ?"
            AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(obsoleteSql, New Object() {OperatingCompany, ls_prodref})
        End If
        Return False
    End Function

    Protected Overrides Sub OnFinished(e As EventArgs)

        MyBase.OnFinished(e)

	    ' Inserts an opco_code and prodref pair for every proditem row, across all companies, into
	    ' proditem_xtra. WITH AUTO NAME matches the columns by name, and ON EXISTING SKIP leaves
	    ' rows that already exist untouched. The value ExecuteNonQuery returns is reported as the
	    ' processed count.
	    Dim iCount As Integer = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("BEGIN INSERT INTO dba.proditem_xtra ON EXISTING SKIP WITH AUTO NAME SELECT opco_code, prodref FROM dba.proditem; COMMIT; END;")
        OnMessage(String.Format("Processed: {0} rows in {1}.", iCount.ToString, "proditem_xtra"))

    End Sub

End Class
