' Imports customers or suppliers from a source report into company, address and division records,
' and then imports their contacts through the subclass. The subclass's ledger type decides whether
' customers or suppliers are imported. Start loads the operating company's foreign currency codes
' and checks that a company type, role code and account manager are set before handing over to the
' base list processing, which calls ProcessRow for each row. ProcessRow creates whichever of
' company, address and division is missing, in that order, so the new company and address numbers
' can be written onto the division. It then clears the four shared detail objects. When the list
' finishes, the detail objects are disposed, and OnFinished marks single-division companies whose
' division was created since the run started.
Imports WeldaVan.DataWindow
Imports WeldaVan.UI.ErrorHandler

Namespace Common
''' <summary>
''' Subclasses supply the ledger type and the contact import; the rest here is shared by the
''' customer and supplier imports.
''' </summary>
Public MustInherit Class DivisionImportItem
    Inherits ProcessListItem

    ''' <summary>
    ''' Created lazily by the properties below and cleared by ProcessRow after every row. Disposed
    ''' and set to Nothing when the list finishes, so the next access builds a fresh object.
    ''' </summary>
    Private io_companyDetail As XmlApi.Company
    Private io_divisionDetail As XmlApi.Division
    Private io_addressDetail As XmlApi.Address
    Private io_contactDetail As XmlApi.Contact

    '
    ' Keep a list of the valid foreign currencies.
    '
    Private io_currencies As Dictionary(Of String, String)

    ''' <summary>
    ''' Called by ProcessRow only after ImportCompanyDivision returns zero or more; its return value
    ''' does not change the row result.
    ''' </summary>
    Public MustOverride Function ImportContacts(ai_row As Integer) As Long
    ''' <summary>
    ''' Chooses the source report, title, ledger column and ledger field name; a value other than
    ''' Sales or Purchase makes GetNewSourceReport throw.
    ''' </summary>
    Public MustOverride Function GetLedgerType() As DivisionImportLedger

    Public Sub New(appObject As App)
        MyBase.New(appObject)

    End Sub

    ''' <summary>
    ''' Retrieve the store that contains the list of customers/suppliers that are already present in Prospect,
    ''' but not in Opera.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function GetNewSourceReport() As DataStore
        Dim ldw_store As DataStore

        ' Sales reads the missing-customers report and Purchase reads the missing-suppliers
        ' report, both bound to the application object.
        Select Case Me.GetLedgerType()
            Case DivisionImportLedger.Sales
                ldw_store = New DataStore("d_divimport_missingcustomers", MyBase.AppObject)
            Case DivisionImportLedger.Purchase
                ldw_store = New DataStore("d_divimport_missingsuppliers", MyBase.AppObject)
            Case Else ' Shouldn't ever come up.
                Throw New InvalidOperationException("The Ledger Type has not been set.")
        End Select

        Return ldw_store

    End Function

    Public Overrides Function GetTitle() As String

        ' Set the title depending on whether we are doing customers or suppliers.

        Select Case Me.GetLedgerType()
            Case DivisionImportLedger.Sales
                Return "Customer Import"
            Case DivisionImportLedger.Purchase
                Return "Supplier Import"
            Case Else
                ' Any other ledger type still gets a title here, even though GetNewSourceReport
                ' throws for it.
                Return "Division Import"
        End Select

    End Function

    ''' <summary>
    ''' Splits on single spaces and fills the three ByRef parts by word count. One word is a
    ''' surname, two are forename and surname, and three or more start with a title, with every word
    ''' from the fourth on appended to the surname. Returns 1 after a split. Two spaces in a row
    ''' produce an empty part, which counts as a word.
    ''' </summary>
    Protected Overridable Function SplitName(as_fullName As String,
                           ByRef as_title As String,
                           ByRef as_foreName As String,
                           ByRef as_surname As String) As Long

        ' Split a full name into its separate parts.

        Dim lAr_parts() As String = Split(as_fullName, " ")
        Dim ll_numparts As Long = lAr_parts.Count
        ' With no parts at all the caller gets an empty title and forename, surname "?" and -1.
        If ll_numparts < 1 Then
            as_title = ""
            as_foreName = ""
            as_surname = "?"
            Return -1
        End If

        Select Case ll_numparts
            Case 1
                as_title = ""
                as_foreName = ""
                as_surname = lAr_parts(0)
            Case 2
                as_title = ""
                as_foreName = lAr_parts(0)
                as_surname = lAr_parts(1)
            Case 3
                as_title = lAr_parts(0)
                as_foreName = lAr_parts(1)
                as_surname = lAr_parts(2)
            Case Else
                as_title = lAr_parts(0)
                as_foreName = lAr_parts(1)
                as_surname = lAr_parts(2)

                ' Add remaining parts (if any) to the surname.
                Dim ll_count As Long
                ' Example: "Mr John Paul Smith Jones" has five parts, so the loop runs for 4 and
                ' 5, appending parts(3) and parts(4) to "Paul" to give surname "Paul Smith Jones".
                For ll_count = 4 To ll_numparts
                    as_surname = as_surname & " " & lAr_parts(ll_count - 1)
                Next ll_count
        End Select

        Return 1

    End Function

    ''' <summary>
    ''' Same rules as SplitName, but Shared so it can be called without an instance, and not
    ''' overridable.
    ''' </summary>
    Public Shared Function StandardSplitName(as_fullName As String,
                             ByRef as_title As String,
                             ByRef as_foreName As String,
                             ByRef as_surname As String) As Long

        ' Split a full name into its separate parts.

        Dim lAr_parts() As String = Split(as_fullName, " ")
        Dim ll_numparts As Long = lAr_parts.Count
        If ll_numparts < 1 Then
            as_title = ""
            as_foreName = ""
            as_surname = "?"
            Return -1
        End If

        Select Case ll_numparts
            Case 1
                as_title = ""
                as_foreName = ""
                as_surname = lAr_parts(0)
            Case 2
                as_title = ""
                as_foreName = lAr_parts(0)
                as_surname = lAr_parts(1)
            Case 3
                as_title = lAr_parts(0)
                as_foreName = lAr_parts(1)
                as_surname = lAr_parts(2)
            Case Else
                as_title = lAr_parts(0)
                as_foreName = lAr_parts(1)
                as_surname = lAr_parts(2)

                ' Add remaining parts (if any) to the surname.
                Dim ll_count As Long
                ' Example: "Dr Ann de Vries" gives title "Dr", forename "Ann" and surname "de
                ' Vries".
                For ll_count = 4 To ll_numparts
                    as_surname = as_surname & " " & lAr_parts(ll_count - 1)
                Next ll_count
        End Select

        Return 1

    End Function

    ''' <summary>
    ''' Created on first read so ProcessRow and GetCompanyNumber can use it without a null check;
    ''' after cleanup the next read makes a new one.
    ''' </summary>
    Public ReadOnly Property Company As WeldaVan.XmlApi.Company
        Get
            If io_companyDetail Is Nothing Then io_companyDetail = New WeldaVan.XmlApi.Company
            Return io_companyDetail
        End Get
    End Property

    Public ReadOnly Property Division As WeldaVan.XmlApi.Division
        Get
            If io_divisionDetail Is Nothing Then io_divisionDetail = New WeldaVan.XmlApi.Division
            Return io_divisionDetail
        End Get
    End Property

    Public ReadOnly Property Address As WeldaVan.XmlApi.Address
        Get
            If io_addressDetail Is Nothing Then io_addressDetail = New WeldaVan.XmlApi.Address
            Return io_addressDetail
        End Get
    End Property

    Public ReadOnly Property Contact As WeldaVan.XmlApi.Contact
        Get
            If io_contactDetail Is Nothing Then io_contactDetail = New WeldaVan.XmlApi.Contact
            Return io_contactDetail
        End Get
    End Property

    ''' <summary>
    ''' Loads the currency list first because ImportCompanyDivision checks each row's currency
    ''' against it. Any missing setting reports an error and returns without calling MyBase.Start,
    ''' so no rows are processed. Exceptions, including a failed currency retrieval or a duplicate
    ''' code, are sent to OnError instead of propagating.
    ''' </summary>
    Public Overrides Sub Start()
        Try

            LoadForeignCurrencies()

            ' Check that a company type and role code are specified.

            If GetIntegrationItemSettings.CompanyType Is Nothing OrElse
               Me.GetIntegrationItemSettings.CompanyType.Key = "" Then
                MyBase.OnError(New InvalidOperationException("Company type has not been specified."))
                Exit Sub
            End If

            If GetIntegrationItemSettings.RoleCode Is Nothing OrElse
               Me.GetIntegrationItemSettings.RoleCode.Key = "" Then
                MyBase.OnError(New InvalidOperationException("Role code has not been specified."))
                Exit Sub
            End If

            If GetIntegrationItemSettings.AccountManager Is Nothing OrElse
               Me.GetIntegrationItemSettings.AccountManager.Key = "" Then
                MyBase.OnError(New InvalidOperationException("Account Manager has not been specified."))
                Exit Sub
            End If

            ' Reached only when all three settings carry a non-empty key.
            MyBase.Start()

        Catch ex As Exception
            MyBase.OnError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns 1 when ImportCompanyDivision returns zero or more, and 0 otherwise; contacts are
    ''' imported only in the first case.
    ''' </summary>
    Public Overrides Function ProcessRow(ai_row As Integer) As Long

        ' Note, this function gets called when in a transaction.

        ' Import the company, division. A row that fails returns 0, so it is skipped without
        ' stopping the list.
        Dim ll_result As Long = 0
        If Me.ImportCompanyDivision(ai_row) >= 0 Then
            Me.ImportContacts(ai_row)
            ll_result = 1
        End If
        ' Cleared whether or not the row succeeded, so nothing loaded for this row is carried into
        ' the next one.
        Me.Company.ClearData()
        Me.Division.ClearData()
        Me.Address.ClearData()
        Me.Contact.ClearData()

        Return ll_result

    End Function

    ''' <summary>
    ''' Rebuilds the currency lookup on each Start from the operating company's rows; only the keys
    ''' are used and every value is blank. The blank key is added first, so a retrieved blank code,
    ''' or any code appearing twice, makes Dictionary.Add throw.
    ''' </summary>
    Private Sub LoadForeignCurrencies()

        io_currencies = New Dictionary(Of String, String)
        io_currencies.Add("", "") ' Add a blank.

        Using ldw_currencies As New DataStore("d_admin_fcurrency")
            ' Doubles each single quote so the operating company stays one SQL string literal,
            ' e.g. O'X becomes O''X.
            ldw_currencies.AddSelectCriteria("opco_code = '" & Replace(MyBase.OperatingCompany, "'", "''") & "'")

            Dim ll_retrieve As Long
            ll_retrieve = ldw_currencies.Retrieve()

            ' A negative Retrieve result throws; Start catches it and reports it through OnError.
            If ll_retrieve < 0 Then
                Throw New InvalidOperationException("Failed to retrieve the list of foreign currencies.")
            End If

            Dim ll_rowCount As Integer = ldw_currencies.RowCount

            ' DataStore rows are numbered from 1, so the loop runs 1 to RowCount and skips
            ' entirely on zero rows.
            For ll_row = 1 To ll_rowCount
                io_currencies.Add(ldw_currencies.GetItem(ll_row, "fcurrcode"), "")
            Next

        End Using

    End Sub

    ''' <summary>
    ''' Disposes each detail object that was created and sets its field to Nothing, so a later
    ''' property read starts a new one.
    ''' </summary>
    Private Sub CleanupDivisionImport()
        If Not io_companyDetail Is Nothing Then
            io_companyDetail.Dispose()
            io_companyDetail = Nothing
        End If

        If Not io_divisionDetail Is Nothing Then
            io_divisionDetail.Dispose()
            io_divisionDetail = Nothing
        End If

        If Not io_contactDetail Is Nothing Then
            io_contactDetail.Dispose()
            io_contactDetail = Nothing
        End If

        If Not io_addressDetail Is Nothing Then
            io_addressDetail.Dispose()
            io_addressDetail = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Reads the number from the first company row. Returns -1 when there is no row or the value is
    ''' not numeric, e.g. "" or Nothing, while "42" gives 42. ImportCompanyDivision treats any value
    ''' below 1 as no company.
    ''' </summary>
    Protected Overridable Function GetCompanyNumber() As Long
        If Me.Company.RowCount < 1 Then Return -1
        Dim ls_compNo As String = Me.Company.GetItem(1, "company_compno")
        If IsNumeric(ls_compNo) Then
            Return CLng(ls_compNo)
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Same rule as GetCompanyNumber, applied to the address number in the first address row.
    ''' </summary>
    Protected Overridable Function GetAddressNumber() As Long
        If Me.Address.RowCount < 1 Then Return -1
        Dim ls_addrNo As String = Me.Address.GetItem(1, "address_addrno")
        If IsNumeric(ls_addrNo) Then
            Return CLng(ls_addrNo)
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Same rule as GetCompanyNumber, applied to the division number in the first division row.
    ''' </summary>
    Protected Overridable Function GetDivisionNumber() As Long
        If Me.Division.RowCount < 1 Then Return -1
        Dim ls_divNo As String = Me.Division.GetItem(1, "division_divno")
        If IsNumeric(ls_divNo) Then
            Return CLng(ls_divNo)
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Creates whichever of company, address and division is missing, in that order, because the
    ''' division row needs the company and address numbers. Each new record is saved at once and its
    ''' number re-read. An unknown currency or a save not returning 1 reports an error and returns
    ''' -1. Otherwise the result is the last Save result, or 0 when nothing had to be created.
    ''' </summary>
    Public Overridable Function ImportCompanyDivision(ai_row As Integer) As Long
        ' Note this function will be called from within a transaction.

        ' import the company, division.

        ' Get the company type and role code.
        Dim ls_companyType As String
        Dim ls_roleCode As String
        Dim ls_accountMgr As String

        ls_companyType = Me.GetIntegrationItemSettings.CompanyType.Key
        ls_roleCode = Me.GetIntegrationItemSettings.RoleCode.Key
        ' Start already rejects an empty account manager key, so this default applies only when
        ' the method runs without that check.
        If Me.GetIntegrationItemSettings.AccountManager.Key Is Nothing OrElse Me.GetIntegrationItemSettings.AccountManager.Key = "" Then
            ls_accountMgr = "_*_" ' Default account manager for new records
        Else
            ls_accountMgr = Me.GetIntegrationItemSettings.AccountManager.Key
        End If

        Dim ls_ledgerId As String ' Customer or supplier ledger id.
        Dim ls_foreignCurrency As String ' Foreign currency.

        ' Extract customer or supplier id from source report,
        ls_ledgerId = Me.GetLedgerId()
        ls_foreignCurrency = Me.SourceReport.GetItem(1, "currencycode")
        Dim ls_opco As String = Me.SourceReport.GetItem(1, "opco")

        ' Is the foreign currency code valid?
        If ls_foreignCurrency <> "" Then
            If Not io_currencies.ContainsKey(ls_foreignCurrency) Then
                MyBase.OnError(New InvalidOperationException("The currency '" & ls_foreignCurrency & "' doesn't exist in the foreign currencies list."))
                Return -1
            End If
        End If

        ' See if a company exists.
        Dim ll_retrieve As Long
        Dim ll_companyNo As Long

        ll_companyNo = Me.GetCompanyNumber()

        ' Look for company.
        ' If company doesn't exist, create a new company.
        If ll_companyNo < 1 Then
            ll_retrieve = Me.Company.NewRecord

            ll_retrieve = Me.Company.SetItem(1, "company_compname", Me.SourceReport.GetItem(1, "name"))
            ll_retrieve = Me.Company.SetItem(1, "company_comptypecd", ls_companyType)

            ' Set the account manager if necessary
            If ls_accountMgr <> "" Then
                ll_retrieve = Me.Company.SetItem(1, "company_owner", ls_accountMgr)
            End If

            ' Set statusflag
            If Me.GetIntegrationItemSettings.MarkAsQuarantine = True Then
                ll_retrieve = Me.Company.SetItem(1, "statusflag", "Q")
            Else
                ll_retrieve = Me.Company.SetItem(1, "statusflag", "A")
            End If

            ll_retrieve = Me.Company.Save(True)

            If ll_retrieve <> 1 Then
                MyBase.OnError(New InvalidOperationException("Error saving new company."))
                Return -1
            End If

            ' Re-read after the save so the division row below gets the new company number.
            ll_companyNo = Me.GetCompanyNumber()
        End If

        ' Look for address.
        ' If address doesn't exist, create a new address.
        Dim ll_addressNo As Long

        ll_addressNo = Me.GetAddressNumber()

        If ll_addressNo < 1 Then

            ll_retrieve = Me.Address.NewRecord

            ll_retrieve = Me.Address.SetItem(1, "address_address1", Me.SourceReport.GetItem(1, "address1"))
            ll_retrieve = Me.Address.SetItem(1, "address_address2", Me.SourceReport.GetItem(1, "address2"))
            ll_retrieve = Me.Address.SetItem(1, "address_address3", Me.SourceReport.GetItem(1, "address3"))
            ll_retrieve = Me.Address.SetItem(1, "address_address4", Me.SourceReport.GetItem(1, "address4"))
            ll_retrieve = Me.Address.SetItem(1, "address_country", Me.SourceReport.GetItem(1, "country"))
            ll_retrieve = Me.Address.SetItem(1, "address_postcode", Me.SourceReport.GetItem(1, "postcode"))

            ll_retrieve = Me.Address.Save(True)

            If ll_retrieve <> 1 Then
                MyBase.OnError(New InvalidOperationException("Error saving new address."))
                Return -1
            End If

            ' Re-read after the save so the division row below gets the new address number.
            ll_addressNo = Me.GetAddressNumber()

        End If

        ' Look for division.
        ' If division doesn't exist, create a new division.
        Dim ll_divisionNo As Long

        ll_divisionNo = Me.GetDivisionNumber()

        If ll_divisionNo < 1 Then

            ll_retrieve = Me.Division.NewRecord

            ' Links the division to the company and address found or created above.
            ll_retrieve = Me.Division.SetItem(1, "division_compno", ll_companyNo)
            ll_retrieve = Me.Division.SetItem(1, "division_opcompany", Me.SourceReport.GetItem(1, "opco"))
            ll_retrieve = Me.Division.SetItem(1, "division_divname", Me.SourceReport.GetItem(1, "name"))
            ll_retrieve = Me.Division.SetItem(1, "division_phone", Me.SourceReport.GetItem(1, "telephone"))
            ll_retrieve = Me.Division.SetItem(1, "division_fax", Me.SourceReport.GetItem(1, "fax"))
            ll_retrieve = Me.Division.SetItem(1, "division_addrno", ll_addressNo)
            ll_retrieve = Me.Division.SetItem(1, "division_account_mgr", ls_accountMgr)
            If Me.GetIntegrationItemSettings.MarkAsQuarantine = True Then
                ll_retrieve = Me.Division.SetItem(1, "statusflag", "Q")
            Else
                ll_retrieve = Me.Division.SetItem(1, "statusflag", "A")
            End If

            ' If we have a foreign currency code, set it.
            If ls_foreignCurrency > "" Then
                ll_retrieve = Me.Division.SetItem(1, "division_fcurrcode", ls_foreignCurrency)
            End If

            ' Set ledger number in the right column.
            ll_retrieve = Me.Division.SetItem(1, Me.GetLedgerColumnName(), ls_ledgerId)

            ' Set website if one exists.
            Dim ls_website As String
            ' The two-argument overload prefers the subclass hook and falls back to the source
            ' report's website column.
            ls_website = Me.GetWebsite(ai_row, ls_ledgerId)
            If ls_website > "" Then
                ll_retrieve = Me.Division.SetItem(1, "division_website", ls_website)
            End If

            ll_retrieve = Me.Division.Save(True)

            If ll_retrieve <> 1 Then
                MyBase.OnError(New InvalidOperationException("Error saving new division."))
                Return -1
            End If

            ll_divisionNo = Me.GetDivisionNumber()

        End If

        Return ll_retrieve

    End Function

    ''' <summary>
    ''' Sales writes the ledger id to division_oprano and Purchase to division_pledgerno; any other
    ''' ledger type returns an empty name.
    ''' </summary>
    Protected Overridable Function GetLedgerColumnName() As String

        ' Get the required ledger column name from which to update the ledger id.

        If Me.GetLedgerType() = DivisionImportLedger.Sales Then
            Return "division_oprano"
        ElseIf Me.GetLedgerType() = DivisionImportLedger.Purchase Then
            Return "division_pledgerno"
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Reads the ledgerid column of the first source report row; subclasses may override it.
    ''' </summary>
    Protected Overridable Function GetLedgerId() As String

        ' Get the id of the customer/supplier.

        Return Me.SourceReport.GetItem(1, "ledgerid")

    End Function

    ''' <summary>
    ''' Names the same column as GetLedgerColumnName, but as a quoted table.column SQL identifier,
    ''' e.g. "division"."oprano" for Sales.
    ''' </summary>
    Protected Overridable Function GetLedgerDBFieldName() As String

        ' Get the id of the customer/supplier from the Prospect database.

        If Me.GetLedgerType() = DivisionImportLedger.Sales Then
            Return """division"".""oprano"""
        ElseIf Me.GetLedgerType() = DivisionImportLedger.Purchase Then
            Return """division"".""pledgerno"""
        Else
            Return ""
        End If

    End Function

    '
    ' Need to make sure that we release any resources used by this process.
    '
    Private Sub DivisionImport_ProcessingListFinished(sender As Object, e As EventArgs) Handles MyBase.ProcessingListFinished
        Try
            ' We are done, do any clean up.
            Me.CleanupDivisionImport()
        Catch ex As Exception
            ' Cleanup errors go to the exception manager rather than out of the event handler.
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A non-blank value returned here takes priority over the source report's website column.
    ''' </summary>
    Protected Overridable Function GetWebsite(as_ledger As String) As String
        ' Optionally override this to extract a website for the given customer or supplier.
        Return ""
    End Function

    ''' <summary>
    ''' Whitespace-only values count as no website. Reading the column is wrapped so that any
    ''' exception, for example a report without a website column, gives an empty string.
    ''' </summary>
    Protected Overridable Function GetWebsite(ai_row As Integer, as_ledger As String) As String
        Dim li_website As String

        li_website = Me.GetWebsite(as_ledger)
        If Not String.IsNullOrWhiteSpace(li_website) Then
            Return li_website
        Else
            Try
                li_website = Me.SourceReport.GetItem(ai_row, "website")
                If String.IsNullOrWhiteSpace(li_website) Then Return ""
                Return li_website
            Catch ex As Exception
                Return ""
            End Try

        End If
    End Function

    ''' <summary>
    ''' DirectCast throws if the base settings object is not a DivisionImportItemSettings;
    ''' GetNewIntegrationItemSettings creates that type.
    ''' </summary>
    Public Function GetIntegrationItemSettings() As DivisionImportItemSettings
        Return DirectCast(MyBase.GetIntegrationItemSettings, DivisionImportItemSettings)
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As Integration.IntegrationItemSettings
        Return New DivisionImportItemSettings(MyBase.AppObject)
    End Function

    ''' <summary>
    ''' For the new divisions added to Prospect, make sure that the Single Company flag is set.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnFinished(e As System.EventArgs)

        ' Update the combinedentity = 'SingleCompany' for any new division records where
        ' the related company only has the one division.

        Dim ldt_startTime As Date = MyBase.StartTime.ToUniversalTime()

        ' Flags as SingleCompany each division created after the run's start time where the
        ' division and its company both have a null combinedentity, and the company has exactly
        ' one division with status A or Q and none with D. Example: one new A division qualifies;
        ' a second Q division rules it out.
        Dim ls_sql As String = "UPDATE dba.division 
                SET combinedentity = 'SingleCompany'
                FROM dba.company 
                WHERE division.compno = company.compno 
                AND division.combinedentity IS NULL AND company.combinedentity IS NULL 
                AND (SELECT count() FROM dba.division WHERE compno = company.compno AND division.statusflag IN ('A','Q')) = 1
                AND (SELECT count() FROM dba.division WHERE compno = company.compno AND division.statusflag = 'D') = 0
                AND division.created > ?;"

        Dim li_divisionCount As Integer
        ' The UTC start time is bound to the ? placeholder; the count returned is used only in the
        ' message below.
        li_divisionCount = Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery(ls_sql, ldt_startTime)

        ' Runs after the division update because it depends on those flags. Each company with a
        ' null combinedentity and a SingleCompany division takes that division's name and the
        ' flag, whatever its creation time.
        ls_sql = "UPDATE dba.company
                SET compname = division.divname,
                combinedentity = 'SingleCompany'
                FROM dba.division 
                where company.compno = division.compno
                AND division.combinedentity = 'SingleCompany' AND company.combinedentity IS NULL;"

        Dim li_companyCount As Integer
        li_companyCount = Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery(ls_sql)

        MyBase.OnMessage(String.Format("{0} finished, Single Company script updated {1} divisions and {2} companies using a start time of {3}.", Me.GetTitle, li_divisionCount, li_companyCount, ldt_startTime))

        ' The base finish runs last, after both updates and the message.
        MyBase.OnFinished(e)

    End Sub

End Class
End Namespace
