' Shows one supplier's account as a read-only detail record. The record ID is split into a company
' letter and a supplier code. The company letter picks the toolkit connection, and the supplier is
' looked up by code. Its account, address, status, balance and credit fields are then copied into
' a single report row. The report is built once and reset on every load. Balance and committed are
' read from the toolkit's account history after its period and year have been positioned.
Imports WeldaVan.UI.CRM.Detail
Imports WeldaVan.DataWindow

Public Class PurchaseLedgerDetail
    Inherits BaseDetail
    Public Sub New()
        MyBase.New("pledger")
        AppObject.GetLogger.WriteLine("Creating Exchequer Purchase Ledger Detail", "detail")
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
        Return "d_detail_pledger_accountmain"
    End Function
    Public Overrides Sub Initialise(ByVal opco As String, ByVal connected As Boolean)
        MyBase.Initialise(opco, connected)

        ' When connected, the connection name is taken for this company's ledger module; when
        ' offline, only the base setup runs.
        If connected = True Then SetConnectionName(AppObject.GetPsSystem.GetConnectionName(opco, Database.ConnectionModule.Exchequer))
    End Sub


    ''' <summary>
    ''' The base argument is one ID: the first character is the company and the rest is the
    ''' supplier code. "A12345" gives {"12345", "A"}. An ID of one character or fewer gives an
    ''' empty code.
    ''' </summary>
    Protected Overrides Function GetRetrievalArguments() As IEnumerable(Of Object)
        Dim objectID As String = CStr(MyBase.GetRetrievalArguments().First)
        AppObject.GetLogger.WriteLine("ObjectID: " & objectID, "detail")

        Dim opco As String = Microsoft.VisualBasic.Left(CStr(objectID), 1)
        AppObject.GetLogger.WriteLine("Opco: " & opco, "detail")
        Dim pledgerid As String
        If objectID.Length > 1 Then pledgerid = objectID.Substring(1) Else pledgerid = ""
        AppObject.GetLogger.WriteLine("Pledgerid: " & pledgerid, "detail")

        Return {pledgerid, opco}

    End Function


    Protected Overrides Function GetNewDetailReport(parameters As Configuration.CacheManager.LoadCachedReportParameters) As DataStore
        ' Flags are cleared on the parameters before the base builds the report, so any flags
        ' passed in never reach it.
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
            ' The report is created on the first load and reused after that; Reset clears rows
            ' from an earlier load, so a failed lookup leaves it empty.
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
            Dim opco As String, pledgerid As String
            Dim dw As DataStore
            dw = GetDetailReport()
            ' Each call to GetRetrievalArguments splits the record ID again and logs it again;
            ' element 0 is the supplier code and element 1 is the company letter.
            pledgerid = GetRetrievalArguments.ElementAtOrDefault(0)
            opco = GetRetrievalArguments.ElementAtOrDefault(1)

            ' The manager for this company's connection must be the toolkit-backed manager, or
            ' DirectCast throws and the catch below logs the error.
            connection = DirectCast(AppObject.GetConnectionFactory.GetConnectionManager(AppObject.GetPsSystem.GetConnectionName(CStr(opco), Database.ConnectionModule.Exchequer)), ExchequerConnectionManager).Toolkit
            result = connection.OpenToolkit()

            ' Opening results 0 and -2 both let the load continue; any other result is logged and
            ' the report stays empty.
            If result <> 0 And result <> -2 Then
                AppObject.GetLogger.WriteLine("Open toolkit returned " & CStr(result), "detail")
                Return
            End If

            With connection

                ' The code index is set first so that GetEqual below matches the key built from
                ' the supplier code.
                .Supplier.Index = Enterprise04.TAccountIndex.accIdxCode
                Dim currentYearitem As Integer = .SystemSetup.ssCurrentYear
                Dim currentPeriod As Integer = .SystemSetup.ssCurrentPeriod

                Dim code As String = pledgerid

                result = .Supplier.GetEqual(.Supplier.BuildCodeIndex(code))

                ' A non-zero lookup result ends the load with no row inserted.
                If result <> 0 Then
                    Return
                End If

                ' InsertRow(0) appends a row; after Reset that row is row 1, which every SetItem
                ' below writes to.
                dw.InsertRow(0)

                dw.SetItem(1, "custcode", .Supplier.acCode)
                dw.SetItem(1, "company", .Supplier.acCompany)
                retrieveResult = .Supplier.acAltCode
                dw.SetItem(1, "custcode2", retrieveResult)
                retrieveResult = .Supplier.acContact
                dw.SetItem(1, "contact", retrieveResult)

                retrieveResult = .Supplier.acAddress.Street1
                dw.SetItem(1, "addr1", retrieveResult)
                retrieveResult = .Supplier.acAddress.Street2
                dw.SetItem(1, "addr2", retrieveResult)
                retrieveResult = .Supplier.acAddress.Town
                dw.SetItem(1, "addr3", retrieveResult)
                retrieveResult = .Supplier.acAddress.County
                dw.SetItem(1, "addr4", retrieveResult)
                retrieveResult = .Supplier.acAddress.PostCode
                dw.SetItem(1, "addr5", retrieveResult)

                retrieveResult = .Supplier.acPostCode
                dw.SetItem(1, "postcode", retrieveResult)
                retrieveResult = .Supplier.acEmailAddr
                dw.SetItem(1, "emailaddr", retrieveResult)
                retrieveResult = .Supplier.acPhone
                dw.SetItem(1, "phone", retrieveResult)
                retrieveResult = .Supplier.acFax
                dw.SetItem(1, "fax", retrieveResult)
                retrieveResult = .Supplier.acPhone2
                dw.SetItem(1, "phone2", retrieveResult)

                dw.SetItem(1, "accstatus", CStr(.Supplier.acAccStatus))
                dw.SetItem(1, "payterms", CStr(.Supplier.acPayTerms))

                ' The history object is positioned by period and year before its fields are read,
                ' so these assignments must come first; with current period 5 the pair is 105 and
                ' 0.
                .Supplier.acHistory.acPeriod = 100 + currentPeriod
                .Supplier.acHistory.acYear = 0
                Dim retrieveDec As Decimal = .Supplier.acHistory.acBalance

                ' The toolkit's balance is shown with its sign flipped: -200 becomes 200.
                dw.SetItem(1, "balance", CStr(retrieveDec * -1))

                ' Period 0 and year 0 are set before committed is read; committed is also shown
                ' with its sign flipped.
                .Supplier.acHistory.acPeriod = 0
                .Supplier.acHistory.acYear = 0

                Dim committed As Decimal = .Supplier.acHistory.acCommitted
                dw.SetItem(1, "committed", CStr(committed * -1))


                Dim creditLimit As Decimal = .Supplier.acCreditLimit
                dw.SetItem(1, "creditlimit", CStr(creditLimit))
                ' The second section of the format shows negatives with a trailing minus, so -250
                ' displays as 250.00-.
                dw.Modify("creditavailable.format = '#,##0.00;#,##0.00-'")
                ' This takes the shown balance and committed, which are the toolkit values
                ' flipped, from the limit. Limit 1000, shown balance 200 and committed 50 give 750.
                dw.SetItem(1, "creditavailable", CStr(creditLimit + retrieveDec + committed))

                ' Clearing the update status marks the filled row as unchanged, so the loaded
                ' values are not treated as user edits.
                dw.ResetUpdateStatus()

            End With
        Catch ex As Exception
            ' Any failure is logged and swallowed, and the report keeps whatever was written
            ' before the error.
            AppObject.GetLogger.WriteLine(ex.ToString)
        End Try
    End Sub



End Class
