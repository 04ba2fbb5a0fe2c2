' Shows one customer's account as a read-only detail record, working like the supplier detail but
' against the customer ledger. The first letter of the record ID picks the company connection, and
' the rest is looked up as a customer code. Account, address, status, balance, credit and
' sales-history fields are then copied into row 1 of the report. Balance and committed are shown
' as the toolkit returns them. Each history figure is read only after the history period and year
' have been set.
Imports WeldaVan.UI.CRM.Detail
Imports WeldaVan.DataWindow


Public Class SalesLedgerDetail
    Inherits BaseDetail

    Public Sub New()
        MyBase.New("sledger")
        AppObject.GetLogger.WriteLine("Creating Exchequer Sales Ledger Detail", "detail")
    End Sub

    Protected Overrides Function GetDependantSections() As IEnumerable(Of String)
        Return {}
    End Function

    Protected Overrides Function GetNewDetailObject() As DetailObject
        Return Nothing
    End Function
    Protected Overrides Sub SetParentRecordIds(ByVal parentAncestorDataStore As XmlApi.Ancestor)
    End Sub
    Protected Overrides Sub SetPrimaryKeys()

    End Sub

    Public Overrides Function GetDataWindowObjectName() As String
        Return "d_detail_accountmain"
    End Function
    Public Overrides Sub Initialise(ByVal opco As String, ByVal connected As Boolean)
        MyBase.Initialise(opco, connected)
        ' A connected session uses this company's ledger connection name.
        If connected = True Then SetConnectionName(AppObject.GetPsSystem.GetConnectionName(opco, Database.ConnectionModule.Exchequer))
    End Sub


    ''' <summary>
    ''' The first character is the company and the rest is the customer code, so "B900" gives
    ''' {"900", "B"}. An ID of one character or fewer gives an empty code.
    ''' </summary>
    Protected Overrides Function GetRetrievalArguments() As IEnumerable(Of Object)
        Dim objectID As String = CStr(MyBase.GetRetrievalArguments().First)
        AppObject.GetLogger.WriteLine("ObjectID: " & objectID, "detail")

        Dim opco As String = Microsoft.VisualBasic.Left(CStr(objectID), 1)
        AppObject.GetLogger.WriteLine("Opco: " & opco, "detail")
        Dim sledgerid As String
        If objectID.Length > 1 Then sledgerid = objectID.Substring(1) Else sledgerid = ""
        AppObject.GetLogger.WriteLine("Sledgerid: " & sledgerid, "detail")

        Return {sledgerid, opco}

    End Function


    Protected Overrides Function GetNewDetailReport(parameters As Configuration.CacheManager.LoadCachedReportParameters) As DataStore
        ' Flags are cleared before the base builds the report, so any flags passed in are dropped.
        parameters.Flags = Nothing

        Return MyBase.GetNewDetailReport(parameters)
    End Function
    Protected Overrides Sub _loadDetailTabItems()

    End Sub
    Public Overrides Function GetIsValid() As String
        Return "1111"
    End Function
    Public Overrides Function GetRecordsExist() As String
        Return GetIsValid()

    End Function

    Protected Overrides Sub _loadMainDetail()
        Try
            ' The report is made once and reset on every load, so each load starts with no rows.
            If _detailReport Is Nothing Then
                AppObject.GetLogger.WriteLine("Getting New Detail Report", "detail")
                _detailReport = GetNewDetailReport()
                AppObject.GetLogger.WriteLine("Created New Detail Report", "detail")
            End If

            _detailReport.Reset()

            Dim retrieveResult As String
            Dim connection As Enterprise04.Toolkit
            Dim result As Integer

            SetUserRestriction(XmlApi.UserRestriction.UserRestrictionAccessLevel.ReadOnly)

            Dim dw As DataStore
            dw = GetDetailReport()

            Dim sledgerid As String, opco As String
            ' Each call to GetRetrievalArguments splits and logs the record ID again; element 1 is
            ' the company letter and element 0 is the customer code.
            opco = GetRetrievalArguments.ElementAtOrDefault(1)
            sledgerid = GetRetrievalArguments.ElementAtOrDefault(0)

            ' DirectCast needs this company's connection manager to be the toolkit-backed one; any
            ' other type throws into the catch below.
            connection = DirectCast(AppObject.GetConnectionFactory.GetConnectionManager(AppObject.GetPsSystem.GetConnectionName(CStr(opco), Database.ConnectionModule.Exchequer)), ExchequerConnectionManager).Toolkit
            result = connection.OpenToolkit()

            ' Opening results 0 and -2 let the load continue; any other result is logged and the
            ' load ends with an empty report.
            If result <> 0 And result <> -2 Then
                AppObject.GetLogger.WriteLine("Open toolkit returned " & CStr(result), "detail")
                Return
            End If

            With connection

                ' The code index must be set before GetEqual so that the built key is matched as a
                ' customer code.
                .Customer.Index = Enterprise04.TAccountIndex.accIdxCode
                Dim currentYearitem As Integer = .SystemSetup.ssCurrentYear
                Dim currentPeriod As Integer = .SystemSetup.ssCurrentPeriod

                Dim code As String = sledgerid

                result = .Customer.GetEqual(.Customer.BuildCodeIndex(code))

                ' A successful lookup adds the single row that the SetItem calls below fill as row
                ' 1.
                If result = 0 Then
                    dw.InsertRow(0)
                End If

                dw.SetItem(1, "custcode", .Customer.acCode)
                dw.SetItem(1, "company", .Customer.acCompany)
                retrieveResult = .Customer.acAltCode
                dw.SetItem(1, "custcode2", retrieveResult)
                retrieveResult = .Customer.acContact
                dw.SetItem(1, "contact", retrieveResult)

                retrieveResult = .Customer.acAddress.Street1
                dw.SetItem(1, "addr1", retrieveResult)
                retrieveResult = .Customer.acAddress.Street2
                dw.SetItem(1, "addr2", retrieveResult)
                retrieveResult = .Customer.acAddress.Town
                dw.SetItem(1, "addr3", retrieveResult)
                retrieveResult = .Customer.acAddress.County
                dw.SetItem(1, "addr4", retrieveResult)
                retrieveResult = .Customer.acAddress.PostCode
                dw.SetItem(1, "addr5", retrieveResult)

                retrieveResult = .Customer.acPostCode
                dw.SetItem(1, "postcode", retrieveResult)
                retrieveResult = .Customer.acEmailAddr
                dw.SetItem(1, "emailaddr", retrieveResult)
                retrieveResult = .Customer.acPhone
                dw.SetItem(1, "phone", retrieveResult)
                retrieveResult = .Customer.acFax
                dw.SetItem(1, "fax", retrieveResult)
                retrieveResult = .Customer.acPhone2
                dw.SetItem(1, "phone2", retrieveResult)

                retrieveResult = .Customer.acInvoiceTo

                dw.SetItem(1, "accstatus", CStr(.Customer.acAccStatus))
                dw.SetItem(1, "payterms", CStr(.Customer.acPayTerms))

                ' The history is positioned by period and year before a figure is read; with
                ' current period 5, the balance is read at period 105, year 0.
                .Customer.acHistory.acPeriod = 100 + currentPeriod
                .Customer.acHistory.acYear = 0

                Dim retrieveDec As Decimal = .Customer.acHistory.acBalance
                ' Unlike the supplier detail, the customer's balance and committed keep the sign
                ' the toolkit returns.
                dw.SetItem(1, "balance", CStr(retrieveDec))
                .Customer.acHistory.acPeriod = 0
                .Customer.acHistory.acYear = 0

                Dim committed As Decimal = .Customer.acHistory.acCommitted
                dw.SetItem(1, "committed", CStr(committed))


                Dim creditLimit As Decimal = .Customer.acCreditLimit
                dw.SetItem(1, "creditlimit", CStr(creditLimit))
                dw.Modify("creditavailable.format = '#,##0.00;#,##0.00-'")
                ' Credit available subtracts balance and committed from the limit: limit 1000,
                ' balance 200 and committed 50 give 750, while limit 1000 and balance 1100 give
                ' -100, which displays as 100.00- under the format set above.
                dw.SetItem(1, "creditavailable", CStr((creditLimit - retrieveDec - committed)))

                ' Three sales figures come from three history positions: period 0 year 0 fills
                ' thisperiod, the same 100-plus-period pair used for balance fills thisytd, and
                ' period -99 year -1 fills lastytd.
                .Customer.acHistory.acPeriod = 0
                .Customer.acHistory.acYear = 0
                dw.SetItem(1, "thisperiod", CStr(.Customer.acHistory.acSales))
                .Customer.acHistory.acPeriod = 100 + currentPeriod
                .Customer.acHistory.acYear = 0
                dw.SetItem(1, "thisytd", CStr(.Customer.acHistory.acSales))
                .Customer.acHistory.acPeriod = -99 'Prior Year
                .Customer.acHistory.acYear = -1
                dw.SetItem(1, "lastytd", CStr(.Customer.acHistory.acSales))

                ' Marking the row as unchanged keeps the loaded values from counting as edits.
                dw.ResetUpdateStatus()

            End With
        Catch ex As Exception
            ' Errors are logged and swallowed, and any rows already written stay in the report.
            AppObject.GetLogger.WriteLine(ex.ToString)
        End Try
    End Sub
End Class
