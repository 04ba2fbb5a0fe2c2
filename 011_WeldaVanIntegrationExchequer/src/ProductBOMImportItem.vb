' Copies Exchequer bills of materials into the WeldaVan billofmaterials table, writing one row for
' each component of each non-group stock record. The source and target reports share one column
' list and a computed customsort key. The source is filled by walking the toolkit's stock records
' in code order, and the target is read through the target factory. The constructor asks the base
' import for source filters and a transaction. After the base import finishes, OnFinished flags
' every product that owns BOM rows as an assembly.
Imports Enterprise04
Imports WeldaVan.DataWindow
Imports WeldaVan.Database.ModuleBase
Imports System.Runtime.InteropServices
Imports Sybase.DataWindow

Public Class ProductBOMImportItem

    Inherits Integration.Exchequer.ExchequerImportItem
    ''' <summary>
    ''' Passed to both converters as the log section they write under.
    ''' </summary>
    Const LOG_SECTION = "productbomimportitem"

	Public Sub New( appObject As App )
        MyBase.New( appObject )
        PerformCataloguePriorityChecks = False
        ImportProperties = Import.ImportProperties.SourceFilters + Import.ImportProperties.UseTransaction
    End Sub

    Protected Overrides Function GetConnectionModule() As Database.ConnectionModule
        Return Database.ConnectionModule.WeldaVan
    End Function

    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
        Return GetSourceDataStoreFactory().GetUpdateableReport("billofmaterials", GetColumns(), Nothing, Nothing, "customsort")
    End Function

    Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
        Return GetTargetDataStoreFactory().GetUpdateableReport("billofmaterials", GetColumns(), Nothing, Nothing, "customsort")
    End Function

    ''' <summary>
    ''' The last entry holds two select items: wastage, and a customsort value hashed from opco,
    ''' prodref and componentprodref. Each BOM line therefore gets a key built from its three
    ''' identifying columns, and that name is also handed to both report factories.
    ''' </summary>
    Private Function GetColumns() As List(Of String)
        Return New String() _
                {"opco",
                 "prodref",
                 "componentprodref",
                 "componentquantity",
                 "obsolete",
                 "wastage, (hash(string(opco, prodref, componentprodref))) as customsort"}.ToList()
    End Function

    Public Overrides Function GetTitle() As String
        Return "Product BOM"
    End Function

    Protected Overrides Function LoadSourceFromExchequer() As Long

        Dim li_rowNo As Integer
        Dim li_costDecimals As Integer = ExchequerToolkit.SystemSetup.ssCostDecimals
        Dim li_rtn As Integer
        Dim ls_prevProdRef As String = ""
        Dim ls_prodRef As String
        Dim ls_error As String
        Dim li_rtnVal As Integer
        Dim li_count As Integer = 0
        Dim li_block As Integer = 0
        Dim mystock As IStock5 = Nothing
        Dim myBOM As IStockBOMList = Nothing
        Dim Component As IStockBOMComponent = Nothing
        Dim stockConverter As StockConverter = New StockConverter(ExchequerToolkit, LOG_SECTION, AppObject)
        Dim currencyConverter = New CurrencyConverter(ExchequerToolkit, Me, LOG_SECTION)

        Try
            ' System setup is refreshed once here and the converters' own automatic refresh is
            ' switched off, so the whole walk works from one snapshot of the setup values.
            ExchequerToolkit.SystemSetup.Refresh()

            stockConverter.AutoRefreshSystemSetup = False
            currencyConverter.AutoRefreshSystemSetup = False

            mystock = ExchequerToolkit.Stock
            mystock.Index = TStockIndex.stIdxCode ' index on stock code
            ' GetFirst returns 0 on success. Any other value means the stock file is empty or the
            ' read failed, and the Else branch below handles that.
            li_rtnVal = mystock.GetFirst

            SourceReport.Reset()

            If li_rtnVal = 0 Then
                ' continue until a fault is returned
                Do While li_rtnVal = 0
                    li_count = li_count + 1
                    ' A stop request returns EndProcess at once. The Finally block still releases
                    ' the COM objects and converters.
                    If ScheduleItem IsNot Nothing AndAlso ScheduleItem.StopRequested Then
                        Return WeldaVan.Import.LoopReturnCode.EndProcess
                    End If

                    ' A company COULD set up a serial and batch based product, but not upgrade the serial qty on
                    ' the stock record, meaning that if a transaction is posted that should use a serial number, it doesn't, the stock record
                    ' doesn't update the serial or batch numbers.  If the company then tries to change the product on an account, then the 
                    ' toolkit will tell them that the product is serial or batch based when you call GetNext, but will maintain the context
                    ' after the call to the toolkit.
                    ls_prodRef = mystock.stCode.Trim()
                    ' If the toolkit hands back the same code twice, the error is reported and the
                    ' cursor is moved on without adding rows, so the product's components are not
                    ' written a second time.
                    If ls_prevProdRef = ls_prodRef Then
                        OnError(New ApplicationException("The Exchequer toolkit has returned the same product when calling GetNext. Product Reference: " & ls_prevProdRef))
                        li_rtnVal = mystock.GetNext()
                        Continue Do
                    Else
                        ls_prevProdRef = ls_prodRef
                    End If

                    'Add any data needed for the source report here.
                    If mystock.stType <> TStockType.stTypeGroup Then
                        myBOM = mystock.stBillOfMaterials

                        ' Each component becomes one source row. A row number below 1 from
                        ' InsertRow aborts the whole load.
                        For li_rowNo = 1 To myBOM.blComponentCount
                            li_rtn = SourceReport.InsertRow()
                            If li_rtn < 1 Then
                                Throw New ApplicationException("Error while inserting rows.")
                            End If

                            Component = myBOM.blComponent(li_rowNo)

                            SourceReport.SetItem(li_rtn, "billofmaterials_prodref", mystock.stCode.Trim())
                            SourceReport.SetItem(li_rtn, "billofmaterials_componentprodref", Component.bmStockCode)
                            SourceReport.SetItem(li_rtn, "billofmaterials_componentquantity", CStr(Component.bmQuantityUsed))

                            ' next BOM record wil be found by toolkit from the get methods.
                            mystock.GetGreaterThanOrEqual(mystock.BuildCodeIndex(ls_prevProdRef))
                            myBOM = mystock.stBillOfMaterials
                        Next
                    End If

                    ' li_count is incremented at the top of the loop, so the remainder is 0 on the
                    ' 2000th, 4000th and later products, and a collection runs only then.
                    Math.DivRem(li_count, 2000, li_block)
                    If li_block = 0 Then
                        GC.Collect()
                    End If

                    ' go and get the next record
                    li_rtnVal = mystock.GetNext
                    OnSourceRowRetrieved(Me, New RowRetrievedEventArgs(SourceReport.RowCount))
                Loop
                OnSourceEndRetrieved(Me, New EndRetrieveEventArgs(SourceReport.RowCount))
                SourceReport.ResetUpdateStatus()
                ' Returns the row number of the last inserted component row, or 0 when no stock
                ' record had components.
                Return li_rtn
            Else
                ls_error = ExchequerToolkit.LastErrorString
                ' The text is lower-cased, so the match ignores case. An empty stock file is
                ' reported as a message rather than an error, and -1 is returned.
                If LCase(ls_error).Contains("end of file reached") Then
                    OnMessage("No products currently setup in the Exchequer data.")
                Else
                    Throw New ApplicationException(ls_error)
                End If
                Return -1
            End If

        Finally
            ' Runs whether the walk finished, was stopped or threw. It releases each COM wrapper
            ' that was obtained and disposes both converters.
            If mystock IsNot Nothing Then
                Marshal.FinalReleaseComObject(mystock)
                mystock = Nothing
            End If
            If myBOM IsNot Nothing Then
                Marshal.FinalReleaseComObject(myBOM)
                myBOM = Nothing
            End If
            If Component IsNot Nothing Then
                Marshal.FinalReleaseComObject(Component)
                Component = Nothing
            End If
            If stockConverter IsNot Nothing Then
                stockConverter.Dispose()
                stockConverter = Nothing
            End If
            If currencyConverter IsNot Nothing Then
                currencyConverter.Dispose()
                currencyConverter = Nothing
            End If
            GC.Collect()
        End Try
    End Function

    Protected Overrides Sub OnFinished(e As EventArgs)
        MyBase.OnFinished(e)

        ' Both placeholders take the operating company. Every proditem of that company whose code
        ' appears as a prodref in its billofmaterials rows gets isassembly = 1.
        Dim connectionManager = AppObject.GetConnectionFactory().GetConnectionManager()
        connectionManager.ExecuteNonQuery(
            "
UPDATE DBA.proditem SET isassembly = 1 WHERE opco_code = ? AND prodref IN(SELECT prodref FROM DBA.billofmaterials WHERE opco = ?)",
            OperatingCompany,
            OperatingCompany
        )

    End Sub

End Class
