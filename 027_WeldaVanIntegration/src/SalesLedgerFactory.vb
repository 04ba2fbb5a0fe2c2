Imports System.Data

''' <summary>
''' Sales ledger operations against the integration database. The exist, create and update hooks
''' throw until a subclass overrides them, so UpsertSalesLedger needs all three overridden.
''' </summary>
Public Class SalesLedgerFactory : Inherits AbstractFactory

    ''' <summary>
    ''' Fields match the columns named in $Select in GetListOfNewOrModifiedLedgers.
    ''' </summary>
    Public Class ModifiedSalesLedger
        Public OperatingCompanyCode As String
        Public SalesLedgerId As String
        ''' <summary>
        ''' Nullable, since either flag may be absent. A row is listed when at least one of the
        ''' two equals 1.
        ''' </summary>
        Public TempAccount As Nullable(Of Integer)
        Public ModifiedOffline As Nullable(Of Integer)
    End Class

    Public Sub New(integrationExtension As BaseIntegrationExtension)
        MyBase.New(integrationExtension.AppObject)
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing ' This class contains only functions.
    End Function

    ''' <summary>
    ''' Gets the list of sales ledgers which have either been created or updated offline
    ''' in the integration database, with values of <c>TempAccount</c> or <c>ModifiedOffline</c> of <c>1</c> respectively.
    ''' </summary>
    ''' <param name="opco">The operating company code.</param>
    ''' <returns></returns>
    Public Overridable Function GetListOfNewOrModifiedLedgers(opco As String) As List(Of ModifiedSalesLedger)

        ' Single quotes in the company code are doubled, as OData string literals need, so A'B
        ' becomes 'A''B' inside the filter.
        Dim ls_url As String = $"SalesLedgers?$Select=OperatingCompanyCode,SalesLedgerId,TempAccount,ModifiedOffline&$filter=OperatingCompanyCode eq '{Replace(opco, "'", "''")}' AND (TempAccount eq 1 OR ModifiedOffline eq 1)"
        Dim la_recList = AppObject.ODataHelper.GetRequest(Of ModifiedSalesLedger)(ls_url).Value
        Return la_recList.ToList()
    End Function
    ''' <summary>
    ''' Updates or inserts the specified sales ledger as appropriate.
    ''' </summary>
    ''' <param name="opco">The operating company code.</param>
    ''' <param name="sledgerId">The sales ledger code.</param>
    ''' <returns>
    ''' If the function is successful, it will return <c>1</c>, otherwise <c>0</c>.
    ''' </returns>
    Public Overridable Function UpsertSalesLedger(opco As String, sledgerId As String) As Integer
        ' Whichever hook runs, its result is returned unchanged.
        If DoesSalesLedgerExist(opco, sledgerId) Then
            Return UpdateSalesLedger(opco, sledgerId)
        Else
            Return CreateSalesLedger(opco, sledgerId)
        End If
    End Function

    ''' <summary>
    ''' Determines whether the sales ledger exists in the ELNORIO Evolve integration database.
    ''' </summary>
    ''' <param name="opco">The operating company code.</param>
    ''' <param name="sledgerId">The sales ledger code.</param>
    ''' <returns>
    ''' If the sales ledger exists, it returns <c>true</c>, otherwise <c>false</c>.
    ''' </returns>
    Public Overridable Function DoesSalesLedgerExist(opco As String, sledgerId As String) As Boolean
        Throw New NotImplementedException("The function 'DoesSalesLedgerExist' has not been implemented.")
    End Function

    ''' <summary>
    ''' Updates the specified sales ledger in ELNORIO Evolve.
    ''' </summary>
    ''' <param name="opco">The operating company code.</param>
    ''' <param name="sledgerId">The sales ledger code.</param>
    ''' <returns>
    ''' If the function is successful, it will return <c>1</c>, otherwise <c>0</c>.
    ''' </returns>
    Public Overridable Function UpdateSalesLedger(opco As String, sledgerId As String) As Integer
        Throw New NotImplementedException("The function 'UpdateSalesLedger' has not been implemented.")
    End Function

    ''' <summary>
    ''' Creates the specified sales ledger in ELNORIO Evolve.
    ''' </summary>
    ''' <param name="opco">The operating company code.</param>
    ''' <param name="sledgerId">The sales ledger code.</param>
    ''' <returns>
    ''' If the function is successful, it will return <c>1</c>, otherwise <c>0</c>.
    ''' </returns>
    Public Overridable Function CreateSalesLedger(opco As String, sledgerId As String) As Integer
        Throw New NotImplementedException("The function 'CreateSalesLedger' has not been implemented.")
    End Function

    ''' <summary>
    ''' Gets  the values necessary to perform a credit-check on a particular sales ledger.
    ''' </summary>
    ''' <param name="opco">The operating company code.</param>
    ''' <param name="sledgerId">The sales ledger code.</param>
    ''' <param name="requestedValue">The value of the order being placed.</param>
    ''' <returns>
    ''' This function returns a <c>CreditCheckResult</c> object which contains various properties necessary
    ''' to determine whether the account has exceeded its credit limit.
    ''' </returns>
    ''' <remarks>
    ''' By default, this function returns the result of executing the SQL
    ''' <c>select closed, onstop, balance, creditlimit from dba.sledger where opco = ? and sledgerid = ?</c>.
    ''' A clientfunction should override this function to modify this logic as required, should their
    ''' integration be different.
    ''' <para>
    ''' Note that a null credit limit implies that the account has not been setup for credit control
    ''' and no warning is returned.  It is up to the user to ensure that upon creation, the credit 
    ''' limit is set to zero for an account that should be credit checked.
    ''' </para>
    ''' </remarks>
    Public Overridable Function GetCheckCredit(opco As String, sledgerId As String, requestedValue As Decimal) As CreditCheckResult
        ' Parameters bind by position: opco first, then sledgerId.
        Dim ls_sql = "select closed, onstop, balance, creditlimit from dba.sledger where opco = ? and sledgerid = ?"
        Using dr As IDataReader = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(ls_sql, opco, sledgerId)
            ' An unknown ledger raises an error instead of returning a result with default
            ' values.
            If Not dr.Read() Then
                Throw New ArgumentException("The sales ledger " & sledgerId & " in operating company " & opco & " cannot be loaded.")
            Else
                Dim ld_limit As Decimal = 0
                Dim ld_balance As Decimal = 0
                Dim lvar_value As Object
                ' closed and onstop are compared as strings. Only "1" counts as true, and "0"
                ' or any other value means false.
                Dim ls_closed = CStr(dr.GetValue(0))
                Dim ls_onstop = CStr(dr.GetValue(1))
                lvar_value = dr.GetValue(2)
                ' Amounts are stored in hundredths, so a stored 12550 becomes 125.50. A
                ' non-numeric value, including a null, leaves 0.
                If IsNumeric(lvar_value) Then
                    ld_balance = CDec(lvar_value) / 100D
                End If
                ' A null limit leaves 0, which DisplayWarnings treats as no credit control.
                lvar_value = dr.GetValue(3)
                If IsNumeric(lvar_value) Then
                    ld_limit = CDec(lvar_value) / 100D
                End If

                ' requestedValue is passed through as given. Callers must already supply it in
                ' currency units, not hundredths.
                Dim ao_creditCheckResult As New CreditCheckResult(AppObject) With {
                    .OperatingCompany = opco,
                    .SalesLedger = sledgerId,
                    .Balance = ld_balance,
                    .RequestedValue = requestedValue,
                    .CreditLimit = ld_limit,
                    .Closed = (ls_closed = "1"),
                    .OnStop = (ls_onstop = "1")
                  }
                Return ao_creditCheckResult
            End If
        End Using

    End Function

    ''' <summary>
    ''' Ensures that a sales order may be confirmed for the specified sales ledger.
    ''' </summary>
    ''' <param name="opco">The code of the operating company.</param>
    ''' <param name="sledgerId">The code of the sales ledger.</param>
    ''' <param name="quoteNo">The quote number.</param>
    ''' <exception cref="ApplicationException">
    ''' Thrown when an sales order may not be confirmed.
    ''' </exception>
    ''' <remarks>
    ''' This function obtains the value of a quote, and invokes <c>GetCheckCredit</c>
    ''' to accumulate the required credit status for a sales ledger.  Based upon these
    ''' values, it calls the <c>EnsureSalesOrderConfirmationAllowed</c> function
    ''' of the created <c>CheckCreditResult</c>, an raises the excpetion described
    ''' if the credit status forbids the order to be confirmed.  
    ''' </remarks>
    Public Sub EnsureSalesOrderConfirmationAllowed(opco As String, sledgerId As String, quoteNo As Integer)
        ' The quote value is stored in hundredths and divided in SQL, so 50000 becomes 500, in
        ' the same units as the ledger balance.
        Dim ls_sql = "select cast(value as decimal) / 100 from dba.quotehdr where quoteno = ?"
        Dim lo_value As Object = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(ls_sql, quoteNo)
        ' Nothing (no row) or DBNull is treated as a missing quote.
        If lo_value Is Nothing OrElse TypeOf lo_value Is DBNull Then
            Throw New ArgumentException("The quote " & quoteNo & " cannot be found.")
        End If
        Dim ld_value = CDec(lo_value)
        ' The quote is looked up first, so a missing quote is reported before a missing
        ' ledger.
        Dim ao_creditCheck = GetCheckCredit(opco, sledgerId, ld_value)
        ' The decision rests with the result object. An override of GetCheckCredit that
        ' returns a subclass can change the rule.
        ao_creditCheck.EnsureSalesOrderConfirmationAllowed()
    End Sub

End Class
