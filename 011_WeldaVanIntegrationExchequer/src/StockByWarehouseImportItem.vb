' Imports stock quantities from Exchequer into WeldaVan stock-level rows keyed by stock code and
' warehouse. LoadSourceFromExchequer first calls LoadWarehouseList to fill the warehouse filter
' shared through io_warehouseList and ib_importAll. It then walks stock records in code order
' within the configured range. When Exchequer locations are disabled, each stock item yields one
' row under warehouse "---" using item-level quantities; otherwise each allowed location of the
' item yields its own row. Every quantity passes through StockConverter, and each row gets a
' customsort key built from the padded code and warehouse, which serves as the target primary key.
Option Strict On

Imports System.Runtime.InteropServices
Imports WeldaVan.DataWindow
Imports WeldaVan.Database
Imports WeldaVan.Import
Imports WeldaVan.Configuration

Public Class StockByWarehouseImportItem
    Inherits Exchequer.ExchequerImportItem

#Region " Constants "

    ''' <summary>
    ''' Passed to StockConverter as the section name it is given for logging.
    ''' </summary>
    Private Const LOG_SECTION As String = "stockbywarehouseimportitem"

#End Region

#Region " Members "

    ''' <summary>
    ''' Used as a set: only the keys matter and every value is an empty string. The default comparer
    ''' is case-sensitive, so location codes must match warehouse codes exactly in letter case.
    ''' </summary>
    Private io_warehouseList As Dictionary(Of String, String)
    ''' <summary>
    ''' True means no warehouse filter is applied and every location of every item is imported.
    ''' </summary>
    Private ib_importAll As Boolean

#End Region

#Region " Constructor "

    ''' <summary>
    ''' All import properties are enabled, and customsort is the key that pairs source and target
    ''' rows.
    ''' </summary>
    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)

        ' this reset works as import instance is reused.
        ImportProperties = Import.ImportProperties.All
        SetTargetPrimaryKeys(New String() {"customsort"})

    End Sub

#End Region

#Region " Properties "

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
    ''' Target updates are applied one row at a time.
    ''' </summary>
    Protected Overrides ReadOnly Property UpdateBlockSize() As Integer
        Get
            Return 1
        End Get
    End Property

#End Region

#Region " Functions "

#Region " Report Related "

    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
        Return New DataStore("d_accimp_exch_stockbywarehouse", GetLibraryLocation(), AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
        Return New DataStore("d_accimp_exch_stockbywarehouse", GetLibraryLocation(), AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Stock Levels"
    End Function

#End Region

#Region " Integration Item Configuration "

    Protected Overrides Function GetConnectionModule() As Database.ConnectionModule
        Return Database.ConnectionModule.Exchequer
    End Function

    ''' <summary>
    ''' These settings supply RangeType, From and IsValueInRange, which control where the stock walk
    ''' starts and stops.
    ''' </summary>
    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ExchFromToImportItemSettings(AppObject)
    End Function

    ''' <summary>
    ''' Casts the base settings to the type created above so the range members can be reached.
    ''' </summary>
    Public Function GetIntegrationItemSettings() As ExchFromToImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings(), ExchFromToImportItemSettings)
    End Function


#End Region

#Region " Loading Source From Exchequer "

    ''' <summary>
    ''' Both fields are reset on every call because the import instance is reused. Any exception,
    ''' including a duplicate warehouse code rejected by Add, switches the import to all locations
    ''' and leaves a partly filled dictionary.
    ''' </summary>
    Private Sub LoadWarehouseList()
        Try
            ib_importAll = False
            io_warehouseList = New Dictionary(Of String, String)
            Using crmlibs As New Configuration.Installation(AppObject)
                Using ds_warehouses As New DataWindow.DataStore("d_admin_warehouse", crmlibs.GetCrmLibraryList, AppObject)
                    ' Only warehouses of this operating company that have importstocklevels set
                    ' are allowed; quotes in the company code are doubled for the SQL literal.
                    ds_warehouses.AddSelectCriteria(String.Concat("opco = '", Replace(OperatingCompany, "'", "''"), "' AND importstocklevels = 1"))
                    ds_warehouses.Retrieve()

                    Dim li_rowcount As Integer = ds_warehouses.RowCount
                    ' DataStore rows are numbered from 1.
                    For il_index As Integer = 1 To li_rowcount
                        io_warehouseList.Add(ds_warehouses.GetItem(il_index, "warehousecode"), "")
                    Next
                End Using
            End Using
        Catch ex As Exception
            ib_importAll = True
        End Try
    End Sub

    ''' <summary>
    ''' Walks stock records in code order, from the first record or from the range start.
    ''' Returns the last inserted row number (0 if none), 1 on a stop request, and -1 when
    ''' Exchequer has no stock records. Reaching the first code past the range ends the walk. Other toolkit
    ''' errors are thrown.
    ''' </summary>
    Protected Overrides Function LoadSourceFromExchequer() As Long

        Dim ls_exchstockcode, ls_locationcode As String
        ' ll_quantityOption is never assigned, so every conversion receives 0 as its option.
        Dim ll_rowsprocessed, ll_maxquantitydecimals, ll_insertedRows, ll_quantityOption As Integer
        Dim ll_evremRet, ll_locationcode As Long
        Dim ld_qtyFree As Double
        Dim lb_useWarehouses As Boolean
        Dim ls_customsort As String
        ' Created anew for each stock item, so the duplicate check applies only within one item's
        ' location list.
        Dim ld_dupeCheck As Dictionary(Of String, String)

        Dim ls_converterLogString As String = ""

        Dim li_quantity As Long

        ' The filter must be built before the walk, because the location loop reads
        ' io_warehouseList and ib_importAll.
        LoadWarehouseList()

        Dim io_exchstock As Enterprise04.IStock = Nothing
        Dim io_exchstockLocation As Enterprise04.IStockLocation2 = Nothing
        ' The converter is created before the Try block and disposed in its Finally block.
        Dim io_StockConverter As New StockConverter(Me.ExchequerToolkit, LOG_SECTION, AppObject)


        Try

            io_exchstock = Me.ExchequerToolkit.Stock
            ' The setup is refreshed so ssUseLocations and ssQtyDecimals reflect the current
            ' Exchequer configuration.
            Me.ExchequerToolkit.SystemSetup.Refresh()

            lb_useWarehouses = Me.ExchequerToolkit.SystemSetup.ssUseLocations
            io_exchstock.Index = Enterprise04.TStockIndex.stIdxCode
            ' In Range mode the walk seeks the first code greater than or equal to From; in every
            ' other mode it starts at the first record.
            If GetIntegrationItemSettings.RangeType <> Import.RangeType.Range Then
                ll_evremRet = io_exchstock.GetFirst
            Else
                ll_evremRet = io_exchstock.GetGreaterThanOrEqual(io_exchstock.BuildCodeIndex(GetIntegrationItemSettings.From))
            End If

            SourceReport.Reset()
            ' A nonzero result is explained through LastErrorString in the Else branch.
            If ll_evremRet = 0 Then ' OK. An exchstocklevels was found
                Do While ll_evremRet = 0
                    If ScheduleItem IsNot Nothing AndAlso ScheduleItem.StopRequested Then
                        Return 1
                    End If

                    ls_exchstockcode = io_exchstock.stCode.Trim()
                    ' Because the walk follows code order, the first code outside the range ends
                    ' the whole loop rather than being skipped.
                    If Not GetIntegrationItemSettings.IsValueInRange(ls_exchstockcode) Then
                        Exit Do
                    End If

                    ' Group, description and discontinued records carry no stock figures of their
                    ' own here, so they produce no rows but are still counted.
                    If io_exchstock.stType <> Enterprise04.TStockType.stGroup And io_exchstock.stType <> Enterprise04.TStockType.stDescription And io_exchstock.stType <> Enterprise04.TStockType.stDiscontinued Then


                        ' Without locations, each item gets a single row under the
                        ' pseudo-warehouse "---", the same code WarehouseImportItem inserts as
                        ' "Total Stock".
                        If lb_useWarehouses = False Then
                            ll_insertedRows = InsertSourceRow()
                            If ll_insertedRows < 1 Then
                                Throw New ApplicationException("Error while inserting rows.")
                            End If

                            ll_maxquantitydecimals = Me.ExchequerToolkit.SystemSetup.ssQtyDecimals
                            SourceReport.SetItem(ll_insertedRows, "stockref", ls_exchstockcode)
                            ls_locationcode = "---"
                            SourceReport.SetItem(ll_insertedRows, "warehousecode", ls_locationcode)

                            io_StockConverter.Qty_ExchToWeldaVan(io_exchstock.stCode, CDec(io_exchstock.stQtyFree), li_quantity, ls_converterLogString, ll_maxquantitydecimals, ll_quantityOption)
                            ' Set quantity free to the table.
                            SourceReport.SetItem(ll_insertedRows, "freestock", CStr(li_quantity))

                            io_StockConverter.Qty_ExchToWeldaVan(io_exchstock.stCode, CDec(io_exchstock.stQtyOnOrder), li_quantity, ls_converterLogString, ll_maxquantitydecimals, ll_quantityOption)
                            ' Set quantity on order to the table.
                            SourceReport.SetItem(ll_insertedRows, "onorder", CStr(li_quantity))

                            io_StockConverter.Qty_ExchToWeldaVan(io_exchstock.stCode, CDec(io_exchstock.stQtyInStock), li_quantity, ls_converterLogString, ll_maxquantitydecimals, ll_quantityOption)
                            ' Set quantity in stock to the table.
                            SourceReport.SetItem(ll_insertedRows, "physicalstock", CStr(li_quantity))

                            io_StockConverter.Qty_ExchToWeldaVan(io_exchstock.stCode, CDec(io_exchstock.stQtyAllocated), li_quantity, ls_converterLogString, ll_maxquantitydecimals, ll_quantityOption)
                            ' Set quantity allocated to the table.
                            SourceReport.SetItem(ll_insertedRows, "salesorders", CStr(li_quantity))

                            SourceReport.SetItem(ll_insertedRows, "qtydecimals", CStr(ll_maxquantitydecimals))
                            'SetCustomSort
                            ls_customsort = Import.ImportItem.HashString(UCase(ls_exchstockcode.PadRight(40) & ls_locationcode.PadRight(20)))
                            SourceReport.SetItem(ll_insertedRows, "customsort", ls_customsort)
                            'End SetCustomSort
                        Else
                            ' Each stock item's location list is walked with GetFirst and GetNext,
                            ' where 0 again means a record was read.
                            io_exchstockLocation = CType(io_exchstock.stLocationList, Enterprise04.IStockLocation2)
                            ll_locationcode = io_exchstockLocation.GetFirst
                            ld_dupeCheck = New Dictionary(Of String, String)
                            Do While ll_locationcode = 0
                                ls_locationcode = io_exchstockLocation.slLocationCode.Trim
                                ' Locations outside the warehouse filter are skipped unless the
                                ' filter could not be loaded.
                                If ib_importAll OrElse io_warehouseList.ContainsKey(ls_locationcode) Then
                                    ' item with location - start
                                    If ld_dupeCheck.ContainsKey(ls_locationcode.ToUpper) Then
                                        OnError(New ApplicationException("The product '" & ls_exchstockcode & "' has the warehouse '" & ls_locationcode & "' multiple times which is an indication that the Exchequer data has become corrupt." & vbNewLine & vbNewLine &
                                                                         "Please contact Iris support to resolve this otherwise your stock figures may appear incorrect within the CRM."))
                                        ' The list must advance before Continue Do; otherwise the
                                        ' same location would be read again indefinitely.
                                        ll_locationcode = io_exchstockLocation.GetNext
                                        Continue Do
                                    End If
                                    ld_dupeCheck.Add(ls_locationcode.ToUpper, "")
                                    ll_insertedRows = InsertSourceRow()
                                    If ll_insertedRows < 1 Then
                                        Throw New ApplicationException("Error while inserting rows.")
                                    End If

                                    ll_maxquantitydecimals = Me.ExchequerToolkit.SystemSetup.ssQtyDecimals
                                    SourceReport.SetItem(ll_insertedRows, "stockref", ls_exchstockcode)
                                    SourceReport.SetItem(ll_insertedRows, "warehousecode", ls_locationcode)


                                    ' At location level, free stock is derived as in stock minus
                                    ' allocated, for example 10 - 3 = 7, whereas the item-level
                                    ' path uses stQtyFree directly.
                                    ld_qtyFree = io_exchstockLocation.slQtyInStock - io_exchstockLocation.slQtyAllocated
                                    io_StockConverter.Qty_ExchToWeldaVan(io_exchstock.stCode, CDec(ld_qtyFree), li_quantity, ls_converterLogString, ll_maxquantitydecimals, ll_quantityOption)
                                    ' Set quantity free to the table.
                                    SourceReport.SetItem(ll_insertedRows, "freestock", CStr(li_quantity))

                                    io_StockConverter.Qty_ExchToWeldaVan(io_exchstock.stCode, CDec(io_exchstockLocation.slQtyOnOrder), li_quantity, ls_converterLogString, ll_maxquantitydecimals, ll_quantityOption)
                                    ' Set quantity on order to the table.
                                    SourceReport.SetItem(ll_insertedRows, "onorder", CStr(li_quantity))

                                    io_StockConverter.Qty_ExchToWeldaVan(io_exchstock.stCode, CDec(io_exchstockLocation.slQtyInStock), li_quantity, ls_converterLogString, ll_maxquantitydecimals, ll_quantityOption)
                                    ' Set quantity in stock to the table.
                                    SourceReport.SetItem(ll_insertedRows, "physicalstock", CStr(li_quantity))

                                    io_StockConverter.Qty_ExchToWeldaVan(io_exchstock.stCode, CDec(io_exchstockLocation.slQtyAllocated), li_quantity, ls_converterLogString, ll_maxquantitydecimals, ll_quantityOption)
                                    ' Set quantity allocated to the table.
                                    SourceReport.SetItem(ll_insertedRows, "salesorders", CStr(li_quantity))

                                    SourceReport.SetItem(ll_insertedRows, "qtydecimals", CStr(ll_maxquantitydecimals))
                                    'SetCustomSort
                                    ls_customsort = Import.ImportItem.HashString(UCase(ls_exchstockcode.PadRight(40) & ls_locationcode.PadRight(20)))
                                    SourceReport.SetItem(ll_insertedRows, "customsort", ls_customsort)
                                    'End SetCustomSort
                                End If ' item with location - end
                                ll_locationcode = io_exchstockLocation.GetNext
                            Loop
                        End If
                    End If

                    ' The counter counts stock records read, including skipped types, not inserted
                    ' rows.
                    ll_rowsprocessed += 1
                    OnSourceRetrieved("Loading " & ll_rowsprocessed)
                    OnSourceRowRetrieved(ll_rowsprocessed)

                    ll_evremRet = io_exchstock.GetNext
                Loop
                OnSourceEndRetrieved(ll_rowsprocessed)
                SourceReport.ResetUpdateStatus()
                ' The filter is released only after a completed walk; the stop and error paths
                ' keep it until the next LoadWarehouseList call replaces it.
                io_warehouseList = Nothing
                Return ll_insertedRows
            Else 'no exchstocklevels were found
                Dim ls_errstr As String = Me.ExchequerToolkit.LastErrorString
                If LCase(ls_errstr).Contains("end of file reached") Then
                    OnMessage("No stock levels found in the Exchequer data.")
                Else
                    Throw New ApplicationException(ls_errstr)
                End If
                Return -1
            End If
        Finally
            ' Releases the stock COM reference, the location list reference still held, and the
            ' converter on every exit path, including a stop request or an exception.
            If io_exchstock IsNot Nothing Then
                Marshal.FinalReleaseComObject(io_exchstock)
                io_exchstock = Nothing
            End If
            If io_exchstockLocation IsNot Nothing Then
                Marshal.FinalReleaseComObject(io_exchstockLocation)
                io_exchstockLocation = Nothing
            End If
            If io_StockConverter IsNot Nothing Then
                io_StockConverter.Dispose()
                io_StockConverter = Nothing
            End If
            System.GC.Collect()
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Inserts a source row with sellprice and costprice set to "0", since stock levels carry no
    ''' prices, and returns the new row number for the caller to check.
    ''' </summary>
    Private Function InsertSourceRow() As Integer

        Dim returnValue As Integer
        returnValue = SourceReport.InsertRow()
        SourceReport.SetItem(returnValue, "sellprice", "0")
        SourceReport.SetItem(returnValue, "costprice", "0")
        Return returnValue
    End Function

#End Region

End Class
