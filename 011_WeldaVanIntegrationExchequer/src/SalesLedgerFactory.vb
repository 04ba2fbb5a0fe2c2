' Copies sales ledger records from the OData service into Exchequer customer accounts through the
' Exchequer toolkit. Each public method opens its own ExchequerToolkit connection for the
' operating company, refreshes system setup and works on the Customer object. CreateSalesLedger
' reads the ledger over OData and fills a new account from it. It adds extra fields from a SQL
' query chosen by the "sopfactory temp customer name" option, saves the account, and only then
' patches TempAccount and ModifiedOffline back to 0. UpdateSalesLedger never touches Exchequer and
' only clears those two flags over OData.
Imports System.Runtime.Caching
Imports System.Windows.Forms
Imports Enterprise04
Imports WeldaVan.Core
Imports WeldaVan.Core.SqlData
Imports WeldaVan.Integration.Exchequer.Models
Imports WeldaVan.Integration.Models

Public Class SalesLedgerFactory
    Inherits Integration.SalesLedgerFactory

    ''' <summary>
    ''' Passed to CurrencyConverter as its log section.
    ''' </summary>
    Private Const LOG_SECTION = "salesledgerfactory"
    ''' <summary>
    ''' The "sopfactory temp customer name" option is compared against these four constants to pick
    ''' the extra SQL query in CreateSalesLedger; a value matching none of them leaves the extra
    ''' fields as Add() left them.
    ''' </summary>
    Private Const BelrovoCompanyName As String = "Contoso Power Systems"
    Private Const VellerixCompanyName As String = "Fabrikam Works"
    Private Const JalreRelCompanyName As String = "Tailspin Foods Group"
    Private Const MAIxnezoCompanyName As String = "Wingtip Family Traders"

    ''' <summary>
    ''' Set only in the Vellerix branch and rebuilt on each such call around that call's toolkit, so
    ''' it is not meant for use after the Using block ends.
    ''' </summary>
    Private _currencyConverter As CurrencyConverter

    Sub New(integrationExtension As IntegrationExtension)
        MyBase.New(integrationExtension)
    End Sub

    ''' <summary>
    ''' Looks the option up for the given operating company, passing an empty string as the third
    ''' argument.
    ''' </summary>
    Private Function GetSystemOption(optionName As String, OperatingCompany As String) As String
        Return AppObject.ODataHelper.GetSystemOption(optionName, OperatingCompany, "")
    End Function

    ''' <summary>
    ''' A connect result other than 1 is treated as failure and thrown. A GetEqual result of 0 on
    ''' the code index means a matching customer exists. Returning inside Using still disposes the
    ''' toolkit.
    ''' </summary>
    Public Overrides Function DoesSalesLedgerExist(opco As String, sledgerId As String) As Boolean
        Using exchequerToolkit As New ExchequerToolkit(AppObject)
            Dim result As Long = exchequerToolkit.ConnectExchequerTransaction(opco)
            If result <> 1 Then
                Throw New ApplicationException("Failed To connect To Exchequer, result " & result)
            End If
            With exchequerToolkit.Toolkit
                .SystemSetup.Refresh()
                With .Customer
                    .Index = TAccountIndex.acIdxCode
                    result = .GetEqual(.BuildCodeIndex(sledgerId))
                    Return result = 0
                End With
            End With
        End Using
    End Function

    Public Overrides Function CreateSalesLedger(opco As String, sledgerId As String) As Integer
        Dim routeParams As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
        routeParams.Add("OperatingCompanyCode", opco)
        routeParams.Add("SalesLedgerId", sledgerId)

        ' This record is used without a null check, so the ledger must already exist in the OData
        ' service before this is called.
        Dim salesLedger As SalesLedger = AppObject.ODataHelper.GetRequest(Of SalesLedger)("SalesLedgers", routeParams).Value.FirstOrDefault()

        ' Read before connecting; its value decides which company-specific query runs after the
        ' standard fields are filled.
        Dim belrovoCustomer_udfName As String = GetSystemOption("sopfactory temp customer name", opco)

        Dim extraInfos As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
        Dim result As Integer

        Dim useForeignCurrencies As Boolean
        Using exchequerToolkit As New ExchequerToolkit(AppObject)
            Dim exchequerResult = exchequerToolkit.ConnectExchequerTransaction(opco)
            If exchequerResult <> 1 Then
                Throw New ApplicationException($"Failed To connect To Exchequer, result {exchequerResult}")
            End If

            Dim toolkit As IToolkit3 = exchequerToolkit.Toolkit

            toolkit.SystemSetup.Refresh()

            useForeignCurrencies = toolkit.SystemSetup.ssCurrencyVersion <> 0
            Dim account As IAccount = toolkit.Customer

            ' The version number decides where the country is written further down.
            Dim exchVersion As Integer = ExchequerImportItem.GetExchVersion(toolkit)

            ' Searching by the our-ref index finds a match when GetEqual returns 0, and that
            ' throws an ArgumentException, so a repeated create fails instead of overwriting the
            ' existing account.
            account.Index = TAccountIndex.acIdxOurRef
            result = account.GetEqual(account.BuildOurCodeIndex(sledgerId))
            If result = 0 Then
                Throw New ArgumentException($"Couldn't create the sledger with id {sledgerId} as it already exists in exchequer")
            Else
                'Else add the information to a new Customer
                account = account.Add()
                If account Is Nothing Then
                    Throw New ApplicationException($"Unable to get object creation for sledgerid {sledgerId}. We will try creating again on the next sledger import.")
                Else
                    account.acCode = salesLedger.SalesLedgerId
                    account.acCompany = salesLedger.Name
                    account.acAddress.Lines(1) = salesLedger.AddressLine1
                    account.acAddress.Lines(2) = salesLedger.AddressLine2
                    account.acAddress.Lines(3) = salesLedger.AddressLine3
                    account.acAddress.Lines(4) = salesLedger.AddressLine4
                    account.acPostCode = salesLedger.Postcode
                    account.acPhone = salesLedger.Telephone
                    account.acFax = salesLedger.Fax
                    account.acEmailAddr = salesLedger.Email
                    account.acCreditLimit = salesLedger.CreditLimit
                    account.acLocation = salesLedger.DefaultWarehouseId
                    account.acVATRegNo = salesLedger.VatRegistrationCode

                    ' GL, cost centre and department are only assigned when the ledger supplies
                    ' them, otherwise whatever Add() set stays in place.
                    If salesLedger.ExchequerGeneralLedgerCode.HasValue Then
                        account.acSalesGL = salesLedger.ExchequerGeneralLedgerCode
                    End If
                    If Not salesLedger.ExchequerCostCenterCode Is Nothing Then
                        account.acCostCentre = salesLedger.ExchequerCostCenterCode
                    End If
                    If Not salesLedger.ExchequerDepartmentCode Is Nothing Then
                        account.acDepartment = salesLedger.ExchequerDepartmentCode
                    End If

                    If exchVersion >= 800 Then
                        With CObj(toolkit.SystemSetup)
                            If Not String.IsNullOrWhiteSpace(salesLedger.CountryCode) Then
                                Dim ix As Object = .ssCountryList.IndexOf(0, salesLedger.CountryCode)
                                ' Fallback order, for example with CountryCode "XX" not in the
                                ' list: IndexOf gives below 1, the home currency's country code
                                ' for this company is tried next, and if that is blank or also
                                ' missing the literal "GB" is looked up.
                                If ix < 1 Then
                                    Dim _favouriteCurrency As HomeCurrency = AppObject.ODataHelper.GetRequest(Of HomeCurrency)("HomeCurrencies", opco, "").Value.FirstOrDefault()
                                    If Not String.IsNullOrWhiteSpace(_favouriteCurrency?.CountryCode) Then
                                        ix = .ssCountryList.IndexOf(0, _favouriteCurrency.CountryCode)
                                    End If
                                    If ix < 1 Then ix = .ssCountryList.IndexOf(0, "GB")
                                End If
                                Dim c = .ssCountryList.clCountry(ix)
                                CObj(account.acAddress).Country = c
                            End If
                            account.acAddress.Lines(5) = salesLedger.AddressLine5
                        End With
                    Else
                        account.acAddress.Lines(5) = salesLedger.Country
                    End If

                    ' We need to get the customer_udf value and transactions for setting the remaining values
                    If belrovoCustomer_udfName = BelrovoCompanyName Then
                        Dim SQL_Belrovo_SalesLedger_UDF As String = My.Resources.SQL_Belrovo_SalesLedger_UDF
                        Dim reader = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(SQL_Belrovo_SalesLedger_UDF, opco, sledgerId)
                        If reader.Read() Then
                            account.acUserDef1 = GetString(reader.GetValue(0))
                            account.acUserDef2 = GetString(reader.GetValue(1))
                            account.acUserDef3 = GetString(reader.GetValue(2))
                            account.acUserDef4 = GetString(reader.GetValue(3))
                            CObj(account).acUserDef5 = GetString(reader.GetValue(4))
                            CObj(account).acUserDef6 = GetString(reader.GetValue(5))
                            CObj(account).acUserDef7 = GetString(reader.GetValue(6))
                            CObj(account).acUserDef8 = GetString(reader.GetValue(7))
                            CObj(account).acUserDef9 = GetString(reader.GetValue(8))
                            CObj(account).acUserDef10 = GetString(reader.GetValue(9))
                        End If
                    ElseIf belrovoCustomer_udfName = VellerixCompanyName Then
                        Dim SQL_Vellerix_SalesLedger As String = My.Resources.SQL_Vellerix_SalesLedger
                        Dim reader = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(SQL_Vellerix_SalesLedger, opco, sledgerId)
                        If reader.Read() Then
                            ' The converter maps the currency code text in column 0 to an
                            ' Exchequer currency number using this call's toolkit.
                            _currencyConverter = New CurrencyConverter(exchequerToolkit.Toolkit, Nothing, LOG_SECTION)
                            account.acCurrency = _currencyConverter.Ps_currencycode_to_exch_currencyno(GetString(reader.GetValue(0)))
                            account.acVATCode = GetString(reader.GetValue(1))
                            Dim finAccount = GetString(reader.GetValue(1))
                            account.acDiscountBand = GetString(reader.GetValue(2))
                            account.acUserDef1 = GetString(reader.GetValue(3))
                            account.acUserDef4 = GetString(reader.GetValue(4))
                            ' Non-empty GL, cost centre and department columns here override the
                            ' values set earlier from the OData record; CInt throws if the GL text
                            ' is not numeric.
                            If Not String.IsNullOrEmpty(GetString(reader.GetValue(5))) Then
                                account.acSalesGL = CInt(GetString(reader.GetValue(5)))
                            End If
                            If Not String.IsNullOrEmpty(GetString(reader.GetValue(6))) Then
                                account.acCostCentre = GetString(reader.GetValue(6))
                            End If
                            If Not String.IsNullOrEmpty(GetString(reader.GetValue(7))) Then
                                account.acDepartment = GetString(reader.GetValue(7))
                            End If

                            ' Only the text "1" in column 9 marks an EC member and sets delivery
                            ' terms from column 10 and mode of transport from column 11; any other
                            ' value leaves those settings untouched.
                            Dim ec = GetString(reader.GetValue(9))
                            If ec = "1" Then
                                account.acECMember = True
                                account.acSSDDeliveryTerms = GetString(reader.GetValue(10))
                                If Not String.IsNullOrEmpty(GetString(reader.GetValue(11))) Then
                                    account.acSSDModeOfTransport = CInt(GetString(reader.GetValue(11)))
                                End If
                            End If
                        End If
                    ElseIf belrovoCustomer_udfName = MAIxnezoCompanyName Then
                        ' Fills area, account type and user-defined field 5 from the first row's
                        ' columns 0 to 2.
                        Dim SQL_MAIxnezo_SalesLedger_UDF As String = My.Resources.SQL_MAIxnezo_SalesLedger_UDF
                        Dim reader = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(SQL_MAIxnezo_SalesLedger_UDF, opco, sledgerId)
                        If reader.Read() Then
                            account.acArea = GetString(reader.GetValue(0))
                            account.acAccType = GetString(reader.GetValue(1))
                            CObj(account).acUserDef5 = GetString(reader.GetValue(2))
                        End If
                    ElseIf belrovoCustomer_udfName = JalreRelCompanyName Then
                        ' This branch runs the SQL_Inform_SalesLedger_UDF resource and sets
                        ' user-defined fields 1 and 2 from its first row.
                        Dim SQL_Inform_SalesLedger_UDF As String = My.Resources.SQL_Inform_SalesLedger_UDF
                        Dim reader = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader(SQL_Inform_SalesLedger_UDF, opco, sledgerId)
                        If reader.Read() Then
                            account.acUserDef1 = GetString(reader.GetValue(0))
                            account.acUserDef2 = GetString(reader.GetValue(1))
                        End If
                    End If

                    With account
                        ' Save() returning 0 is treated as success. Only then are TempAccount and
                        ' ModifiedOffline cleared over OData, so a failed save leaves both flags
                        ' as they were and raises an exception.
                        result = .Save()
                        If result = 0 Then
                            Dim patchAttributes As New Dictionary(Of String, Object) From {
                                {"TempAccount", 0},
                                {"ModifiedOffline", 0}
                            }

                            AppObject.ODataHelper.PatchRequest(Of SalesLedger)("SalesLedgers", routeParams, patchAttributes)
                        Else
                            'An error occurred 
                            Throw New ApplicationException($"Failed to create address for sledger {sledgerId}. Returned {result}")
                        End If
                    End With
                End If
            End If
        End Using
    End Function

    ''' <summary>
    ''' Turns Nothing into an empty string and anything else into its ToString text; a DBNull column
    ''' value yields an empty string through DBNull's own ToString, which the String.IsNullOrEmpty
    ''' checks above rely on.
    ''' </summary>
    Private Function GetString(obj As Object) As String
        If obj IsNot Nothing Then
            Return obj.ToString
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Never opens Exchequer. It fetches the ledger, sets both flags to 0 on the fetched object,
    ''' and sends the whole object back in the patch request, so the ledger must exist just as in
    ''' CreateSalesLedger.
    ''' </summary>
    Public Overrides Function UpdateSalesLedger(opco As String, sledgerId As String) As Integer
        Dim routeParams As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
        routeParams.Add("OperatingCompanyCode", opco)
        routeParams.Add("SalesLedgerId", sledgerId)

        Dim salesLedger As SalesLedger = AppObject.ODataHelper.GetRequest(Of SalesLedger)("SalesLedgers", routeParams).Value.FirstOrDefault()
        salesLedger.TempAccount = 0
        salesLedger.ModifiedOffline = 0

        AppObject.ODataHelper.PatchRequest(Of SalesLedger)("SalesLedgers", routeParams, salesLedger)
    End Function

End Class
