' Product import: Sage products are compared with stored product items keyed on a hash of the
' product reference. Four built-in products are added on the final pass, the stored cost is
' derived from a system option, and removed products are flagged obsolete instead of deleted.
' ProcessSourceReportIntoBatches fills the customsort column that the constructor declares as the
' target key, so the two must change together. After the run, every product gets a matching row in
' proditem_xtra.
Imports WeldaVan.Core
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import


Public Class ProductItemsImportItem
    Inherits SageImportItem
    ''' <summary>
    ''' True only while ProcessSourceReportIntoBatches inserts the built-in products.
    ''' SourceRetrievalMethod reads it to report AddedFrom during that span, and it is reset before
    ''' the hashing and the base call.
    ''' </summary>
    Private _addingSpecialProducts As Boolean = False
    Private _integrationExtension As IntegrationExtension
    ''' <summary>
    ''' Caches the cost price system option for the operating company. GetCostPriceSystemOption
    ''' decides when it is read again.
    ''' </summary>
    Private _costPriceSystemOption As String
    Public Sub New(ao_connectionModule As ConnectionModule, app As App, integrationExtension As IntegrationExtension)
        MyBase.New(ao_connectionModule, app)
        _integrationExtension = integrationExtension
        ' Target rows are matched on customsort, the hash of prodref written into each source row
        ' before batching, not on prodref itself.
        MyBase.SetTargetPrimaryKeys({"customsort"})
    End Sub
    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_sage_proditem_source", GetLibraryLocation(), GetSourceAppObject())
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_sage_proditem_target", GetLibraryLocation(), GetTargetAppObject())
    End Function
    Public Overrides Function GetTitle() As String
        Return "Products"
    End Function
    Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Returns AddedFrom only while the built-in products are being appended; otherwise the base
    ''' value is used.
    ''' </summary>
    Protected Overrides ReadOnly Property SourceRetrievalMethod As WeldaVan.Import.RetrievalMethod
        Get
            If _addingSpecialProducts Then
                Return RetrievalMethod.AddedFrom
            End If
            Return MyBase.SourceRetrievalMethod
        End Get
    End Property
    ''' <summary>
    ''' On the final pass (ab_end), the built-in products are appended to the source first. Then
    ''' every source row, old and new, gets customsort = HashString(prodref) before the base class
    ''' splits the report into batches.
    ''' </summary>
    Protected Overrides Sub ProcessSourceReportIntoBatches(ab_end As Boolean, ab_sorted As Boolean)
        Dim ls_stringHash As String
        Dim li_newRow As Integer
        If ab_end Then
            'This is a special ending. Add the special products if they are in range
            _addingSpecialProducts = True
            ' Each built-in product is added only if its code falls within the from/to range in
            ' the settings. S1 is non-stocked with VAT code T1, category 1 and all prices and cdp
            ' "0", so its prodcost works out to 0 times 0 = 0.
            If GetIntegrationItemSettings.IsValueInRange("S1") Then
                li_newRow = SourceReport.InsertRow()
                SourceReport.SetItem(li_newRow, "prodref", "S1")
                SourceReport.SetItem(li_newRow, "proddesc", "Non-Stocked (Taxable)")
                SourceReport.SetItem(li_newRow, "prodcateg", "1")
                SourceReport.SetItem(li_newRow, "stock_is_stocked", "0")
                SourceReport.SetItem(li_newRow, "obsolete", "0")
                SourceReport.SetItem(li_newRow, "qtytype", "D")
                SourceReport.SetItem(li_newRow, "qtydecimal", "0")
                SourceReport.SetItem(li_newRow, "qtydecimals", "0")
                SourceReport.SetItem(li_newRow, "qtyfactor", "0")
                SourceReport.SetItem(li_newRow, "allowsplit", "0")
                SourceReport.SetItem(li_newRow, "selldecimals", "0")
                SourceReport.SetItem(li_newRow, "allowlinediscount", "1")
                SourceReport.SetItem(li_newRow, "costdecimals", "0")
                SourceReport.SetItem(li_newRow, "allowsettlementdiscount", "1")
                SourceReport.SetItem(li_newRow, "allowoveralldiscount", "0")
                SourceReport.SetItem(li_newRow, "vatcode", "T1")
                SourceReport.SetItem(li_newRow, "prodsell", "0")
                SourceReport.SetItem(li_newRow, "average_cost_price", "0")
                SourceReport.SetItem(li_newRow, "last_disc_purchase_price", "0")
                SourceReport.SetItem(li_newRow, "stock_last_purchase_price", "0")
                SourceReport.SetItem(li_newRow, "cdp", "0")
            End If
            ' S2 carries the same values as S1 apart from its description and VAT code T0.
            If GetIntegrationItemSettings.IsValueInRange("S2") Then
                li_newRow = SourceReport.InsertRow()
                SourceReport.SetItem(li_newRow, "prodref", "S2")
                SourceReport.SetItem(li_newRow, "proddesc", "Non-Stocked (Zero Rated)")
                SourceReport.SetItem(li_newRow, "prodcateg", "1")
                SourceReport.SetItem(li_newRow, "stock_is_stocked", "0")
                SourceReport.SetItem(li_newRow, "obsolete", "0")
                SourceReport.SetItem(li_newRow, "qtytype", "D")
                SourceReport.SetItem(li_newRow, "qtydecimal", "0")
                SourceReport.SetItem(li_newRow, "qtydecimals", "0")
                SourceReport.SetItem(li_newRow, "qtyfactor", "0")
                SourceReport.SetItem(li_newRow, "allowsplit", "0")
                SourceReport.SetItem(li_newRow, "selldecimals", "0")
                SourceReport.SetItem(li_newRow, "allowlinediscount", "1")
                SourceReport.SetItem(li_newRow, "costdecimals", "0")
                SourceReport.SetItem(li_newRow, "allowsettlementdiscount", "1")
                SourceReport.SetItem(li_newRow, "allowoveralldiscount", "0")
                SourceReport.SetItem(li_newRow, "vatcode", "T0")
                SourceReport.SetItem(li_newRow, "prodsell", "0")
                SourceReport.SetItem(li_newRow, "average_cost_price", "0")
                SourceReport.SetItem(li_newRow, "last_disc_purchase_price", "0")
                SourceReport.SetItem(li_newRow, "stock_last_purchase_price", "0")
                SourceReport.SetItem(li_newRow, "cdp", "0")
            End If
            ' S3 differs from S1 in being marked obsolete and allowing two quantity decimals.
            If GetIntegrationItemSettings.IsValueInRange("S3") Then
                li_newRow = SourceReport.InsertRow()
                SourceReport.SetItem(li_newRow, "prodref", "S3")
                SourceReport.SetItem(li_newRow, "proddesc", "Service Item")
                SourceReport.SetItem(li_newRow, "prodcateg", "1")
                SourceReport.SetItem(li_newRow, "stock_is_stocked", "0")
                SourceReport.SetItem(li_newRow, "obsolete", "1")
                SourceReport.SetItem(li_newRow, "qtytype", "D")
                SourceReport.SetItem(li_newRow, "qtydecimal", "2")
                SourceReport.SetItem(li_newRow, "qtydecimals", "2")
                SourceReport.SetItem(li_newRow, "qtyfactor", "0")
                SourceReport.SetItem(li_newRow, "allowsplit", "0")
                SourceReport.SetItem(li_newRow, "selldecimals", "0")
                SourceReport.SetItem(li_newRow, "allowlinediscount", "1")
                SourceReport.SetItem(li_newRow, "costdecimals", "0")
                SourceReport.SetItem(li_newRow, "allowsettlementdiscount", "1")
                SourceReport.SetItem(li_newRow, "allowoveralldiscount", "0")
                SourceReport.SetItem(li_newRow, "vatcode", "T1")
                SourceReport.SetItem(li_newRow, "prodsell", "0")
                SourceReport.SetItem(li_newRow, "average_cost_price", "0")
                SourceReport.SetItem(li_newRow, "last_disc_purchase_price", "0")
                SourceReport.SetItem(li_newRow, "stock_last_purchase_price", "0")
                SourceReport.SetItem(li_newRow, "cdp", "0")
            End If
            ' M carries the same values as S2 apart from its description.
            If GetIntegrationItemSettings.IsValueInRange("M") Then
                li_newRow = SourceReport.InsertRow()
                SourceReport.SetItem(li_newRow, "prodref", "M")
                SourceReport.SetItem(li_newRow, "proddesc", "Description Only")
                SourceReport.SetItem(li_newRow, "prodcateg", "1")
                SourceReport.SetItem(li_newRow, "stock_is_stocked", "0")
                SourceReport.SetItem(li_newRow, "obsolete", "0")
                SourceReport.SetItem(li_newRow, "qtytype", "D")
                SourceReport.SetItem(li_newRow, "qtydecimal", "0")
                SourceReport.SetItem(li_newRow, "qtydecimals", "0")
                SourceReport.SetItem(li_newRow, "qtyfactor", "0")
                SourceReport.SetItem(li_newRow, "allowsplit", "0")
                SourceReport.SetItem(li_newRow, "selldecimals", "0")
                SourceReport.SetItem(li_newRow, "allowlinediscount", "1")
                SourceReport.SetItem(li_newRow, "costdecimals", "0")
                SourceReport.SetItem(li_newRow, "allowsettlementdiscount", "1")
                SourceReport.SetItem(li_newRow, "allowoveralldiscount", "0")
                SourceReport.SetItem(li_newRow, "vatcode", "T0")
                SourceReport.SetItem(li_newRow, "prodsell", "0")
                SourceReport.SetItem(li_newRow, "average_cost_price", "0")
                SourceReport.SetItem(li_newRow, "last_disc_purchase_price", "0")
                SourceReport.SetItem(li_newRow, "stock_last_purchase_price", "0")
                SourceReport.SetItem(li_newRow, "cdp", "0")
            End If

            _addingSpecialProducts = False
        End If

        ' Runs on every call, so the loop covers all rows in the report, including rows already
        ' hashed by an earlier call.
        Dim count As Integer = SourceReport.RowCount
        For i As Integer = 1 To count
            ls_stringHash = HashString(SourceReport.GetItem(i, "prodref"))
            SourceReport.SetItem(i, "customsort", ls_stringHash)
        Next
        MyBase.ProcessSourceReportIntoBatches(ab_end, ab_sorted)
    End Sub
    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New FromToImportItemSettings(AppObject)
    End Function
    ''' <summary>
    ''' Shadows the base accessor and casts to FromToImportItemSettings, which provides
    ''' IsValueInRange. The cast holds because GetNewIntegrationItemSettings creates that type;
    ''' CType would throw if the base returned any other type.
    ''' </summary>
    Public Shadows Function GetIntegrationItemSettings() As FromToImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings(), FromToImportItemSettings)
    End Function
    ''' <summary>
    ''' Only proddesc and prodcost are rewritten; every other column comes straight from the base
    ''' class.
    ''' </summary>
    Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, as_column As String) As String
        Select Case as_column
            Case "proddesc"
                Dim ls_column As String = MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
                ' Calling the override with "prodref" falls into Case Else, so there is no loop. A
                ' null or blank description yields the product reference.
                If Trim(ls_column) = "" Then ' If name is empty or null, then use catalogue id instead.
                    ls_column = GetSourceColumnValue(ai_sourceRow, "prodref")
                End If
                Return ls_column
            Case "prodcost"
                Dim ldec_cost As Decimal
                Dim ls_cdp As String = MyBase.GetSourceColumnValue(ai_sourceRow, "cdp")
                ' A blank cdp gives a cost of 0 before any price column is read, and the Integer 0
                ' is returned as the string "0".
                If String.IsNullOrWhiteSpace(ls_cdp) Then
                    Return 0
                End If
                ' CInt raises an exception when cdp holds non-numeric text, which ends this call.
                Dim li_cdp As Integer = CInt(MyBase.GetSourceColumnValue(ai_sourceRow, "cdp"))

                ' The option picks which Sage price column becomes the cost. Any value other than
                ' "0", "1" or "2" leaves ldec_cost at 0, so the stored cost is 0.
                Select Case GetCostPriceSystemOption()
                    Case "0" 'In this case, 0 stands for Average Cost.
                        ldec_cost = CDec(MyBase.GetSourceColumnValue(ai_sourceRow, "average_cost_price"))
                    Case "1" ' Last discounted price
                        ldec_cost = CDec(MyBase.GetSourceColumnValue(ai_sourceRow, "last_disc_purchase_price"))
                    Case "2" ' Last std purchase price
                        ldec_cost = CDec(MyBase.GetSourceColumnValue(ai_sourceRow, "stock_last_purchase_price"))
                End Select
                ' Unlike Pastel, Sage cost price is not shown per unit of measurement, and all other price columns are.
                ldec_cost = Math.Round(ldec_cost * CDec(li_cdp), 0, MidpointRounding.AwayFromZero)
                ' At this point ldec_cost holds the price times cdp, rounded to whole units away
                ' from zero. For example, an average cost of 1.255 with cdp 100 gives 125.5, which
                ' is returned as "126".
                Return ldec_cost
            Case Else
                Return MyBase.GetSourceColumnValue(ai_sourceRow, as_column)

        End Select
    End Function
    ''' <summary>
    ''' Always returns False, so no product row is deleted. When the base rules allow the delete and
    ''' the row is not yet obsolete, the product is set to obsolete = 1 for the operating company
    ''' instead.
    ''' </summary>
    Protected Overrides Function CanDeleteRow(ai_targetRow As Integer) As Boolean

        If MyBase.CanDeleteRow(ai_targetRow) Then
            If TargetReport.GetItem(ai_targetRow, "obsolete") <> "1" Then
                'Do not delete row, just update the obsolete value, 1.
                Dim ls_productId As String = TargetReport.GetItem(ai_targetRow, "prodref")
                Dim ls_sql As String = "update dba.proditem set obsolete = 1 where opco_code = ? and prodref = ?"
                AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(ls_sql, OperatingCompany, ls_productId)
            End If
        End If
        Return False
    End Function
    Protected Overrides Sub OnFinished(e As EventArgs)
        MyBase.OnFinished(e)
        ' Copies each opco_code/prodref pair into proditem_xtra, skipping keys already present,
        ' and reports the count the statement returns.
        Dim li_rows As Integer = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("BEGIN INSERT INTO dba.proditem_xtra ON EXISTING SKIP WITH AUTO NAME SELECT opco_code, prodref FROM dba.proditem; COMMIT; END;")
        MyBase.OnMessage($"Processed: {li_rows.ToString} rows in proditem_xtra.")
    End Sub
    ''' <summary>
    ''' The value is cached only once the lookup returns something non-empty. Because Nothing equals
    ''' "" in VB, an unset or empty option is queried again on every call.
    ''' </summary>
    Private Function GetCostPriceSystemOption() As String
        If _costPriceSystemOption = "" Then
            _costPriceSystemOption = AppObject.GetPsSystem().GetSystemOption("Use Default Cost on Product Items", OperatingCompany)
        End If
        Return _costPriceSystemOption

    End Function
End Class
