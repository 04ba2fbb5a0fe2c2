' Creates, checks and updates customer accounts over an external accounting connection, using
' sales ledger records read through OData. Each public method opens a late-bound connection only
' if none is held, works on the customer through GetCustomer, AddCustomer and
' GetCustomerField/PutCustomerField, and, for create and update, then patches the OData record to
' clear ModifiedOffline and TempAccount. A connection passed to the constructor is shared and left
' open. One opened here is released by CleanupConnection in each Finally block, so the next call
' opens a fresh one. Creation copies defaults from a model account before the new customer is
' added.
Imports System.Runtime.InteropServices
Imports WeldaVan.Database
Imports WeldaVan.Integration.Models

Namespace Factory
    Public Class SalesLedgerFactory
        Inherits Integration.SalesLedgerFactory
        ''' <summary>
        ''' True only when the caller supplied the connection; CleanupConnection then leaves the
        ''' connection alone.
        ''' </summary>
        Private sharedConnection As Boolean = False
        ''' <summary>
        ''' Typed as Object, so every member call on it is late-bound and is resolved only when that
        ''' line runs.
        ''' </summary>
        Private _connection As Object

        ''' <summary>
        ''' Leaving connection as Nothing makes each call open and release its own connection.
        ''' </summary>
        Public Sub New(ByVal integrationExtension As IntegrationExtension, Optional connection As System.Object = Nothing)
            MyBase.New(integrationExtension)
            If connection IsNot Nothing Then
                _connection = connection
                sharedConnection = True
            End If
        End Sub

        ''' <summary>
        ''' The OData lookup runs before the Try, so a failed read leaves no connection to clean up.
        ''' If no record matches, FirstOrDefault gives Nothing, and the first member access inside
        ''' the Try fails with cleanup still running.
        ''' </summary>
        Public Overrides Function CreateSalesLedger(ByVal opco As String, ByVal sledgerId As String) As Integer
            Dim query As New Dictionary(Of String, Object)
            query.Add("OperatingCompanyCode", opco)
            query.Add("SalesLedgerId", sledgerId)
            ' The same query dictionary is reused by the patch at the end, so exactly this company
            ' and ledger id is updated.
            Dim sledger As SalesLedger = AppObject.ODataHelper.GetRequest(Of SalesLedger)("SalesLedgers", query).Value.FirstOrDefault
            Try
                If _connection Is Nothing Then
                    _connection = InitConnection.InitialiseSageConnection(opco, ConnectionModule.Sales, AppObject)
                End If

                ' Defaults read from the model account are held as strings; a value that stays
                ' blank is not written to the new account.
                Dim creditLimit As String = ""
                Dim cur As String = ""
                Dim taxCode As String = ""
                Dim deptNumber As String = ""
                Dim priceListRef As String = ""
                Dim defaultNominalCode As String = ""
                Dim analysis1 As String = ""
                Dim analysis2 As String = ""
                Dim analysis3 As String = ""
                Dim discountType As String = ""
                Dim discountRate As String = ""
                ' AndAlso skips the connection call when no model account is set. GetCustomerField
                ' takes no account id, so the reads below rely on the record this GetCustomer call
                ' selects.
                If Not String.IsNullOrWhiteSpace(sledger.ModelAccountUsed) AndAlso _connection.GetCustomer(sledger.ModelAccountUsed) Then
                    'Populate the variables from the modelled account
                    creditLimit = _connection.GetCustomerField("CREDIT_LIMIT")
                    cur = _connection.GetCustomerField("CURRENCY")
                    taxCode = _connection.GetCustomerField("DEF_TAX_CODE")
                    deptNumber = _connection.GetCustomerField("DEPT_NUMBER")
                    priceListRef = _connection.GetCustomerField("PRICE_LIST_REF")
                    defaultNominalCode = _connection.GetCustomerField("DEF_NOM_CODE")
                    analysis1 = _connection.GetCustomerField("ANALYSIS1")
                    analysis2 = _connection.GetCustomerField("ANALYSIS2")
                    analysis3 = _connection.GetCustomerField("ANALYSIS3")
                    discountType = _connection.GetCustomerField("DISCOUNT_TYPE")
                    discountRate = _connection.GetCustomerField("DISCOUNT_RATE")
                Else
                    ' Thrown inside the Try, so the Finally block still releases an owned
                    ' connection.
                    Throw New Exception("The account " & sledger.SalesLedgerId & " could not be created in Sage, please make sure it has a valid model account set.")
                End If

                ' Field calls after AddCustomer act on the new account. Each contact field is read
                ' first and written only when it differs from the ledger record, so a blank ledger
                ' value does overwrite a filled one.
                If _connection.AddCustomer(sledger.SalesLedgerId, sledger.Name) = True Then
                    If _connection.GetCustomerField("ADDRESS_1") <> sledger.AddressLine1 Then _connection.PutCustomerField("ADDRESS_1", sledger.AddressLine1)
                    If _connection.GetCustomerField("ADDRESS_2") <> sledger.AddressLine2 Then _connection.PutCustomerField("ADDRESS_2", sledger.AddressLine2)
                    If _connection.GetCustomerField("ADDRESS_3") <> sledger.AddressLine3 Then _connection.PutCustomerField("ADDRESS_3", sledger.AddressLine3)
                    If _connection.GetCustomerField("ADDRESS_4") <> sledger.AddressLine4 Then _connection.PutCustomerField("ADDRESS_4", sledger.AddressLine4)
                    If _connection.GetCustomerField("ADDRESS_5") <> sledger.Postcode Then _connection.PutCustomerField("ADDRESS_5", sledger.Postcode)
                    ' Country code is the exception: a blank ledger value never replaces what the
                    ' account already holds.
                    If _connection.GetCustomerField("COUNTRY_CODE") <> sledger.CountryCode AndAlso Not String.IsNullOrWhiteSpace(sledger.CountryCode) Then _connection.PutCustomerField("COUNTRY_CODE", sledger.CountryCode)
                    If _connection.GetCustomerField("E_MAIL") <> sledger.Email Then _connection.PutCustomerField("E_MAIL", sledger.Email)
                    If _connection.GetCustomerField("TELEPHONE") <> sledger.Telephone Then _connection.PutCustomerField("TELEPHONE", sledger.Telephone)
                    If _connection.GetCustomerField("FAX") <> sledger.Fax Then _connection.PutCustomerField("FAX", sledger.Fax)
                    ' VAT number is written without comparing, but only when the ledger has one.
                    If Not String.IsNullOrWhiteSpace(sledger.VatRegistrationCode) Then _connection.PutCustomerField("VAT_REG_NUMBER", sledger.VatRegistrationCode)

                    ' A numeric system option beats the model account's limit. For example, the
                    ' option "5000" sets CREDIT_LIMIT to 5000. A blank or non-numeric option fails
                    ' IsNumeric, so the model's limit is used if it has one.
                    If IsNumeric(AppObject.GetPsSystem.GetSystemOption("credit limit when setting up sales ledger", opco)) Then
                        _connection.PutCustomerField("CREDIT_LIMIT", AppObject.GetPsSystem.GetSystemOption("credit limit when setting up sales ledger", opco))
                    Else
                        'Credit limit
                        If Not String.IsNullOrWhiteSpace(creditLimit) Then _connection.PutCustomerField("CREDIT_LIMIT", creditLimit)
                    End If

                    'Currency
                    If Not String.IsNullOrWhiteSpace(cur) Then _connection.PutCustomerField("CURRENCY", cur)
                    'Tax type
                    If Not String.IsNullOrWhiteSpace(taxCode) Then _connection.PutCustomerField("DEF_TAX_CODE", taxCode)
                    'Department
                    If Not String.IsNullOrWhiteSpace(deptNumber) Then _connection.PutCustomerField("DEPT_NUMBER", deptNumber)
                    'Price list
                    If Not String.IsNullOrWhiteSpace(priceListRef) Then _connection.PutCustomerField("PRICE_LIST_REF", priceListRef)
                    'Nominal code
                    If Not String.IsNullOrWhiteSpace(defaultNominalCode) Then _connection.PutCustomerField("DEF_NOM_CODE", defaultNominalCode)
                    'Analysis 1
                    If Not String.IsNullOrWhiteSpace(analysis1) Then _connection.PutCustomerField("ANALYSIS1", analysis1)
                    'Analysis 2
                    If Not String.IsNullOrWhiteSpace(analysis2) Then _connection.PutCustomerField("ANALYSIS2", analysis2)
                    'Analysis 3
                    If Not String.IsNullOrWhiteSpace(analysis3) Then _connection.PutCustomerField("ANALYSIS3", analysis3)
                    'Default transaction settings
                    If Not String.IsNullOrWhiteSpace(discountType) Then _connection.PutCustomerField("DISCOUNT_TYPE", discountType)
                    ' The model-account defaults are written after the contact fields, each only
                    ' when it was non-blank on the model.
                    If Not String.IsNullOrWhiteSpace(discountRate) Then _connection.PutCustomerField("DISCOUNT_RATE", discountRate)
                Else
                    ' Reached when AddCustomer returns anything other than True. The patch below
                    ' is then skipped.
                    Throw New Exception("The account " & sledger.SalesLedgerId & " could not be processed.")
                End If

                ' Runs only after every write above succeeds. Any exception leaves the
                ' ModifiedOffline and TempAccount flags on the record unchanged.
                AppObject.ODataHelper.PatchRequest(Of SalesLedger)("SalesLedgers", query, New With {.ModifiedOffline = 0, .TempAccount = 0})

            Finally
                'Dispose any created objects depending on if connection is shared or not
                CleanupConnection()
            End Try
        End Function

        ''' <summary>
        ''' Opens the connection lazily just like the other methods. The answer comes straight from
        ''' GetCustomer and is converted to Boolean.
        ''' </summary>
        Public Overrides Function DoesSalesLedgerExist(ByVal opco As String, ByVal sledgerId As String) As Boolean
            Try
                If _connection Is Nothing Then
                    _connection = InitConnection.InitialiseSageConnection(opco, ConnectionModule.Sales, AppObject)
                End If

                ' The Return expression is evaluated before the Finally block runs, so the
                ' connection is still open during this call.
                Return _connection.GetCustomer(sledgerId)

            Finally
                'Dispose any created objects depending on if connection is shared or not
                CleanupConnection()
            End Try
        End Function

        ''' <summary>
        ''' Unlike creation, this only syncs name and contact fields. Credit limit, VAT number and
        ''' model-account defaults are not touched.
        ''' </summary>
        Public Overrides Function UpdateSalesLedger(ByVal opco As String, ByVal sledgerId As String) As Integer
            Dim query As New Dictionary(Of String, Object)
            query.Add("OperatingCompanyCode", opco)
            query.Add("SalesLedgerId", sledgerId)
            Dim sledger As SalesLedger = AppObject.ODataHelper.GetRequest(Of SalesLedger)("SalesLedgers", query).Value.FirstOrDefault
            Try
                If _connection Is Nothing Then
                    _connection = InitConnection.InitialiseSageConnection(opco, ConnectionModule.Sales, AppObject)
                End If

                ' Selects the existing account that the field reads and writes below act on.
                Dim customerFound As Object = _connection.GetCustomer(sledgerId)

                'Name
                If _connection.GetCustomerField("NAME") <> sledger.Name Then _connection.PutCustomerField("NAME", sledger.Name)
                If _connection.GetCustomerField("ADDRESS_1") <> sledger.AddressLine1 Then _connection.PutCustomerField("ADDRESS_1", sledger.AddressLine1)
                If _connection.GetCustomerField("ADDRESS_2") <> sledger.AddressLine2 Then _connection.PutCustomerField("ADDRESS_2", sledger.AddressLine2)
                If _connection.GetCustomerField("ADDRESS_3") <> sledger.AddressLine3 Then _connection.PutCustomerField("ADDRESS_3", sledger.AddressLine3)
                If _connection.GetCustomerField("ADDRESS_4") <> sledger.AddressLine4 Then _connection.PutCustomerField("ADDRESS_4", sledger.AddressLine4)
                If _connection.GetCustomerField("ADDRESS_5") <> sledger.Postcode Then _connection.PutCustomerField("ADDRESS_5", sledger.Postcode)
                ' As in creation, a blank ledger country code leaves the stored one in place.
                If _connection.GetCustomerField("COUNTRY_CODE") <> sledger.CountryCode AndAlso Not String.IsNullOrWhiteSpace(sledger.CountryCode) Then _connection.PutCustomerField("COUNTRY_CODE", sledger.CountryCode)
                If _connection.GetCustomerField("E_MAIL") <> sledger.Email Then _connection.PutCustomerField("E_MAIL", sledger.Email)
                If _connection.GetCustomerField("TELEPHONE") <> sledger.Telephone Then _connection.PutCustomerField("TELEPHONE", sledger.Telephone)
                If _connection.GetCustomerField("FAX") <> sledger.Fax Then _connection.PutCustomerField("FAX", sledger.Fax)

                ' Clears the offline and temporary flags once the contact fields are synced, using
                ' the same query as the lookup.
                AppObject.ODataHelper.PatchRequest(Of SalesLedger)("SalesLedgers", query, New With {.ModifiedOffline = 0, .TempAccount = 0})

            Finally
                'Dispose any created objects depending on if connection is shared or not
                CleanupConnection()
            End Try
        End Function

        ''' <summary>
        ''' FinalReleaseComObject drops every runtime wrapper reference to the COM object. Setting
        ''' the field to Nothing makes the next public call initialise a new connection. A shared
        ''' connection is neither released nor cleared, so the caller keeps ownership of it.
        ''' </summary>
        Private Sub CleanupConnection()
            If _connection IsNot Nothing AndAlso sharedConnection = False Then
                If Marshal.IsComObject(_connection) Then Marshal.FinalReleaseComObject(_connection)
                _connection = Nothing
            End If
        End Sub

    End Class
End Namespace
