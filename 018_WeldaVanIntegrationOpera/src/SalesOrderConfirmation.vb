' Turns a quote fetched through the app's OData helper into a sales order or quotation document in
' a Visual FoxPro database reached over OLE DB. ConfirmOrder is the entry point: it loads and
' checks the quote, picks a sales ledger, and calls BuildOrderFromQuotation, which fills an Order
' header and calls BuildOrderLines, CalculateVatData and CalculateDiscountData for each line.
' ConfirmOrderToOpera then writes the header and lines in one transaction and, for real orders,
' updates stock, warehouse, ledger balance and allocations through helpers that all join that
' transaction. One OleDbConnection, created closed by ConfirmOrder, is passed through both phases.
' The build phase opens and closes it around each query, and the write phase opens it once for the
' transaction, so it must be closed whenever either phase starts.
Imports System.Data.OleDb
Imports System.Reflection
Imports System.Text
Imports WeldaVan.Integration.Opera.OperaExceptions
Imports WeldaVan.Models

''' <summary>
''' Holds only a validated connection string and two collaborators between calls. Every database
''' method gets its connection or transaction from the caller, so no connection stays open on the
''' instance.
''' </summary>
Public Class SalesOrderConfirmation


    ''' <summary>
    ''' Assigned only after a test Open succeeds, so a constructed instance always carries a string
    ''' that connected at least once.
    ''' </summary>
    Dim _operaConnectionString As String
    Private _integrationExtension As IntegrationExtension
    Private _appObject As App

    ''' <summary>
    ''' Normalises the caller's string into a vfpoledb connection string, then proves it by opening
    ''' a connection, so a bad path fails here rather than during confirmation.
    ''' </summary>
    Sub New(ByVal operaConnectionString As String, integrationExtension As IntegrationExtension, appObject As App)
        Me._integrationExtension = integrationExtension
        Me._appObject = appObject

        ' The marker text is matched case-sensitively. When it is present, only the value after
        ' "SourceDB=" up to the next semicolon is kept. For example,
        ' "connectstring...SourceDB=abc;Mode=1" becomes "Provider=vfpoledb;Data Source=abc;". If
        ' no semicolon follows the value, Substring throws.
        If operaConnectionString.Contains("connectstring") Then
            Dim start = operaConnectionString.IndexOf("SourceDB=") + "SourceDB=".Length
            operaConnectionString = operaConnectionString.Substring(start)
            Dim [end] = operaConnectionString.IndexOf(";")
            operaConnectionString = operaConnectionString.Substring(0, [end])
            operaConnectionString = $"Provider=vfpoledb;Data Source={operaConnectionString};"
        Else
            ' A value without the word "provider" in any case is taken as the data source itself
            ' and wrapped. A string that already names a provider is rejected, so the provider
            ' used is always vfpoledb.
            If operaConnectionString.ToLower().IndexOf("provider") = -1 Then
                operaConnectionString = $"Provider=vfpoledb;Data Source={operaConnectionString};"
            Else
                Throw New InvalidConnectionString
            End If
        End If

        ' The connection is opened only to test it. Any failure is rethrown as
        ' OperaConnectionFailed with the original as its inner exception.
        Using operaConn As New OleDb.OleDbConnection(operaConnectionString)
            Try
                operaConn.Open()
                _operaConnectionString = operaConnectionString
            Catch ex As Exception
                Throw New OperaConnectionFailed(ex)
            Finally
                If Not operaConn Is Nothing AndAlso Not operaConn.State = ConnectionState.Closed Then
                    operaConn.Close()
                End If
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Upserts the ledger only when SalesLedgerFactory reports it among the new or modified ledgers
    ''' for the company, with ids compared case-insensitively through LCase. Otherwise nothing is
    ''' written. ConfirmOrder calls this before BuildOrderFromQuotation reads the ledger row back
    ''' from sname.
    ''' </summary>
    Private Sub CreateOrUpdateLedgerIfRequired(opco As String, sledgerId As String)
        ' Ensure that there's an account for this customer
        Using factory = New SalesLedgerFactory(_integrationExtension)
            Dim modifiedLedgerItems = factory.GetListOfNewOrModifiedLedgers(opco)
            Dim foundItem = modifiedLedgerItems.Where(Function(x) LCase(x.SalesLedgerId) = LCase(sledgerId)).FirstOrDefault
            If foundItem IsNot Nothing Then
                factory.UpsertSalesLedger(opco, sledgerId)
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Builds one OrderLine per quote line, in the order ConfirmOrder's query returns them (by
    ''' Sequence, without lines flagged 'D'). For each line it reads the product row from cname
    ''' joined to cfact and its sales analysis row from ssale, then copies header values from order.
    ''' It opens and closes operaConn for every line, so the connection must be closed on entry, and
    ''' the header passed in must already carry due date, priority, currency and warehouse.
    ''' </summary>
    Private Function BuildOrderLines(operaConn As OleDb.OleDbConnection, quote As Quote, ledger As Dictionary(Of String, String), country As Dictionary(Of String, String), order As Order) As List(Of OrderLine)
        Using factory = New ProductFactory(_integrationExtension)

            Dim lines As List(Of OrderLine) = New List(Of OrderLine)
            Dim i As Integer = 1
            ' Both options are read once for all lines. A line description option of exactly "1"
            ' prefers the product's own description, and unallocprod is the product reference used
            ' for lines that name no product.
            Dim linedesc As String = _appObject.ODataHelper.GetSystemOption("order conf - line description", quote.OperatingCompanyCode, "")
            Dim unallocprod As String = _appObject.ODataHelper.GetSystemOption("description only prodref", quote.OperatingCompanyCode, "")

            For Each quoteLine In quote.QuoteLines
                Dim newLine As OrderLine = New OrderLine()

                Dim prod As Dictionary(Of String, String) = New Dictionary(Of String, String)
                Dim sale As Dictionary(Of String, String) = New Dictionary(Of String, String)

                ' A line with a product is upserted first so its cname row exists for the lookup
                ' below. A description-only line has its ProductItemId overwritten on the quote
                ' line object itself, so later steps and the stock updates use unallocprod.
                If Not String.IsNullOrWhiteSpace(quoteLine.ProductItemId) Then
                    ' Discrete Stock Item
                    factory.UpsertProduct(quoteLine.OperatingCompanyCode, quoteLine.ProductItemId)
                Else
                    ' Description Only (Not Sales Stock)
                    quoteLine.ProductItemId = unallocprod
                End If
                operaConn.Open()

                Using command = operaConn.CreateCommand()
                    ' Only the first row is read. Each column is stored as text under its column
                    ' name, so numbers and flags are parsed back from strings further down. If no
                    ' product row exists, prod stays empty and the prod("cn_anal") read below
                    ' throws KeyNotFoundException.
                    command.CommandText = "Select cn_ref, cn_anal, cn_sett, cn_comcode, cn_supunit, cn_cntorig, cn_ntmass, cf_factdp, cf_factor, cf_dps from cname join cfact On cn_fact = cf_code where cn_ref = ?"
                    command.Parameters.Add(New OleDbParameter("1", quoteLine.ProductItemId))
                    Using reader = command.ExecuteReader()
                        If reader.Read Then
                            For i2 As Integer = 0 To reader.FieldCount - 1
                                prod.Add(reader.GetName(i2), reader.GetValue(i2).ToString)
                            Next
                        End If
                    End Using
                End Using

                Using command = operaConn.CreateCommand()
                    ' The sales analysis row is looked up by the product's cn_anal code. If none
                    ' is found, sale stays empty, and it is read only when neither the quote line
                    ' nor the customer profile gives a VAT code.
                    command.CommandText = "Select ss_acode, ss_adesc, ss_nominal, ss_vatcode, ss_qtyind, ss_costind from ssale where ss_acode = ?"
                    command.Parameters.Add(New OleDbParameter("1", prod.Item("cn_anal")))
                    Using reader = command.ExecuteReader()
                        If reader.Read Then
                            For i2 As Integer = 0 To reader.FieldCount - 1
                                sale.Add(reader.GetName(i2), reader.GetValue(i2).ToString)
                            Next
                        End If
                    End Using
                End Using

                operaConn.Close()

                ' Build OrderLine from QuoteLine
                newLine.it_stock = quoteLine.ProductItemId
                If linedesc = "1" And Not String.IsNullOrWhiteSpace(quoteLine.ProductItem?.Description) Then
                    newLine.it_desc = quoteLine.ProductItem.Description
                Else
                    newLine.it_desc = quoteLine.Description
                End If
                newLine.it_anal = prod("cn_anal")
                ' it_disc takes the quote discount divided by 100, so a stored 1250 becomes 12.5.
                newLine.it_disc = quoteLine.Discount / 100
                ' UseOverallDiscount set to Nothing is treated as 0, so the flag is true only for
                ' a value of exactly 1.
                newLine.it_odisc = (If(quoteLine.UseOverallDiscount, 0) = 1)
                newLine.it_status = "A"
                newLine.it_date = Today
                ' i starts at 1 and rises only at the end of each pass, so record numbers run 1 to
                ' n in quote order. An appended delivery line gets the last number.
                newLine.it_recno = i
                newLine.it_cost = quoteLine.CostPrice
                newLine.it_priorty = order.ih_priorty
                ' Home-currency lines get rate 0, decimals 0, the multiply flag set and it_fcurr
                ' left unset. Foreign lines copy currency, rate and decimals from the header,
                ' which BuildOrderFromQuotation has already filled. A quote without a
                ' ForeignCurrency record stops the build.
                If Not quote.ForeignCurrency Is Nothing Then
                    If quote.ForeignCurrency.HomeCurrency = 1 Then
                        newLine.it_fcrate = 0
                        newLine.it_fcdec = 0
                        newLine.it_fcmult = True
                    Else
                        newLine.it_fcmult = Not (quote.ForeignCurrency.Multiply = 0)
                        newLine.it_fcurr = order.ih_fcurr
                        newLine.it_fcrate = order.ih_fcrate
                        newLine.it_fcdec = order.ih_fcdec
                    End If
                Else
                    Throw New ApplicationException($"There is no foreign currency associated with quote: {quote.QuoteId}")
                End If

                newLine.it_mark = ""
                newLine.it_delt = order.ih_delt
                newLine.it_ntrn = order.ih_ntrn
                newLine.it_mtrn = order.ih_mtrn
                newLine.it_comcode = prod("cn_comcode")
                newLine.it_supunit = prod("cn_supunit")
                newLine.it_cntorig = prod("cn_cntorig")
                newLine.it_ntmass = prod("cn_ntmass")
                newLine.it_fromjc = 0
                newLine.it_qtyover = 0
                newLine.it_qtyorig = 0
                newLine.it_massut = 1
                newLine.id = -quoteLine.LineId

                ' This is the quote line's quantity scale. Type "F" uses QuantityFactor, anything
                ' else uses 10 raised to QuantityDecimals, and that branch throws if
                ' QuantityDecimals has no value.
                Dim Quantity As Integer
                If quoteLine.QuantityType = "F" AndAlso quoteLine.QuantityFactor.HasValue Then
                    Quantity = quoteLine.QuantityFactor
                Else
                    Quantity = 10 ^ quoteLine.QuantityDecimals.Value
                End If

                ' The product's scale is worked out the same way: cf_factdp "F" uses cf_factor,
                ' otherwise 10^cf_dps. For example, a quote scale of 100, a product scale of 1000
                ' and Quantity 250 give it_quan = 250 * 1000 / 100 = 2500. When the scales match,
                ' the quantity is copied unchanged. Integer.Parse throws on empty text.
                Dim prodDps = Integer.Parse(prod("cf_dps"))
                Dim prodQuant = Integer.Parse(prod("cf_factor"))
                Dim prodQuantAsDecimal As Double = If(prod("cf_factdp") = "F", prodQuant, 10 ^ prodDps)
                Dim qtyAsDecimal = quoteLine.DecimalQuantity

                If Quantity = prodQuantAsDecimal Then
                    newLine.it_quan = quoteLine.Quantity

                Else
                    newLine.it_quan = quoteLine.Quantity * prodQuantAsDecimal / Quantity
                End If

                ' VAT must be worked out first, because CalculateDiscountData reads it_vatpct to
                ' compute it_vatval.
                newLine = CalculateVatData(operaConn, ledger, country, quoteLine, newLine, sale)
                newLine = CalculateDiscountData(quote, order, quoteLine, qtyAsDecimal, newLine, prod)

                Dim descLines As List(Of String) = New List(Of String)

                ' A null extended description is replaced with "" on the quote line itself, so the
                ' StringReader always gets a string.
                If quoteLine.ExtendedDescription Is Nothing Then
                    quoteLine.ExtendedDescription = ""
                End If

                Dim sr As IO.StringReader = New IO.StringReader(quoteLine.ExtendedDescription)
                Dim lineindex As Integer = 0

                If Not sr Is Nothing Then
                    Dim line As String = sr.ReadLine

                    Do Until line Is Nothing
                        ' Lines shorter than 255 characters are kept as they are. Longer lines are
                        ' split at spaces, and a chunk is flushed once the running length of the
                        ' words and their spaces would pass 255. Each word keeps a trailing space.
                        If line.Length < 255 Then
                            descLines.Add(line)
                        Else
                            ' Worked case: a line of five 60-character words counts 61 per word,
                            ' giving 61, 122, 183, 244 and 305. The fifth word passes 255, so the
                            ' first four words (244 characters including trailing spaces) are
                            ' flushed and the fifth word starts the next chunk.
                            Dim words = New Queue(Of String)(line.Split(" "c))
                            Dim linetoadd As String = ""
                            lineindex = 0

                            While words.Count > 0
                                Dim word = words.Dequeue
                                lineindex += word.Length + 1
                                If lineindex > 255 Then
                                    descLines.Add(linetoadd)
                                    linetoadd = ""
                                    lineindex = word.Length + 1
                                End If
                                linetoadd = linetoadd & word & " "
                            End While
                            If Not String.IsNullOrWhiteSpace(linetoadd) Then
                                descLines.Add(linetoadd)
                            End If
                        End If

                        line = sr.ReadLine
                    Loop
                End If

                ' Chunks are joined with CRLF. Split chunks keep their trailing space, while short
                ' lines are stored unchanged.
                newLine.it_memo = String.Join(vbCrLf, descLines)

                ' A delivery date of today or later on the line wins. Otherwise the header due
                ' date applies, and BuildOrderFromQuotation never sets that earlier than today.
                If quoteLine.DeliveryDue >= Today Then
                    newLine.it_due = quoteLine.DeliveryDue
                Else
                    newLine.it_due = order.ih_due
                End If

                ' Warehouse precedence is the line's own code, then the header location, then the
                ' literal "MAIN" when both are blank.
                If String.IsNullOrEmpty(quoteLine.WarehouseCode) Then
                    newLine.it_cwcode = order.ih_loc
                Else
                    newLine.it_cwcode = quoteLine.WarehouseCode
                End If

                If String.IsNullOrWhiteSpace(newLine.it_cwcode) Then
                    newLine.it_cwcode = "MAIN"
                End If


                ' Kept so InsertStockTransaction can divide it_price back into a decimal selling
                ' price.
                newLine.selldecimals = quoteLine.SellDecimals

                lines.Add(newLine)
                i += 1
            Next

            Return lines
        End Using
    End Function

    ''' <summary>
    ''' Fills price, discount, overall and settlement discounts, VAT and line total, all in minor
    ''' units. Worked example: net 100.00, Discount 1000 (times 0.0001 = 0.1), 2 currency decimals,
    ''' 20% VAT. That gives discval 10, valexd 9000 and it_discval 1000. With a 5% overall discount,
    ''' Overall is 450. With 2% settlement, it_sett1 is (9000 - 450) * 0.02 = 171. Then it_vatval =
    ''' Round(8379 * 0.2) = 1676 and it_lineval = 9000 - 450 + 1676 = 10226.
    ''' </summary>
    Private Shared Function CalculateDiscountData(quote As Quote, order As Order, line As QuoteLine, qtyAsDecimal As Decimal, orderLine As OrderLine, product As Dictionary(Of String, String)) As OrderLine
        ' Foreign-currency orders price the line in the foreign price and header decimals. Home
        ' orders use the home price and the line's sell decimals.
        If Not String.IsNullOrEmpty(order.ih_fcurr) Then
            orderLine.it_fundec = order.ih_fcdec
            orderLine.it_price = line.ForeignCurrencyPrice
        Else
            orderLine.it_fundec = CType(line.SellDecimals, Int32)
            orderLine.it_price = line.Price
        End If

        Dim net As Decimal = line.DecimalForeignNetValue
        Dim netAsDouble = Convert.ToDouble(net)
        Dim disc = CDbl(line.Discount) * 0.0001

        Dim discval As Double = CDbl(netAsDouble * disc)
        Dim valex As Double = Convert.ToDouble(net) - discval
        orderLine.it_discval = discval * 100
        ' Converts the discounted net into minor units of the quote's foreign currency decimals.
        ' Math.Round on a Double with no mode rounds halves to even. ForeignCurrencyDecimals must
        ' have a value.
        Dim valexd As Double = Math.Round(valex * (10 ^ quote.ForeignCurrencyDecimals.Value), 0)
        Dim RateAsDouble As Double = Math.Round(Convert.ToDouble(orderLine.it_vatpct) * 0.01, 4)
        Dim Overall As Decimal
        ' An overall discount applies only when the line opted in through it_odisc and the quote
        ' has a percentage. Otherwise Overall is 0.
        If orderLine.it_odisc AndAlso quote.OverallDiscountPercentage.HasValue Then
            Overall = valexd * quote.OverallDiscountPercentage.Value * 0.01
        Else
            Overall = 0
        End If

        ' cn_sett arrives as the text of a boolean column, which CBool reads. Settlement amounts
        ' are taken after the overall discount, using the header's two settlement percentages.
        orderLine.it_sdisc = CBool(product("cn_sett"))
        If orderLine.it_sdisc Then
            orderLine.it_sett1 = (valexd - Convert.ToDouble(Overall)) * Convert.ToDouble(order.ih_sdis1) * 0.01
            orderLine.it_sett2 = (valexd - Convert.ToDouble(Overall)) * Convert.ToDouble(order.ih_sdis2) * 0.01
        Else
            orderLine.it_sett1 = 0
            orderLine.it_sett2 = 0
        End If

        orderLine.it_exvat = valexd
        orderLine.it_overall = Overall
        ' VAT is charged on the value after overall discount and the first settlement discount,
        ' rounded to a whole minor unit. The second settlement amount does not reduce it.
        orderLine.it_vatval = Math.Round(((valexd - Convert.ToDouble(Overall) - Convert.ToDouble(orderLine.it_sett1)) * RateAsDouble), 0)
        orderLine.it_lineval = orderLine.it_exvat - orderLine.it_overall + orderLine.it_vatval

        Return orderLine
    End Function

    ''' <summary>
    ''' Chooses the VAT code, the ledger and transaction types, and the rate for one line, then
    ''' stores them on orderLine. The code comes from the quote line's TaxCode, else from the
    ''' customer profile row in sprfls for the ledger's account and profile, else from the product's
    ''' ssale row. Each query opens and closes operaConn.
    ''' </summary>
    Private Function CalculateVatData(operaConn As OleDb.OleDbConnection, ledger As Dictionary(Of String, String), country As Dictionary(Of String, String), line As QuoteLine, orderLine As OrderLine, salesCode As Dictionary(Of String, String)) As OrderLine
        Dim ledgerType As String
        Dim tranType As String

        'get tax code
        If Not String.IsNullOrEmpty(line.TaxCode) Then
            orderLine.it_vat = line.TaxCode
        Else
            Dim salesLedger As Dictionary(Of String, String) = New Dictionary(Of String, String)
            operaConn.Open()
            Using command = operaConn.CreateCommand()
                command.CommandText = "Select sc_vatcode from sprfls where sc_account = ? And sc_code = ?"
                command.Parameters.Add(New OleDbParameter("1", ledger.Item("sn_account")))
                command.Parameters.Add(New OleDbParameter("2", ledger.Item("sn_cprfl")))
                Using reader = command.ExecuteReader()
                    If reader.Read Then
                        For i2 As Integer = 0 To reader.FieldCount - 1
                            salesLedger.Add(reader.GetName(i2), reader.GetValue(i2).ToString)
                        Next
                    End If
                End Using
            End Using
            operaConn.Close()

            ' If sprfls has no matching row, salesLedger is empty and this lookup throws
            ' KeyNotFoundException.
            If Not String.IsNullOrEmpty(salesLedger("sc_vatcode")) Then
                orderLine.it_vat = salesLedger("sc_vatcode")
            Else
                orderLine.it_vat = salesCode("ss_vatcode")
            End If
        End If


        'get ledger type
        If Not String.IsNullOrEmpty(ledger("sn_ctry").Trim) AndAlso Not country Is Nothing AndAlso Not country.Count = 0 Then
            If CType(country("vt_home"), Boolean) Then
                ledgerType = "H"
            Else
                If CType(country("vt_member"), Boolean) Then
                    If CType(country("vt_vatregd"), Boolean) Then
                        ledgerType = "R"
                    Else
                        ledgerType = "U"
                    End If
                Else
                    ledgerType = "N"
                End If
            End If
        Else
            ledgerType = "H"
        End If


        'get tran type
        If String.IsNullOrWhiteSpace(ledger("sn_vrn")) AndAlso (ledgerType = "R" OrElse ledgerType = "U") Then
            tranType = "U"
        Else
            tranType = "S"
        End If

        orderLine.it_vattyp = tranType

        'get Vat rate
        Dim vatinfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        operaConn.Open()
        Using command = operaConn.CreateCommand()
            ' The rate is looked up by ledger type, transaction type and VAT code together. No
            ' matching row leaves vatinfo empty, and the rate becomes 0.
            command.CommandText = "Select tx_rate2dy, tx_rate2, tx_rate1 from ztax where tx_ctrytyp = ? And tx_trantyp = ? And tx_code = ?"
            command.Parameters.Add(New OleDbParameter("1", ledgerType))
            command.Parameters.Add(New OleDbParameter("2", tranType))
            command.Parameters.Add(New OleDbParameter("3", orderLine.it_vat))
            Using reader = command.ExecuteReader()
                If reader.Read Then
                    For i2 As Integer = 0 To reader.FieldCount - 1
                        vatinfo.Add(reader.GetName(i2), reader.GetValue(i2).ToString)
                    Next
                End If
            End Using
        End Using
        operaConn.Close()

        If vatinfo.Count = 0 Then
            orderLine.it_vatpct = 0
        Else
            ' The second rate applies once its start date has passed and is not the placeholder
            ' empty date; otherwise the first rate applies. When tx_rate2dy is empty, the first
            ' rate applies. Date.Parse uses the current culture.
            If Not String.IsNullOrEmpty(vatinfo("tx_rate2dy")) Then
                Dim tempDate As Date = Date.Parse(vatinfo("tx_rate2dy"))
                If Not tempDate = New Date(1899, 12, 30) AndAlso Not tempDate > Today Then
                    orderLine.it_vatpct = vatinfo("tx_rate2")
                Else
                    orderLine.it_vatpct = vatinfo("tx_rate1")
                End If
            Else
                orderLine.it_vatpct = vatinfo("tx_rate1")
            End If
        End If

        Return orderLine
    End Function

    ''' <summary>
    ''' Writes the built order in one transaction: header into ihead, lines through ConfirmLines,
    ''' and for real orders the ledger balance and stock allocation. It then marks the quote as
    ''' converted through OData. It returns True or throws, with the failure wrapped in an exception
    ''' either way. The connection must be closed on entry.
    ''' </summary>
    Private Function ConfirmOrderToOpera(operaConn As OleDb.OleDbConnection, operaOrder As Order, quote As Quote, ledgerId As String, actualOrder As Boolean) As Boolean
        Dim HeadInsertSynonymn As New System.Text.StringBuilder
        HeadInsertSynonymn.Append("INSERT INTO ihead (")
        Dim TargetVersion As Double = 2.5
        ' Columns come from Order properties whose names start with ih_ or sq_. A property with an
        ' OperaVersion attribute is kept only when its version is at most TargetVersion, and one
        ' without the attribute is always kept. Column names, ? placeholders and later parameters
        ' all follow this same order, and OLE DB binds ? parameters by position, so the order must
        ' not diverge.
        Dim SelectedProperties = GetType(Order).GetProperties().Where(Function(x)
                                                                          If x.Name.StartsWith("ih_") OrElse x.Name.StartsWith("sq_") Then
                                                                              Dim versionAttributes = Attribute.GetCustomAttributes(x).Where(Function(y) y.TypeId.FullName Is GetType(OperaVersion).FullName)
                                                                              If versionAttributes.Count > 0 Then
                                                                                  If CType(versionAttributes(0), OperaVersion).GetVersion() <= TargetVersion Then Return True
                                                                              Else
                                                                                  Return True
                                                                              End If
                                                                          End If
                                                                          Return False
                                                                      End Function)
        ' String.Join takes our array of names and seperates them
        HeadInsertSynonymn.Append(String.Format("{0}) VALUES ({1});", String.Join(",", SelectedProperties.Select(Function(x) x.Name)), String.Join(",", SelectedProperties.Select(Function(x) "?"))))
        Dim recordsAffected = -1
        Dim headTran As System.Data.OleDb.OleDbTransaction = Nothing
        Dim orderException As Exception = Nothing
        Dim FULLORDNO As Object = Nothing
        Try
            ' Everything after this point, including FetchDocNo, FetchOrderNo and all helpers,
            ' runs on headTran, so a rollback undoes the numbering counters as well as the
            ' inserts.
            operaConn.Open()
            headTran = operaConn.BeginTransaction
            ' The document number is always drawn. The sales order number is drawn only for real
            ' orders. FULLORDNO is the number reported back to the quote: the order number for
            ' orders, the document number for quotations.
            operaOrder.ih_doc = FetchDocNo(quote.DocumentReference, headTran, quote.OperatingCompanyCode)
            If actualOrder Then
                operaOrder.ih_sorder = FetchOrderNo(quote.OrderNumber, headTran, quote.OperatingCompanyCode)
                FULLORDNO = operaOrder.ih_sorder
            Else
                FULLORDNO = operaOrder.ih_doc
            End If
            ' An empty document or order number means its counter could not be read or advanced.
            If operaOrder.ih_doc > "" AndAlso (Not actualOrder OrElse operaOrder.ih_sorder > "") Then
                Using cmd As OleDbCommand = headTran.Connection.CreateCommand()
                    cmd.Transaction = headTran
                    ' Visual FoxPro SET commands run inside the transaction before the inserts.
                    ' They set null handling and hide records marked deleted from the statements
                    ' that follow.
                    cmd.CommandText = "set null off; set deleted on;"
                    cmd.ExecuteNonQuery()
                End Using

                Using cmd As OleDbCommand = headTran.Connection.CreateCommand()
                    cmd.Transaction = headTran
                    cmd.CommandText = HeadInsertSynonymn.ToString
                    For j As Integer = 0 To SelectedProperties.Count - 1
                        Dim currentproperty = SelectedProperties(j)
                        Dim itemvalue = currentproperty.GetValue(operaOrder)
                        ' No nulls are sent. A Date left at Date.MinValue becomes the placeholder
                        ' empty date, and a null string becomes "".
                        If currentproperty.PropertyType Is GetType(Date) Then
                            If itemvalue Is Nothing OrElse itemvalue = New Date(1, 1, 1) Then
                                itemvalue = New Date(1899, 12, 30)
                            End If
                        End If
                        If currentproperty.PropertyType Is GetType(String) Then
                            If itemvalue Is Nothing Then
                                itemvalue = ""
                            End If
                        End If
                        cmd.Parameters.Add(New OleDbParameter(currentproperty.Name, itemvalue))
                    Next j

                    ' This count is overwritten by ConfirmLines, so the commit decision below
                    ' rests on the line and allocation results rather than on the header insert.
                    recordsAffected = cmd.ExecuteNonQuery
                End Using
                ' ConfirmLines copies ih_doc onto every line, so the document number must already
                ' be fetched.
                recordsAffected = Me.ConfirmLines(operaOrder, headTran, actualOrder)

                ' For real orders the counts are overwritten twice. AllocateStock returns 1
                ' whenever it finishes, so an order that gets here commits.
                If actualOrder And recordsAffected > 0 Then
                    recordsAffected = Me.AddOrderBalance(operaOrder.ih_exvat, ledgerId, headTran)
                    recordsAffected = Me.AllocateStock(operaOrder, headTran)
                End If

                ' The quote is patched with status "2" and its new numbers before the commit. If
                ' the patch throws, the Catch forces a rollback, so the database and the quote
                ' stay in step.
                Dim patchData = New Dictionary(Of String, Object) From {
                    {"StatusId", "2"},
                    {"OrderNumber", FULLORDNO},
                    {"DocumentReference", operaOrder.ih_doc},
                    {"OrderedBy", operaOrder.ih_raised},
                    {"SalesLedgerOrderPlacedOnId", operaOrder.ih_account}
                    }
                Dim response = _appObject.ODataHelper.PatchRequest(Of Quote)("Quotes", quote.QuoteId, patchData)
            Else
                Throw New Exception("Failed to retrieve next document number")
            End If
        Catch ex As Exception
            ' recordsAffected is forced to -1 so the Finally block rolls back.
            orderException = ex
            recordsAffected = -1
        Finally
            If Not headTran Is Nothing Then
                ' On failure the transaction is rolled back and a new exception, wrapping the
                ' original when there is one, is thrown from Finally. The check after End Try is
                ' reached with a stored exception only when headTran is Nothing, meaning Open or
                ' BeginTransaction failed.
                If recordsAffected < 1 Then
                    headTran.Rollback()
                    If orderException Is Nothing Then
                        Throw New Exception($"Transaction rolled back. Insert returned {recordsAffected}")
                    Else
                        Throw New Exception($"Transaction rolled back. Insert returned {recordsAffected}", orderException)
                    End If
                Else
                    headTran.Commit()
                End If
            End If
            ' The connection is closed on every path, including just before an exception leaves
            ' the method.
            operaConn.Close()
        End Try
        If Not orderException Is Nothing Then
            Throw New Exception("Transaction could not be started", orderException)
        End If
        Return True

    End Function

    ''' <summary>
    ''' When the quote already has a number and the option is exactly "0", that number is returned
    ''' and iparm is left alone. Otherwise the stored counter is returned and the incremented value
    ''' is written back in the same transaction; a counter that cannot be advanced gives "".
    ''' </summary>
    Private Function FetchDocNo(currentDocNo As String, transaction As OleDbTransaction, operatingCompany As String) As String
        ' If currentDocNo is set allow the newdocumentno() function to choose the next available doc no
        Dim OverwriteDocNoSettingValue As String = _appObject.ODataHelper.GetSystemOption("Overwrite internal numbering for offline orders", operatingCompany, "")
        If currentDocNo > "" AndAlso OverwriteDocNoSettingValue IsNot Nothing AndAlso OverwriteDocNoSettingValue = "0" Then
            Return currentDocNo
        End If

        Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
            cmd.Transaction = transaction
            ' The number is read from the first iparm row and trimmed of padding. An empty iparm
            ' throws, which the caller turns into a rollback.
            cmd.CommandText = $"SELECT ip_docno FROM iparm"
            Using reader As OleDbDataReader = cmd.ExecuteReader
                If reader.Read Then
                    currentDocNo = Trim(reader.GetString(0))
                Else
                    Throw New Exception($"Failed to retrieve next primary key from Opera")
                End If
            End Using
        End Using

        ' For example, a stored "A0099" becomes "A0100". The method returns "A0099" for this
        ' document and writes "A0100" back for the next one.
        Dim newDocNo As String = IncrementDocNo(currentDocNo)

        If newDocNo.Length > 0 AndAlso newDocNo <> currentDocNo Then
            Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
                cmd.Transaction = transaction
                ' The UPDATE has no WHERE clause, so every iparm row gets the new value.
                cmd.CommandText = $"UPDATE iparm SET ip_docno = ?"
                cmd.Parameters.Add(New OleDbParameter("docno", newDocNo))
                cmd.ExecuteNonQuery()
            End Using
            Return currentDocNo
        Else
            Return ""
        End If


    End Function


    ''' <summary>
    ''' Works like FetchDocNo but on ip_orderno: it keeps the quote's own number when the same
    ''' option is exactly "0", and otherwise returns the stored counter and writes back its
    ''' increment. "" means the counter could not be advanced.
    ''' </summary>
    Private Function FetchOrderNo(currentOrderNo As String, transaction As OleDbTransaction, operatingCompany As String) As String

        Dim OverwriteDocNoSettingValue As String = _appObject.ODataHelper.GetSystemOption("Overwrite internal numbering for offline orders", operatingCompany, "")
        If currentOrderNo > "" AndAlso OverwriteDocNoSettingValue IsNot Nothing AndAlso OverwriteDocNoSettingValue = "0" Then
            Return currentOrderNo
        End If

        Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
            cmd.Transaction = transaction
            cmd.CommandText = $"SELECT ip_orderno FROM iparm"
            Using reader As OleDbDataReader = cmd.ExecuteReader
                If reader.Read Then
                    currentOrderNo = Trim(reader.GetString(0))
                Else
                    Throw New Exception($"Failed to retrieve next primary key from Opera")
                End If
            End Using
        End Using

        ' For example, "0999" becomes "1000". "999" would overflow its width, so the caller
        ' receives "".
        Dim newDocNo As String = IncrementDocNo(currentOrderNo)

        If newDocNo.Length > 0 AndAlso newDocNo <> currentOrderNo Then
            Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
                cmd.Transaction = transaction
                cmd.CommandText = $"UPDATE iparm SET ip_orderno = ?"
                cmd.Parameters.Add(New OleDbParameter("docno", newDocNo))
                cmd.ExecuteNonQuery()
            End Using
            Return currentOrderNo
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Drops leading characters until the rest parses as Int32, adds one, left-pads with zeros to
    ''' the old width and puts the prefix back. For example, "INV0099" leaves "0099", which becomes
    ''' 99, then 100, then "0100", giving "INV0100". The input comes back unchanged when no numeric
    ''' tail exists or when the number gains a digit, as "A999" would with 1000. Callers treat an
    ''' unchanged result as failure.
    ''' </summary>
    Private Function IncrementDocNo(currentDocNo As String)
        Dim newDocNo As String = ""
        Dim numericalPart As String = currentDocNo
        Dim currentNum As Int32 = -1

        While (numericalPart.Length > 0) AndAlso (Not Int32.TryParse(numericalPart, currentNum))
            numericalPart = numericalPart.Substring(1)
        End While

        If numericalPart.Length = 0 Then
            Return currentDocNo
        End If

        currentNum += 1
        newDocNo = currentNum.ToString()
        While newDocNo.Length < numericalPart.Length
            newDocNo = "0" + newDocNo
        End While

        If newDocNo.Length > numericalPart.Length Then
            Return currentDocNo
        End If

        newDocNo = currentDocNo.Substring(0, currentDocNo.Length - newDocNo.Length) + newDocNo

        Return newDocNo
    End Function

    ''' <summary>
    ''' Inserts every order line into itran with one reused command, clearing its parameters between
    ''' lines. Real orders also update product and warehouse sales-order quantities per line. Any
    ''' step touching fewer than one row throws, which rolls back the whole order. The method
    ''' returns the last step's count, or -1 when there are no lines.
    ''' </summary>
    Private Function ConfirmLines(operaOrder As Order, transaction As OleDbTransaction, actualOrder As Boolean) As Integer
        Dim recordsAffected As Integer = -1
        Dim LineInsertSynonymn As New System.Text.StringBuilder
        LineInsertSynonymn.Append("INSERT INTO itran (")
        Dim TargetVersion As Double = 2.5
        Dim SelectedProperties = GetType(OrderLine).GetProperties().Where(Function(x)
                                                                              ' Same selection rule as the header, plus the plain
                                                                              ' id column, which holds the negated quote line id.
                                                                              If x.Name.StartsWith("it_") OrElse x.Name.StartsWith("sq_") OrElse x.Name = "id" Then
                                                                                  Dim versionAttributes = Attribute.GetCustomAttributes(x).Where(Function(y) y.TypeId.FullName Is GetType(OperaVersion).FullName)
                                                                                  If versionAttributes.Count > 0 Then
                                                                                      If CType(versionAttributes(0), OperaVersion).GetVersion() <= TargetVersion Then Return True
                                                                                  Else
                                                                                      Return True
                                                                                  End If
                                                                              End If
                                                                              Return False
                                                                          End Function)

        LineInsertSynonymn.Append(String.Format("{0}) VALUES ({1});", String.Join(",", SelectedProperties.Select(Function(x) x.Name)), String.Join(",", SelectedProperties.Select(Function(x) "?"))))

        Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
            cmd.Transaction = transaction
            cmd.CommandText = LineInsertSynonymn.ToString
            For Each line In operaOrder.lines
                ' it_doc is set on the shared OrderLine objects, so AllocateStock and
                ' InsertStockTransaction later see the document number.
                line.it_doc = operaOrder.ih_doc
                cmd.Parameters.Clear()
                For j As Integer = 0 To SelectedProperties.Count - 1
                    Dim currentproperty = SelectedProperties(j)
                    Dim itemvalue = currentproperty.GetValue(line)
                    If currentproperty.PropertyType Is GetType(Date) Then
                        If itemvalue Is Nothing OrElse itemvalue = New Date(1, 1, 1) Then
                            itemvalue = New Date(1899, 12, 30)
                        End If
                    End If
                    If currentproperty.PropertyType Is GetType(String) Then
                        If itemvalue Is Nothing Then
                            itemvalue = ""
                        End If
                    End If
                    cmd.Parameters.Add(New OleDbParameter(currentproperty.Name, itemvalue))
                Next j

                recordsAffected = cmd.ExecuteNonQuery()
                If recordsAffected < 1 Then Throw New Exception($"Failed to confirm quote line {line.id}")

                If actualOrder Then
                    ' UpdateStock reports errors as -1, and this check turns -1 or 0 rows into an
                    ' exception naming the line.
                    recordsAffected = Me.UpdateStock(line, transaction)
                    If recordsAffected < 1 Then Throw New Exception($"Failed to update stock for quote line {line.id}")
                    recordsAffected = Me.UpdateWarehouse(line, transaction)
                    If recordsAffected < 1 Then Throw New Exception($"Failed to update warehouse for quote line {line.id}")

                End If
            Next
        End Using
        Return recordsAffected

    End Function

    ''' <summary>
    ''' Runs two passes over the lines. First, each stocked line approved by ShouldAllocateStock
    ''' takes stock from its warehouse, updates cname, marks the itran row allocated and logs a
    ''' ctran record. Second, only when some line received stock or no line is a stocked product,
    ''' every non-stock line is marked fully allocated. For example, one stocked line that got
    ''' nothing plus one non-stock line skips the second pass, so the non-stock line stays
    ''' unallocated.
    ''' </summary>
    Private Function AllocateStock(order As Order, transaction As OleDbTransaction) As Integer
        Dim prodline As OrderLine
        Dim prod As Dictionary(Of String, String)
        Dim forceallocate As Boolean
        Dim forwardallocate As Boolean
        Dim anyForwardAllocation As Boolean
        Dim anyStockAllocation As Boolean
        Dim serviceallocate As Integer
        Dim allocatedforline As Integer



        ' If iparm returns no row, the Item reads below throw KeyNotFoundException, which rolls
        ' the order back.
        Dim iparms As New Dictionary(Of String, String)
        Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
            cmd.Transaction = transaction
            cmd.CommandText = "select ip_forceal, ip_forward, ip_delivry from iparm"


            Using reader As OleDbDataReader = cmd.ExecuteReader
                If reader.Read Then
                    For i2 As Integer = 0 To reader.FieldCount - 1
                        iparms.Add(reader.GetName(i2), reader.GetValue(i2).ToString)
                    Next
                End If
            End Using
        End Using

        forceallocate = False

        ' The flags are set only when the lower-cased text is exactly "y" or "t".
        If iparms.Item("ip_forceal").ToLower = "y" OrElse iparms.Item("ip_forceal").ToLower = "t" Then
            forceallocate = True
        End If

        forwardallocate = False

        If iparms.Item("ip_forward").ToLower = "y" OrElse iparms.Item("ip_forward").ToLower = "t" Then
            forwardallocate = True
        End If

        anyForwardAllocation = False
        anyStockAllocation = False

        For Each prodline In order.lines
            prod = New Dictionary(Of String, String)

            Using cmd As OleDbCommand = transaction.Connection.CreateCommand
                cmd.Transaction = transaction
                cmd.CommandText = "select cf_stock from cfact join cname on cn_fact = cf_code where cn_ref = ?"
                cmd.Parameters.Add(New OleDbParameter("1", prodline.it_stock))

                Using reader As OleDbDataReader = cmd.ExecuteReader
                    If reader.Read Then
                        For i2 As Integer = 0 To reader.FieldCount - 1
                            prod.Add(reader.GetName(i2), reader.GetValue(i2).ToString)
                        Next
                    End If
                End Using
            End Using

            allocatedforline = -1

            ' cf_stock holds the text of a boolean column, so "True" marks a stocked product. A
            ' product with no cfact row makes this lookup throw.
            If prod("cf_stock") = "True" Then anyStockAllocation = True

            If ShouldAllocateStock(prod, forceallocate, prodline, forwardallocate) Then
                allocatedforline = AllocateWarehouseStock(prodline, transaction, forceallocate)
            Else
                allocatedforline = 0
            End If

            If (allocatedforline > 0) Then

                ' Adds the allocated quantity to cn_alloc and removes it from cn_freest. The
                ' warehouse row was already adjusted in AllocateWarehouseStock.
                serviceallocate = UpdateStockAllocation(prodline, allocatedforline, transaction)
                If serviceallocate < 0 Then
                    Throw New Exception("Failed to set stock allocated on line")
                End If

                prodline.it_dteallc = Today
                prodline.it_qtyallc = allocatedforline
                ' The itran row is found by the negated line id together with the document number
                ' set in ConfirmLines.
                UpdateOrderLineAllocation(prodline.id, order.ih_doc, transaction, prodline.it_qtyallc, prodline.it_dteallc)

                anyForwardAllocation = True

                InsertStockTransaction(order, prodline, transaction)




            End If
        Next

        If anyForwardAllocation OrElse Not anyStockAllocation Then

            For Each prodline In order.lines
                prod = New Dictionary(Of String, String)

                Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
                    cmd.Transaction = transaction
                    cmd.CommandText = "select cf_stock from cfact join cname on cn_fact = cf_code where cn_ref = ?"
                    cmd.Parameters.Add(New OleDbParameter("1", prodline.it_stock))

                    Using reader As OleDbDataReader = cmd.ExecuteReader
                        If reader.Read Then
                            For i2 As Integer = 0 To reader.FieldCount - 1
                                prod.Add(reader.GetName(i2), reader.GetValue(i2).ToString)
                            Next
                        End If
                    End Using
                End Using

                ' Non-stock products are marked allocated for their whole quantity with today's
                ' date.
                If prod("cf_stock") = "False" Then

                    prodline.it_dteallc = Today
                    prodline.it_qtyallc = prodline.it_quan

                    UpdateOrderLineAllocation(prodline.id, order.ih_doc, transaction, prodline.it_qtyallc, prodline.it_dteallc)
                End If
            Next

        End If
        ' The caller relies on this 1 to commit.
        Return 1
    End Function

    ''' <summary>
    ''' A non-stocked product is never allocated. A stocked one is always allocated under forced
    ''' allocation. Otherwise it is allocated only when its priority is 0 and it is due today or
    ''' earlier, or forward allocation is on. For example, stocked, not forced, priority 0, due
    ''' tomorrow and forward off gives False.
    ''' </summary>
    Private Function ShouldAllocateStock(product As Dictionary(Of String, String), forceAllocate As Boolean, line As OrderLine, forward As Boolean)
        Dim stocked As Boolean = (product("cf_stock") = "True")
        Dim priority As Boolean = (line.it_priorty = 0)
        Dim due As Boolean = (line.it_due <= Today) OrElse forward
        Dim allocateThis As Boolean = If(priority, due, False)
        Dim result As Boolean = If(forceAllocate, True, allocateThis)
        result = If(stocked, result, False)

        Return result
    End Function

    ''' <summary>
    ''' Parameters are added in the same order as the ? marks: quantity, date, id, document.
    ''' </summary>
    Private Function UpdateOrderLineAllocation(id As Decimal, it_doc As String, transaction As OleDbTransaction, amountAllocated As Integer, dateAllocated As Date) As Integer
        Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
            cmd.Transaction = transaction
            cmd.CommandText = "UPDATE itran SET it_qtyallc = ?, it_dteallc = ? WHERE id = ? and it_doc = ?;"
            cmd.Parameters.Add(New OleDbParameter("it_qtyallc", amountAllocated))
            cmd.Parameters.Add(New OleDbParameter("it_dteallc", dateAllocated))
            cmd.Parameters.Add(New OleDbParameter("id", id))
            cmd.Parameters.Add(New OleDbParameter("it_doc", it_doc))

            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Both quantity parameters carry the same value. Their names do not matter because OLE DB
    ''' binds ? placeholders by position.
    ''' </summary>
    Private Function UpdateStockAllocation(line As OrderLine, amountAllocated As Integer, transaction As OleDbTransaction) As Integer
        Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
            cmd.Transaction = transaction
            cmd.CommandText = "UPDATE cname SET cn_alloc = cn_alloc + ?, cn_freest = cn_freest - ? WHERE cn_ref = ?;"
            cmd.Parameters.Add(New OleDbParameter("qty", amountAllocated))
            cmd.Parameters.Add(New OleDbParameter("qty", amountAllocated))
            cmd.Parameters.Add(New OleDbParameter("ref", line.it_stock))

            Return cmd.ExecuteNonQuery
        End Using
    End Function

    ''' <summary>
    ''' Logs an allocation movement of type "A" in ctran. The fifteen parameters must stay in the
    ''' column order of the INSERT.
    ''' </summary>
    Private Function InsertStockTransaction(order As Order, line As OrderLine, transaction As OleDbTransaction)
        Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
            cmd.Transaction = transaction
            cmd.CommandText = "INSERT INTO ctran (ct_ref,ct_loc,ct_type,ct_date,ct_crdate,ct_quan,ct_moved,ct_referen,ct_account,ct_cost,ct_sell,ct_due,ct_ref2,ct_time,id) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?);"
            cmd.Parameters.Add(New OleDbParameter("ct_ref", line.it_stock))
            cmd.Parameters.Add(New OleDbParameter("ct_loc", line.it_cwcode))
            cmd.Parameters.Add(New OleDbParameter("ct_type", "A"))
            cmd.Parameters.Add(New OleDbParameter("ct_date", Today))
            cmd.Parameters.Add(New OleDbParameter("ct_crdate", Today))
            cmd.Parameters.Add(New OleDbParameter("ct_quan", line.it_qtyallc))
            cmd.Parameters.Add(New OleDbParameter("ct_moved", 0))
            ' The reference is the sales order number, which is set only for real orders, and only
            ' real orders reach allocation.
            cmd.Parameters.Add(New OleDbParameter("ct_referen", order.ih_sorder))
            cmd.Parameters.Add(New OleDbParameter("ct_account", order.ih_account))
            cmd.Parameters.Add(New OleDbParameter("ct_cost", line.it_cost))
            ' Converts the stored minor-unit price back to a decimal. For example, 12345 with 2
            ' sell decimals gives 123.45.
            cmd.Parameters.Add(New OleDbParameter("ct_sell", Convert.ToDouble(line.it_price) / (10 ^ line.selldecimals)))
            cmd.Parameters.Add(New OleDbParameter("ct_due", line.it_due))
            cmd.Parameters.Add(New OleDbParameter("ct_ref2", line.it_doc))
            cmd.Parameters.Add(New OleDbParameter("ct_time", Now.ToString("HH:mm:ss")))
            cmd.Parameters.Add(New OleDbParameter("id", line.id))


            Return cmd.ExecuteNonQuery
        End Using
    End Function

    ''' <summary>
    ''' Ensures a cstwh row exists for the product and warehouse, inserting one with only its key
    ''' columns if needed, then reads it back to get free stock. The full line quantity is allocated
    ''' when free stock is strictly greater than it, or when allocation is forced. Otherwise the
    ''' free stock is allocated. For example, free 10 and quantity 10 allocate 10, free 3 allocates
    ''' 3, and free 0 allocates nothing. Forced allocation can drive cs_freest below zero.
    ''' </summary>
    Private Function AllocateWarehouseStock(line As OrderLine, transaction As OleDbTransaction, forceAllocate As Boolean) As Integer
        Dim stockwarehouse As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim freeStock As Integer
        Dim amountToAllocate As Integer
        Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
            cmd.Transaction = transaction
            cmd.CommandText = "SELECT * FROM cstwh WHERE cs_ref = ? AND cs_whar = ?;"
            cmd.Parameters.Add(New OleDbParameter("ref", line.it_stock))
            cmd.Parameters.Add(New OleDbParameter("war", line.it_cwcode))

            Using reader As OleDbDataReader = cmd.ExecuteReader
                If reader.Read = False Then
                    cmd.Parameters.Clear()
                    cmd.CommandText = "INSERT INTO cstwh (cs_ref, cs_whar) VALUES (?,?);"
                    cmd.Parameters.Add(New OleDbParameter("ref", line.it_stock))
                    cmd.Parameters.Add(New OleDbParameter("war", line.it_cwcode))
                    cmd.ExecuteNonQuery()
                End If
            End Using
            cmd.Parameters.Clear()
            cmd.CommandText = "SELECT * FROM cstwh WHERE cs_ref = ? AND cs_whar = ?;"
            cmd.Parameters.Add(New OleDbParameter("ref", line.it_stock))
            cmd.Parameters.Add(New OleDbParameter("war", line.it_cwcode))

            Using reader As OleDbDataReader = cmd.ExecuteReader
                If reader.Read Then
                    For i2 As Integer = 0 To reader.FieldCount - 1
                        stockwarehouse.Add(reader.GetName(i2), reader.GetValue(i2).ToString)
                    Next
                End If
            End Using
        End Using

        ' Integer.Parse throws if cs_freest is empty or not a whole number.
        freeStock = Integer.Parse(stockwarehouse("cs_freest"))

        amountToAllocate = 0

        If freeStock > line.it_quan OrElse (forceAllocate) Then
            amountToAllocate = line.it_quan
        Else
            amountToAllocate = freeStock
        End If

        ' A zero or negative amount leaves the warehouse untouched, and AllocateStock then skips
        ' the line.
        If amountToAllocate > 0 Then
            Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
                cmd.Transaction = transaction
                cmd.CommandText = "UPDATE cstwh SET cs_alloc = cs_alloc + ?, cs_freest = cs_freest - ? WHERE cs_ref = ? AND cs_whar = ?;"
                cmd.Parameters.Add(New OleDbParameter("qty1", amountToAllocate))
                cmd.Parameters.Add(New OleDbParameter("qty2", amountToAllocate))
                cmd.Parameters.Add(New OleDbParameter("ref", line.it_stock))
                cmd.Parameters.Add(New OleDbParameter("war", line.it_cwcode))
                cmd.ExecuteNonQuery()
            End Using
        End If
        Return amountToAllocate
    End Function

    ''' <summary>
    ''' Adds the line quantity to the product's cn_saleord. Any exception becomes -1, and an unknown
    ''' product gives 0 rows; ConfirmLines treats both as failure.
    ''' </summary>
    Private Function UpdateStock(line As OrderLine, transaction As OleDbTransaction) As Integer
        Try
            Dim cmdText As String = "UPDATE cname SET cn_saleord = cn_saleord + ? WHERE cn_ref = ?;"
            Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
                cmd.Transaction = transaction
                cmd.CommandText = cmdText
                cmd.Parameters.Add(New OleDbParameter("qty", line.it_quan))
                cmd.Parameters.Add(New OleDbParameter("ref", line.it_stock))
                Return cmd.ExecuteNonQuery
            End Using
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Upserts the warehouse sales-order quantity. An existing row has cs_saleord increased, and a
    ''' missing one is inserted holding just this line's quantity.
    ''' </summary>
    Private Function UpdateWarehouse(line As OrderLine, transaction As OleDbTransaction) As Integer
        Dim updatingRecord As Boolean = False
        Dim check As String = "SELECT cs_saleord FROM cstwh WHERE cs_ref = ? and cs_whar = ?;"
        Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
            cmd.Transaction = transaction
            cmd.CommandText = check
            cmd.Parameters.Add(New OleDbParameter("ref", line.it_stock))
            cmd.Parameters.Add(New OleDbParameter("war", line.it_cwcode))
            Using Reader As OleDbDataReader = cmd.ExecuteReader
                updatingRecord = Reader.HasRows
            End Using
        End Using

        If updatingRecord Then
            Dim cmdText As String = "UPDATE cstwh SET cs_saleord = cs_saleord + ? WHERE cs_ref = ? AND cs_whar = ?;"
            Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
                cmd.Transaction = transaction
                cmd.CommandText = cmdText
                cmd.Parameters.Add(New OleDbParameter("qty", line.it_quan))
                cmd.Parameters.Add(New OleDbParameter("ref", line.it_stock))
                cmd.Parameters.Add(New OleDbParameter("war", line.it_cwcode))
                Return cmd.ExecuteNonQuery
            End Using
        Else
            Dim cmdText As String = "INSERT INTO cstwh(cs_ref, cs_whar, cs_saleord) VALUES (?,?,?);"
            Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
                cmd.Transaction = transaction
                cmd.CommandText = cmdText
                cmd.Parameters.Add(New OleDbParameter("ref", line.it_stock))
                cmd.Parameters.Add(New OleDbParameter("war", line.it_cwcode))
                cmd.Parameters.Add(New OleDbParameter("qty", line.it_quan))
                Return cmd.ExecuteNonQuery
            End Using
        End If
    End Function

    ''' <summary>
    ''' Adds the order's ex-VAT total to the ledger's order balance. That total is already divided
    ''' by 100 in BuildOrderFromQuotation, so it is in currency units rather than minor units.
    ''' </summary>
    Private Function AddOrderBalance(netValue As Decimal, ledger As String, transaction As OleDbTransaction) As Integer
        Dim cmdText As String = "UPDATE sname SET sn_ordrbal = sn_ordrbal + ? WHERE sn_account = ?"
        Using cmd As OleDbCommand = transaction.Connection.CreateCommand()
            cmd.Transaction = transaction
            cmd.CommandText = cmdText
            cmd.Parameters.Add(New OleDbParameter("value", netValue))
            cmd.Parameters.Add(New OleDbParameter("account", ledger))
            Return cmd.ExecuteNonQuery
        End Using
    End Function

    ''' <summary>
    ''' Public entry point that never throws. It returns "Success", or the full ToString text of any
    ''' exception, so callers must compare the result to "Success". The quote checks (found, has
    ''' lines, not on hold, no plug-in hold) all run before any database work.
    ''' </summary>
    Async Function ConfirmOrder(quoteno As Integer) As Task(Of String)
        Try
            Dim gotItems As List(Of Quote) = Nothing
            Dim gotItem As Quote = Nothing
            Dim QuoteQueryString As New Dictionary(Of String, Object)

            QuoteQueryString.Add("QuoteId", quoteno)

            ' The expand brings the lines with their product description, drops lines flagged 'D',
            ' orders lines by Sequence, and also fetches the division's ledger id and the currency
            ' record that later steps require.
            Dim response = Await _appObject.ODataHelper.GetRequestAsync(Of Quote)("Quotes", QuoteQueryString, $"?$expand=QuoteLines($expand=ProductItem($select=Description);$filter=StatusFlag ne 'D';$orderby=Sequence), Division($select=SalesLedgerId), ForeignCurrency")

            gotItems = response.Value.ToList

            If gotItems IsNot Nothing AndAlso gotItems.Count > 0 Then
                gotItem = gotItems(0)
            Else
                Throw New Exception($"Quote {quoteno} Not found")
            End If

            If gotItem.QuoteLines Is Nothing OrElse gotItem.QuoteLines.Count = 0 Then
                Throw New Exception($"Quote {quoteno} cannot be confirmed as it doesn't have any quote lines")
            End If

            If gotItem.OnHold = 1 Then
                Throw New Exception($"Quote {quoteno} cannot be confirmed as it is on hold")
            End If

            If Not String.IsNullOrEmpty(gotItem.PlugInOnHold) Then
                Throw New Exception($"Quote {quoteno} cannot be confirmed as plugin on hold is set")
            End If


            Dim scoperatingcompanycode As String = ""

            If Not String.IsNullOrEmpty(gotItem.OperatingCompanyCode) Then
                scoperatingcompanycode = gotItem.OperatingCompanyCode
            End If

            ' The delivery charge is appended as an extra quote line after the real lines, so it
            ' is priced, taxed and stocked like any other line.
            If gotItem.DeliveryChargeProductItemId IsNot Nothing Then
                gotItem.QuoteLines.Add(Await CreateDeliveryLine(gotItem))
            End If

            Dim ledgerId As String = ""

            ' Ledger precedence is the quote's target ledger, then the ledger the order was placed
            ' on, then the division's ledger.
            If Not String.IsNullOrEmpty(gotItem.TargetSalesLedger) Then
                ledgerId = gotItem.TargetSalesLedger
            ElseIf Not String.IsNullOrEmpty(gotItem.SalesLedgerOrderPlacedOnId) Then
                ledgerId = gotItem.SalesLedgerOrderPlacedOnId
            ElseIf Not String.IsNullOrEmpty(gotItem.Division.SalesLedgerId) Then
                ledgerId = gotItem.Division.SalesLedgerId
            Else
                Throw New Exception($"Quote {quoteno} doesn't have a sales ledger")
            End If

            CreateOrUpdateLedgerIfRequired(gotItem.OperatingCompanyCode, ledgerId)

            ' The option is read with an empty company code. Exactly "1" writes a sales order;
            ' anything else writes a quotation document.
            Dim outputAsOrder As Boolean = If(_appObject.ODataHelper.GetSystemOption("convert to order", "", "") = "1", True, False)

            ' The connection is created closed. The build must finish and close it before
            ' ConfirmOrderToOpera opens it for the transaction.
            Using operaConn As New OleDb.OleDbConnection(_operaConnectionString)
                Try
                    Dim order As Order = Await BuildOrderFromQuotation(operaConn, ledgerId, gotItem, outputAsOrder)
                    Dim confirmationsuccess As Boolean = ConfirmOrderToOpera(operaConn, order, gotItem, ledgerId, outputAsOrder)
                    If confirmationsuccess Then
                        Return "Success"
                    Else
                        Return "Failed"
                    End If
                Catch ex As Exception
                    Return ex.ToString
                Finally
                    If Not operaConn Is Nothing AndAlso Not operaConn.State = ConnectionState.Closed Then
                        operaConn.Close()
                    End If
                End Try
            End Using
        Catch ex As Exception
            Return ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Builds an in-memory quote line for the delivery charge from quote fields and the delivery
    ''' product. The quantity is 1 and the discount 0. Prices are scaled to minor units: a base
    ''' value of 12.5 with 2 sell decimals gives Price 1250, and the foreign price uses the quote's
    ''' foreign currency decimals instead.
    ''' </summary>
    Private Async Function CreateDeliveryLine(quote As Quote) As Task(Of QuoteLine)
        Dim newItem As New QuoteLine
        Dim DeliveryProductItem As New Product
        Dim gotItems As Product()
        Dim ProductQueryParams As New Dictionary(Of String, Object)

        ProductQueryParams.Add("OperatingCompanyCode", quote.OperatingCompanyCode)
        ProductQueryParams.Add("ProductItemId", quote.DeliveryChargeProductItemId)

        ' The product is looked up by company and product id, and the first match is used. No
        ' match throws, which ConfirmOrder returns as text.
        Dim response = Await _appObject.ODataHelper.GetRequestAsync(Of Product)("ProductItems", ProductQueryParams)
        gotItems = response.Value

        If gotItems IsNot Nothing AndAlso gotItems.Count > 0 Then
            DeliveryProductItem = gotItems(0)
        Else
            Throw New Exception($"Delivery product {quote.DeliveryChargeProductItemId} could not be found for quote {quote.QuoteId}")
        End If

        newItem.Quantity = 1
        newItem.Discount = 0

        newItem.ProductItemId = quote.DeliveryChargeProductItemId
        newItem.Description = quote.DeliveryChargeDescription
        newItem.TaxCode = quote.DeliveryChargeTaxCode
        newItem.Price = quote.DeliveryChargeBaseValue * (10 ^ DeliveryProductItem.SellDecimals)
        newItem.DecimalPrice = quote.DeliveryChargeBaseValue
        newItem.ForeignCurrencyPrice = quote.DeliveryChargeValue * (10 ^ quote.ForeignCurrencyDecimals.Value)
        newItem.DecimalForeignPrice = quote.DeliveryChargeValue
        newItem.DeliveryDue = quote.OrderDueDate
        newItem.OperatingCompanyCode = DeliveryProductItem.OperatingCompanyCode
        newItem.ExtendedDescription = DeliveryProductItem.ExtendedDescription
        newItem.UseOverallDiscount = DeliveryProductItem.UseOverallDiscount
        newItem.CostPrice = DeliveryProductItem.CostPrice
        newItem.QuantityFactor = DeliveryProductItem.QuantityFactor
        newItem.QuantityType = DeliveryProductItem.QuantityType
        newItem.QuantityDecimals = DeliveryProductItem.QuantityDecimals
        newItem.WarehouseCode = DeliveryProductItem.DefaultWarehouse
        newItem.SellDecimals = DeliveryProductItem.SellDecimals

        Return newItem
    End Function

    ''' <summary>
    ''' Reads the ledger row, rejects on-stop and dormant accounts, and fills the invoice and
    ''' delivery addresses and header defaults. It then reads the ledger's VAT country, builds the
    ''' lines, sums the totals, and finally calls SetQuoteAddressLines. Every query opens and closes
    ''' operaConn itself.
    ''' </summary>
    Private Async Function BuildOrderFromQuotation(operaConn As OleDb.OleDbConnection, ledgerId As String, quote As Quote, actualOrder As Boolean) As Task(Of Order)
        Dim newOrder As Order = New Order()
        newOrder.ih_account = ledgerId

        Dim ldata As Dictionary(Of String, String) = New Dictionary(Of String, String)

        operaConn.Open()
        Using ldatacommand = operaConn.CreateCommand
            ldatacommand.CommandText = "select sn_account, sn_name, sn_addr1, sn_addr2, sn_addr3, sn_addr4, sn_pstcode, sn_stmntac, sn_invceac, sn_desp, sn_dwar, sn_priorty," &
            "sn_region, sn_terrtry, sn_route, sn_analsys, sn_delt, sn_ntrn, sn_mtrn, sn_vrn, sn_cprfl, sn_ctry, sn_stop, sn_dormant from sname where sn_account = ?"
            ldatacommand.Parameters.Add(New OleDbParameter("1", ledgerId))
            Using reader = ldatacommand.ExecuteReader
                If reader.Read Then
                    For i As Integer = 0 To reader.FieldCount - 1
                        ldata.Add(reader.GetName(i), reader.GetValue(i).ToString)
                    Next
                End If
            End Using
        End Using

        operaConn.Close()

        ' An unknown ledger leaves ldata empty and stops the build here.
        If ldata.Keys.Count <= 0 Then
            Throw New Exception($"Ledger '{ledgerId}' not found in Opera")
        End If

        ' A blank option counts as "0", which blocks on-stop accounts. Any other value lets them
        ' through. Dormant accounts are always blocked.
        Dim stopconfirmorders As String = _appObject.ODataHelper.GetSystemOption("allow orders confirmation to on-stop accounts", quote.OperatingCompanyCode, "")
        If String.IsNullOrWhiteSpace(stopconfirmorders) Then
            stopconfirmorders = "0"
        End If

        If ldata("sn_stop") = "True" AndAlso stopconfirmorders = "0" Then

            Throw New Exception($"Unable to confirm quote {quote.QuoteId}. Ledger {ldata("sn_account")} is on stop.")
        End If

        If ldata("sn_dormant") = "True" Then
            Throw New Exception($"Unable to confirm quote {quote.QuoteId}. Ledger {ldata("sn_account")} is dormant.")
        End If

        Dim postcustomeraddress As String = _appObject.ODataHelper.GetSystemOption("post customer address for cash sales", quote.OperatingCompanyCode, "")
        Dim postcustomeraddrprefix As String = _appObject.ODataHelper.GetSystemOption("post customer address sales ledger code prefix", quote.OperatingCompanyCode, "")

        ' The contact's address is used only when the option is "1" and the ledger id starts with
        ' the configured prefix. An empty prefix matches every ledger.
        If postcustomeraddress IsNot Nothing AndAlso postcustomeraddress = "1" AndAlso
            postcustomeraddrprefix IsNot Nothing AndAlso ledgerId.StartsWith(postcustomeraddrprefix) Then
            Await PostToCustomerAddress(newOrder, quote.ContactId)
        Else
            newOrder.ih_name = ldata("sn_name")
            newOrder.ih_addr1 = ldata("sn_addr1")
            newOrder.ih_addr2 = ldata("sn_addr2")
            newOrder.ih_addr3 = ldata("sn_addr3")
            newOrder.ih_addr4 = ldata("sn_addr4")
            newOrder.ih_addpc = ldata("sn_pstcode")
        End If
        newOrder.ih_postacc = ldata("sn_account")

        ' With a statement account set, the delivery address becomes the customer's own trimmed
        ' address. The invoice name and address, and the posting account when found, switch to the
        ' statement account.
        If Not String.IsNullOrWhiteSpace(ldata("sn_stmntac")) Then
            newOrder.ih_delad1 = Trim(ldata("sn_name"))
            newOrder.ih_delad2 = Trim(ldata("sn_addr1"))
            newOrder.ih_delad3 = Trim(ldata("sn_addr2"))
            newOrder.ih_delad4 = Trim(ldata("sn_addr3"))
            newOrder.ih_delad5 = Trim(ldata("sn_addr4"))
            newOrder.ih_deladpc = Trim(ldata("sn_pstcode"))

            operaConn.Open()
            Using ldatacommand = operaConn.CreateCommand
                ldatacommand.CommandText = "select sn_account, sn_name, sn_addr1, sn_addr2, sn_addr3, sn_addr4, sn_pstcode from sname where sn_account = ?"
                ldatacommand.Parameters.Add(New OleDbParameter("1", ldata("sn_stmntac")))
                Using altleaderreader = ldatacommand.ExecuteReader
                    If altleaderreader.Read Then
                        newOrder.ih_name = altleaderreader.GetValue(1).ToString
                        newOrder.ih_addr1 = altleaderreader.GetValue(2).ToString
                        newOrder.ih_addr2 = altleaderreader.GetValue(3).ToString
                        newOrder.ih_addr3 = altleaderreader.GetValue(4).ToString
                        newOrder.ih_addr4 = altleaderreader.GetValue(5).ToString
                        newOrder.ih_addpc = altleaderreader.GetValue(6).ToString
                        newOrder.ih_postacc = ldata("sn_stmntac")
                    End If
                End Using
            End Using
            operaConn.Close()
        End If

        ' Runs after the statement-account step, so an invoice account's name and address win over
        ' it. ih_postacc is not changed here.
        If Not String.IsNullOrEmpty(ldata("sn_invceac")) Then
            operaConn.Open()
            Using ldatacommand = operaConn.CreateCommand
                ldatacommand.CommandText = "select sn_account, sn_name, sn_addr1, sn_addr2, sn_addr3, sn_addr4, sn_pstcode from sname where sn_account = ?"
                ldatacommand.Parameters.Add(New OleDbParameter("1", ldata("sn_invceac")))
                Using invoiceaccountreader = ldatacommand.ExecuteReader
                    If invoiceaccountreader.Read Then
                        newOrder.ih_name = invoiceaccountreader.GetValue(1).ToString
                        newOrder.ih_addr1 = invoiceaccountreader.GetValue(2).ToString
                        newOrder.ih_addr2 = invoiceaccountreader.GetValue(3).ToString
                        newOrder.ih_addr3 = invoiceaccountreader.GetValue(4).ToString
                        newOrder.ih_addr4 = invoiceaccountreader.GetValue(5).ToString
                        newOrder.ih_addpc = invoiceaccountreader.GetValue(6).ToString
                    End If
                End Using
            End Using
            operaConn.Close()
        End If

        ' Quote delivery details replace every delivery field, even with empty values, whenever an
        ' address block or delivery name is present.
        If Not String.IsNullOrEmpty(quote.AddressBlock) OrElse Not String.IsNullOrEmpty(quote.DeliveryName) Then
            newOrder.ih_delname = quote.DeliveryName
            newOrder.ih_delad1 = quote.DeliveryAddressLine1
            newOrder.ih_delad2 = quote.DeliveryAddressLine2
            newOrder.ih_delad3 = quote.DeliveryAddressLine3
            newOrder.ih_delad4 = quote.DeliveryAddressLine4
            newOrder.ih_delad5 = quote.DeliveryAddressLine5
            newOrder.ih_delcountry = quote.DeliveryCountry
            newOrder.ih_deladpc = quote.DeliveryPostcode
        End If

        If Not String.IsNullOrEmpty(quote.CustomerOrderReference) Then
            newOrder.ih_custref = quote.CustomerOrderReference
        End If

        If Not String.IsNullOrEmpty(quote.DeliveryNotes1) Then
            ' Only line feeds are replaced, so "Gate 2" LF "Ring bell" becomes "Gate 2,Ring bell";
            ' carriage returns stay.
            newOrder.ih_narr1 = quote.DeliveryNotes1.Replace(Char.ConvertFromUtf32(10), ",")
        End If

        If Not String.IsNullOrEmpty(quote.DeliveryNotes2) Then
            newOrder.ih_narr2 = quote.DeliveryNotes2.Replace(Char.ConvertFromUtf32(10), ",")
        End If

        newOrder.ih_quotat = quote.QuoteId
        newOrder.ih_date = Date.Today
        newOrder.ih_desp = Trim(ldata("sn_desp"))
        newOrder.ih_ignore = "N"

        If quote.OverallDiscountPercentage.HasValue Then
            newOrder.ih_odisc = quote.OverallDiscountPercentage
        End If

        ' Decides the document status ("O" or "Q") and which date and revision fields are filled.
        If actualOrder Then
            newOrder.ih_orddate = Date.Today
            newOrder.ih_docstat = "O"
            newOrder.ih_revord = ""
            newOrder.ih_prtstat = "N" ' set the default value for any NOT NULL fields
        Else
            newOrder.ih_quodate = Date.Today
            newOrder.ih_docstat = "Q"
            newOrder.ih_revquo = ""
            newOrder.ih_prtstat = "P" ' set the default value for any NOT NULL fields
        End If

        If quote.SettlementDays1.HasValue Then newOrder.ih_sdays1 = quote.SettlementDays1

        If quote.SettlementDays2.HasValue Then newOrder.ih_sdays2 = quote.SettlementDays2

        If quote.SettlementDiscountPercentage1.HasValue Then newOrder.ih_sdis1 = quote.SettlementDiscountPercentage1

        If quote.SettlementDiscountPercentage2.HasValue Then newOrder.ih_sdis2 = quote.SettlementDiscountPercentage2

        newOrder.ih_overval = 0

        ' The quote's warehouse is trimmed and wins. Otherwise the ledger default applies. If both
        ' are empty, ih_loc stays unset and BuildOrderLines falls back to "MAIN".
        If String.IsNullOrEmpty(quote.WarehouseCode) Then
            If String.IsNullOrEmpty(ldata("sn_dwar")) Then
            Else
                newOrder.ih_loc = Trim(ldata("sn_dwar"))
            End If
        Else
            newOrder.ih_loc = Trim(quote.WarehouseCode)
        End If

        ' Lines copy this priority, and ShouldAllocateStock allocates only lines with priority 0.
        newOrder.ih_priorty = ldata("sn_priorty")
        newOrder.ih_region = ldata("sn_region")

        newOrder.ih_delt = ldata("sn_delt")
        newOrder.ih_ntrn = ldata("sn_ntrn")
        newOrder.ih_mtrn = ldata("sn_mtrn")

        Dim customernameoverride As String = _appObject.ODataHelper.GetSystemOption("sopfactory temp customer name", quote.OperatingCompanyCode, "")

        ' When the option equals the literal compared here, the territory comes from the quote's
        ' QuoteXtras record; otherwise it comes from the ledger.
        If customernameoverride = "ZalneTro" Then
            Dim custext = Await _appObject.ODataHelper.GetRequestAsync(Of Models.ZalneTroQuoteXtra)("QuoteXtras", quote.QuoteId.Value, "?$Select=Territory")

            newOrder.ih_terrtry = custext.Value(0).Territory

        Else
            newOrder.ih_terrtry = ldata("sn_terrtry")
        End If

        newOrder.ih_route = ldata("sn_route")
        newOrder.ih_analsys = ldata("sn_analsys")


        ' A missing or past due date on the quote is moved to today. A numeric days-ahead option
        ' then overrides it: "3" gives today plus three days, even if the quote was due later.
        If Not quote.OrderDueDate.HasValue OrElse quote.OrderDueDate.Value < Date.Today Then
            quote.OrderDueDate = Date.Today
        End If

        Dim orderDueDateDays = _appObject.ODataHelper.GetSystemOption("Order due Date days ahead", quote.OperatingCompanyCode, "")
        If Not IsNumeric(orderDueDateDays) Then
            newOrder.ih_due = quote.OrderDueDate
        Else
            newOrder.ih_due = Date.Today.AddDays(orderDueDateDays)
        End If

        newOrder.ih_dcontr = 0
        newOrder.ih_scontr = Date.Today
        newOrder.ih_econtr = Date.Today

        ' Home currency gives rate 0, decimals 0, the multiply flag set and no ih_fcurr, which
        ' later marks the order as home currency. Foreign currency stores ForeignExchangeRate
        ' divided by 10000, so 12500 becomes 1.25.
        If Not quote.ForeignCurrency Is Nothing Then
            If quote.ForeignCurrency.HomeCurrency = 1 Then
                newOrder.ih_fcrate = 0
                newOrder.ih_fcdec = 0
                newOrder.ih_fcmult = True
            Else
                newOrder.ih_fcurr = quote.CurrencyCode
                newOrder.ih_fcrate = CDec(quote.ForeignExchangeRate) / 10000
                newOrder.ih_fcdec = quote.ForeignCurrencyDecimals
                newOrder.ih_fcmult = (quote.ForeignCurrency.Multiply = 1)
            End If
        Else
            Throw New ApplicationException($"There is no foreign currency associated with quote: {quote.QuoteId}")
        End If

        newOrder.ih_edi = False
        newOrder.ih_editx = 0
        newOrder.ih_edivn = 0
        If String.IsNullOrEmpty(quote.OrderedBy) Then
            newOrder.ih_raised = ""
        Else
            newOrder.ih_raised = quote.OrderedBy
        End If

        ' No matching vcntry row leaves country empty, and CalculateVatData then treats the ledger
        ' as home type "H".
        operaConn.Open()

        Dim country As Dictionary(Of String, String) = New Dictionary(Of String, String)

        Using command = operaConn.CreateCommand()
            command.CommandText = "Select vt_home, vt_member, vt_vatregd from vcntry where vt_country = ?"
            command.Parameters.Add(New OleDbParameter("1", ldata("sn_ctry").Trim))
            Using reader = command.ExecuteReader
                If reader.Read Then
                    For I As Integer = 0 To reader.FieldCount - 1
                        country.Add(reader.GetName(I), reader.GetValue(I).ToString)
                    Next
                End If
            End Using
        End Using

        operaConn.Close()

        ' The lines are built after the header because they copy its due date, priority, currency
        ' and warehouse.
        Dim quotelines As List(Of OrderLine) = BuildOrderLines(operaConn, quote, ldata, country, newOrder)

        If quotelines.Count > 0 Then
            newOrder.lines = quotelines
        Else
            Throw New Exception("Tried To build lines from quote but no lines were returned")
        End If

        ' Settlement totals are summed from the lines' minor-unit amounts divided by 100.
        newOrder.ih_samnt1 = quotelines.Sum(Function(x As OrderLine) (x.it_sett1 / 100))
        newOrder.ih_samnt2 = quotelines.Sum(Function(x As OrderLine) (x.it_sett2 / 100))

        ' For foreign orders, per-line values in foreign minor units are summed after rounding
        ' halves away from zero. multby rescales them to hundredths, and the exchange rate
        ' converts them to home amounts. Example: 2 decimals, lines totalling 8550 and rate 1.25.
        ' Multiplying gives 10687.5, rounded to 10688, which is 106.88. Dividing gives 6840, which
        ' is 68.40.
        If Not String.IsNullOrEmpty(newOrder.ih_fcurr) Then
            Dim OperaHyphenedLineValue As Decimal = quotelines.Sum(Function(x As OrderLine) (Math.Round(x.it_exvat - x.it_overall, 0, MidpointRounding.AwayFromZero)))
            Dim OperaHyphenedLineVat As Decimal = quotelines.Sum(Function(x As OrderLine) (Math.Round(x.it_vatval, 0, MidpointRounding.AwayFromZero)))
            newOrder.ih_fcval = OperaHyphenedLineValue
            newOrder.ih_fcvat = OperaHyphenedLineVat
            Dim multby As Double = 10 ^ (2 - quote.ForeignCurrencyDecimals)
            If newOrder.ih_fcmult = True Then
                newOrder.ih_exvat = Math.Round((OperaHyphenedLineValue * multby * newOrder.ih_fcrate), 0, MidpointRounding.AwayFromZero) / 100
                newOrder.ih_vat = Math.Round((OperaHyphenedLineVat * multby * newOrder.ih_fcrate), 0, MidpointRounding.AwayFromZero) / 100
            Else
                newOrder.ih_exvat = Math.Round((OperaHyphenedLineValue * multby / newOrder.ih_fcrate), 0, MidpointRounding.AwayFromZero) / 100
                newOrder.ih_vat = Math.Round((OperaHyphenedLineVat * multby / newOrder.ih_fcrate), 0, MidpointRounding.AwayFromZero) / 100
            End If
        Else
            newOrder.ih_fcval = ""
            newOrder.ih_fcvat = ""
            ' For home orders, the rounded line values are summed and divided by 100, so 8550
            ' gives 85.50.
            newOrder.ih_exvat = quotelines.Sum(Function(x As OrderLine) (Math.Round((x.it_exvat - x.it_overall), 0, MidpointRounding.AwayFromZero))) / 100
            newOrder.ih_vat = quotelines.Sum(Function(x As OrderLine) (Math.Round(x.it_vatval, 0, MidpointRounding.AwayFromZero))) / 100
        End If

        Await SetQuoteAddressLines(newOrder, quote)

        Return newOrder
    End Function

    ''' <summary>
    ''' Copies the order's delivery and reference fields back onto the in-memory quote, then
    ''' reshapes the order's delivery lines. foreignOrder is true when the delivery country matches,
    ''' case-insensitively, the country name of the company's home currency record.
    ''' </summary>
    Private Async Function SetQuoteAddressLines(order As Order, quote As Quote) As Task(Of Boolean)
        Dim PostQuoCustRefSetting = _appObject.ODataHelper.GetSystemOption("post quote into custref", quote.OperatingCompanyCode, "")
        If PostQuoCustRefSetting IsNot Nothing AndAlso PostQuoCustRefSetting = "1" Then

            If String.IsNullOrEmpty(order.ih_custref) Then
                ' With the option on, the quote id fills an empty customer reference.
                order.ih_custref = quote.QuoteId
            End If
        End If

        Dim foreignOrder As Boolean = False
        If order.ih_delcountry IsNot Nothing Then
            Dim homeExists = Await _appObject.ODataHelper.GetRequestAsync(Of HomeCurrency)($"HomeCurrencies?$select=Country&$filter=OperatingCompanyCode eq '{quote.OperatingCompanyCode}'&$top=1&$expand=Country($select=CountryName)")
            Dim opco As HomeCurrency() = homeExists.Value
            If opco(0).Country.CountryName.ToLower = order.ih_delcountry.ToLower Then
                foreignOrder = True
            Else
                foreignOrder = False
            End If
        Else
            foreignOrder = False
        End If
        quote.DeliveryName = order.ih_delname
        quote.DeliveryAddressLine1 = order.ih_delad1
        quote.DeliveryAddressLine2 = order.ih_delad2
        quote.DeliveryAddressLine3 = order.ih_delad3
        quote.DeliveryAddressLine4 = order.ih_delad4
        Dim addlines As Integer = 5
        ' Without a match, the quote's fifth delivery line is blanked.
        If foreignOrder Then
            quote.DeliveryAddressLine5 = order.ih_delad5
        Else
            addlines -= 1
            quote.DeliveryAddressLine5 = ""
        End If
        quote.DeliveryCountry = order.ih_delcountry
        quote.DeliveryPostcode = order.ih_deladpc

        quote.CustomerOrderReference = order.ih_custref
        quote.OrderDueDate = order.ih_due
        quote.DeliveryNotes1 = order.ih_narr1
        quote.DeliveryNotes2 = order.ih_narr2
        quote.WarehouseCode = order.ih_loc
        quote.OrderedBy = order.ih_raised

        ' A non-empty option moves the delivery lines down one and puts the delivery name first,
        ' dropping the old fifth line. For example, name "Depot" with lines A to E gives Depot, A,
        ' B, C, D.
        Dim postdeliveryname = _appObject.ODataHelper.GetSystemOption("post delivery name", quote.OperatingCompanyCode, "")
        If Not String.IsNullOrEmpty(postdeliveryname) Then
            addlines -= 1
            order.ih_delad5 = order.ih_delad4
            order.ih_delad4 = order.ih_delad3
            order.ih_delad3 = order.ih_delad2
            order.ih_delad2 = order.ih_delad1
            order.ih_delad1 = order.ih_delname
        End If
        ' Without a match, line five is then replaced by the delivery country, after any shift
        ' above.
        If Not foreignOrder Then
            order.ih_delad5 = order.ih_delcountry
        End If
        Return True
    End Function
    ''' <summary>
    ''' Fills the invoice name and address from the contact. The name is title, forename and surname
    ''' joined by spaces, plus ", " and the division name when there is one; for example "Mr Ann
    ''' Lee, Sales". A contact that is not found leaves the order fields unset.
    ''' </summary>
    Private Async Function PostToCustomerAddress(order As Order, contactId As Integer) As Task(Of Boolean)
        Dim gotItems As Contact()
        Dim gotItem As Contact
        Dim contactName As String
        Dim divisionName As String

        Dim response = Await _appObject.ODataHelper.GetRequestAsync(Of Contact)("Contacts", contactId, "?$select=Title,Forename,Surname,AddressId&$expand=Division($select=Name),Address($select=AddressLine1,AddressLine2,AddressLine3,AddressLine4,AddressLine5,Country,Postcode)")
        gotItems = response.Value

        If gotItems.Count > 0 Then
            gotItem = gotItems(0)
            contactName = String.Join(" ", gotItem.Title, gotItem.Forename, gotItem.Surname)
            divisionName = ""

            If Not gotItem.Division Is Nothing Then
                divisionName = gotItem.Division.Name
            End If

            If Not String.IsNullOrWhiteSpace(divisionName) Then
                order.ih_name = contactName & ", " & divisionName
            Else
                order.ih_name = contactName
            End If

            order.ih_addr1 = gotItem.Address.AddressLine1
            order.ih_addr2 = gotItem.Address.AddressLine2
            order.ih_addr3 = gotItem.Address.AddressLine3
            order.ih_addr4 = gotItem.Address.AddressLine4


            order.ih_addpc = gotItem.Address.Postcode
        End If
        Return True
    End Function

    ''' <summary>
    ''' Patches the quote with whichever of the order and document numbers are non-empty. With both
    ''' empty, an empty patch is sent. It returns "Success" whenever PatchRequest does not throw.
    ''' </summary>
    Public Async Function FixInternalOrderNumber(quote As Integer, ordernumer As String, documentnumber As String) As Task(Of String)
        Dim updatedItem As Quote
        Dim QuoteQueryString As New Dictionary(Of String, Object)

        If Not String.IsNullOrEmpty(ordernumer) Then
            QuoteQueryString.Add("OrderNumber", ordernumer)
        End If
        If Not String.IsNullOrEmpty(documentnumber) Then
            QuoteQueryString.Add("DocumentReference", documentnumber)
        End If

        updatedItem = _appObject.ODataHelper.PatchRequest(Of Quote)("Quotes", quote, QuoteQueryString)
        Return "Success"
    End Function

End Class
