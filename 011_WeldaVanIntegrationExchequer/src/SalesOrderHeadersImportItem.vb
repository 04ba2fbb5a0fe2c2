' Copies sales order headers out of Exchequer into a DataWindow source report and pairs them with
' the salesorder_header table for a merge import that can insert, update and delete.
' LoadSourceFromExchequer walks the toolkit's transaction file by our-reference index and fills
' one row per order reference that falls inside the configured range. Each row is stamped with a
' hashed sort key. GetNewTargetReport retrieves the same table, filtered by operating company and
' the optional range and ordered by that key. The key is the target primary key, so both sides
' must hash the same company and order number text for rows to pair.
Imports WeldaVan.Import
Imports Sybase.DataWindow
Imports Enterprise04

Public Class SalesOrderHeadersImportItem
    Inherits ExchequerImportItem

    Private Const LOG_SECTION As String = "salesordersimportitem"


    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)

        ' The flags are combined with a bitwise Or, so this item allows inserts, updates and
        ' deletes and also checks for deleted records.
        ImportProperties = ImportProperties.CheckForDeletedRecords Or ImportProperties.AllowInsert Or ImportProperties.AllowUpdate Or ImportProperties.AllowDelete

        ' Disable priority checks on the catalogue because the source and the target o the same
        ' and the data is mastered in Exchequer so no need to check the catalogue priority fields.
        PerformCataloguePriorityChecks = False

        ' Rows are matched on the computed customsort hash, not on the ordernumber column.
        SetTargetPrimaryKeys(New String() {"customsort"})
    End Sub

    Protected Overrides ReadOnly Property SourceRetrievalMethod As WeldaVan.Import.RetrievalMethod
        Get
            Return RetrievalMethod.Retrieve
        End Get
    End Property
    Protected Overrides ReadOnly Property TargetRetrievalMethod As WeldaVan.Import.RetrievalMethod
        Get
            Return RetrievalMethod.Retrieve
        End Get
    End Property
    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
        ' Source columns leave out opco (includeOpco False), and the rows are filled in code by
        ' LoadSourceFromExchequer.
        Return CType(Me.GetSourceDataStoreFactory(), WeldaVan.DataWindow.DataStoreFactory).GetUpdateableReport("salesorder_header", GetColumns(False))

    End Function

    ' Use a hash string to set a customsort so that you can do a streaming merge import.
    Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
        Get
            ' Returning True is only sound because GetNewTargetReport orders its retrieve by
            ' customsort asc.
            Return True
        End Get
    End Property

    Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
        Dim additionalArguments As New List(Of KeyValuePair(Of String, String))

        ' With userange 1, from_range SOR000100 and to_range SOR000200, only that company's orders
        ' in that span are kept; with userange 0 the OR makes the range test pass for every row of
        ' the company.
        Dim additionalFilterString As String =
            "opco = :opco AND ((ordernumber >= :from_range AND ordernumber <= :to_range) OR :userange <> 1)"

        Dim additionalFilter As New WeldaVan.Database.WhereClause(additionalFilterString)
        additionalArguments.Add(New KeyValuePair(Of String, String)("from_range", "string"))
        additionalArguments.Add(New KeyValuePair(Of String, String)("to_range", "string"))
        ' Each argument name is paired with its type, and the names must match the placeholders in
        ' the filter string.
        additionalArguments.Add(New KeyValuePair(Of String, String)("userange", "number"))

        ' The column list includes opco because the filter tests it, and the sort on customsort
        ' matches the TargetAlreadySorted claim.
        Return CType(Me.GetSourceDataStoreFactory(), WeldaVan.DataWindow.DataStoreFactory).GetUpdateableReport("salesorder_header", GetColumns(True), additionalFilter, additionalArguments, "customsort asc")
    End Function

    ' Use a hash string to set a customsort so that you can do a streaming merge import.
    Private Function GetColumns(ByVal includeOpco As Boolean) As List(Of String)

        ' The remaining updateable columns are kept in the table's order, and opco is dropped
        ' unless includeOpco is True.
        Dim columnArray As List(Of String) =
        CType(GetSourceDataStoreFactory(), WeldaVan.DataWindow.DataStoreFactory) _
        .GetUpdateableColumns("salesorder_header", True) _
        .Where(Function(c) c <> "quoteno" AndAlso c <> "divno" AndAlso c <> "salesperson" AndAlso c <> "accounts_salesperson" AndAlso c <> "importsource" AndAlso (c <> "opco" OrElse includeOpco)) _
        .ToList()

        ' The target computes the key in SQL from opco and ordernumber, mirroring
        ' HashString(UCase(OperatingCompany & ourRef)) on the source side.
        columnArray.Add("(hash(upper(string(opco, ordernumber)))) as customsort")

        Return columnArray
    End Function

    Public Overrides Function GetTitle() As String
        Return "Sales Order Headers"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New ExchFromToImportItemSettings(AppObject)
    End Function

    Public Function GetIntegrationItemSettings() As ExchFromToImportItemSettings
        ' DirectCast throws InvalidCastException if the base returns a settings object of another
        ' type.
        Return DirectCast(MyBase.GetIntegrationItemSettings(), ExchFromToImportItemSettings)
    End Function

    Protected Overrides Function GetConnectionModule() As WeldaVan.Database.ConnectionModule
        Return WeldaVan.Database.ConnectionModule.Sales
    End Function

    Private Function GetCurrencyCode(ByVal currCode As Int16) As String

        ' The transaction's currency number indexes the toolkit's currency table directly.
        Dim currSymbol As String = ExchequerToolkit.SystemSetup.ssCurrency( _
          currCode).scSymbol

        'Exchequer is the master file and if currSymbol is blank then set it to  sterling.
        If Trim(currSymbol) = "" OrElse Asc(currSymbol) = 156 Then
            Return Chr(163)
        Else
            Return currSymbol
        End If

    End Function


    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim rowCount As Integer

        Dim oFTrans As Enterprise04.ITransaction5 = Nothing
        Dim oLine As Enterprise04.ITransactionLine3 = Nothing

        Dim oConv As StockConverter = New StockConverter(ExchequerToolkit, LOG_SECTION, AppObject)
        Dim loadStatus As Integer
        Try
            ' The cast exposes the ITransaction5 members, such as BuildOurRefIndex, that are used
            ' below.
            oFTrans = DirectCast(ExchequerToolkit.Transaction, Enterprise04.ITransaction5)

            SourceReport.Reset()

            'Extract header records
            oFTrans.Index = Enterprise04.TTransactionIndex.thIdxOurRef

            'only check for headers (order type)

            loadStatus = oFTrans.GetGreaterThanOrEqual(oFTrans.BuildOurRefIndex("SOR"))

            ' The position is set by the GetGreaterThanOrEqual call on the first SOR reference,
            ' and status 0 means a record was read.
            While loadStatus = 0  'Loop through the Order file
                If Not ScheduleItem Is Nothing AndAlso ScheduleItem.StopRequested Then
                    ' An early return still runs the Finally block, so the COM objects are
                    ' released.
                    Return 1
                End If

                ' Records are read in our-reference order, so sales orders sit together, and the
                ' first record of another type ends the scan.
                If oFTrans.thDocType <> Enterprise04.TDocTypes.dtSOR Then
                    Exit While
                End If

                If GetIntegrationItemSettings.IsValueInRange(oFTrans.thOurRef.Trim()) = True Then

                    Dim binFileName As String = Trim(oFTrans.thOurRef)
                    ' binFileName is the trimmed our-reference, and it is written to both
                    ' accountsid and ordernumber.
                    Dim rowNumber As Integer = SourceReport.InsertRow()
                    Dim currCode As String = GetCurrencyCode(oFTrans.thCurrency)


                    SourceReport.SetItem(rowNumber, "salesorder_header_accountsid", binFileName)
                    SourceReport.SetItem(rowNumber, "salesorder_header_ordernumber", binFileName)
                    SourceReport.SetItem(rowNumber, "salesorder_header_orderdate", CDate(ExchequerToolkit.Functions.entFormatDate(ExchequerToolkit.Transaction.thTransDate, "yyyy-mm-dd")))
                    SourceReport.SetItem(rowNumber, "salesorder_header_sledgerid", Trim(oFTrans.thAcCode))
                    SourceReport.SetItem(rowNumber, "salesorder_header_customerref", oFTrans.thYourRef)
                    SourceReport.SetItem(rowNumber, "salesorder_header_currencycode", currCode)
                    SourceReport.SetItem(rowNumber, "salesorder_header_netvalue", oFTrans.thTotals(Enterprise04.TTransTotalsType.ttNetTotal))
                    ' Tax is derived as gross minus net: for a ttTotalVAT of 120 and a ttNetTotal
                    ' of 100, the tax is 20 and the gross is 120.
                    SourceReport.SetItem(rowNumber, "salesorder_header_taxvalue", oFTrans.thTotals(Enterprise04.TTransTotalsType.ttTotalVAT) - oFTrans.thTotals(Enterprise04.TTransTotalsType.ttNetTotal))
                    SourceReport.SetItem(rowNumber, "salesorder_header_grossvalue", oFTrans.thTotals(Enterprise04.TTransTotalsType.ttTotalVAT))
                    SourceReport.SetItem(rowNumber, "salesorder_header_basenetvalue", oFTrans.thTotals(Enterprise04.TTransTotalsType.ttBaseCoTotalNet))
                    SourceReport.SetItem(rowNumber, "salesorder_header_basetaxvalue", oFTrans.thTotals(Enterprise04.TTransTotalsType.ttBaseCoTotalVAT) - oFTrans.thTotals(Enterprise04.TTransTotalsType.ttBaseCoTotalNet))
                    SourceReport.SetItem(rowNumber, "salesorder_header_basegrossvalue", oFTrans.thTotals(Enterprise04.TTransTotalsType.ttBaseCoTotalVAT))
                    SourceReport.SetItem(rowNumber, "salesorder_header_platform", "Exchequer")
                    ' This must hash to the same value as the target's SQL customsort expression,
                    ' or the row will not match its target row.
                    SourceReport.SetItem(rowNumber, "customsort", ImportItem.HashString(UCase(OperatingCompany & binFileName)))

                End If

                ' force garbage collection to release unmanaged com objects
                System.GC.Collect()

                ' rowCount counts every sales order visited, including those skipped by the range
                ' check, so the progress events report records scanned rather than rows inserted.
                rowCount += 1

                OnSourceRetrieved("Loading " & rowCount)
                OnSourceRowRetrieved(rowCount)

                loadStatus = oFTrans.GetNext()
            End While

            ' This fires once after the loop has ended normally; a stop request returns before
            ' reaching it.
            OnSourceEndRetrieved(rowCount)

            'We need to reset the update flag of the source report, else subsequent calls to the report will be incorrect.
            SourceReport.ResetUpdateStatus()


        Finally
            ' The COM objects are released even if the scan throws, so the toolkit objects do not
            ' stay alive until finalisation.
            If (oFTrans IsNot Nothing) Then
                Runtime.InteropServices.Marshal.FinalReleaseComObject(oFTrans)
                oFTrans = Nothing
            End If
            If (oLine IsNot Nothing) Then
                Runtime.InteropServices.Marshal.FinalReleaseComObject(oLine)
                oLine = Nothing
            End If

            If oConv IsNot Nothing Then
                oConv.Dispose()
                oConv = Nothing
            End If

            ' force garbage collection to release unmanaged com objects
            System.GC.Collect()

        End Try

        Return 1
    End Function
End Class
