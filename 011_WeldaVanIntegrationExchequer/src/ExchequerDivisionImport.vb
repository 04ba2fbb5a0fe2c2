' Imports division records from an Exchequer ledger. It opens the Exchequer toolkit and reads the
' website user-defined field setting. For each imported division it creates a contact and a
' default delivery location from the matching Exchequer account. LoadSource opens the toolkit and
' reads the system option before handing over to the base load, so that GetWebsite and
' ImportContacts can position the toolkit on a customer or supplier record by code; which ledger
' is used comes from GetLedgerType in the subclass. The toolkit stays open across rows and is
' closed and released when the Finished event fires, while the delivery locations store is
' disposed in CleanupIntegrationItem.
Imports Enterprise04
Imports WeldaVan.App
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Import.Common

Public MustInherit Class ExchequerDivisionImport
    Inherits DivisionImportItem

    ''' <summary>
    ''' Created and opened by SetupToolkit, then shared by every account lookup; set back to Nothing
    ''' when the import finishes.
    ''' </summary>
    Private io_exchToolkit As Enterprise04.Toolkit
    Private il_userDefinedField As Long ' Placeholder to store the UserDefine field number to use for the account website
    ''' <summary>
    ''' Set by the first delivery address read in ImportContacts and kept for the rest of this
    ''' instance's life.
    ''' </summary>
    Private _gotcountry As CountryAccessible = CountryAccessible.NotChecked
    Private _deliveryLocationsReport As DataStore

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' The toolkit and the website field number are set up before MyBase.LoadSource runs, because
    ''' rows are read from the toolkit using that field. If the toolkit cannot be opened, -1 is
    ''' returned. Otherwise the value returned is MyBase.LoadSource's result. Any exception is
    ''' passed to OnError and gives -1.
    ''' </summary>
    Public Overrides Function LoadSource() As Long
        Try
            ' The transaction object is only passed along; the toolkit path comes from the
            ' connection settings for the operating company.
            Dim lo_transaction As New ExchequerTransaction(Me.AppObject)

            ' Open Exchequer Access
            LoadSource = ConnectExchequerTransaction(lo_transaction)
            If LoadSource <> 1 Then
                Throw New InvalidOperationException("Unable to open the Exchequer toolkit.")
            End If

            Call LoadSystemSettings()

            ' Reached only once the toolkit reports open; LoadSource then becomes whatever the
            ' base load returns.
            LoadSource = MyBase.LoadSource()

        Catch ex As Exception
            Call OnError(ex)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Reads which user-defined field, 1 to 4, holds the account website, where 0 means no website
    ''' is read. A non-numeric value or one outside 0 to 4 is reported through OnError and then
    ''' treated as 0, so the load continues. Example: "6" reports an error and GetWebsite then
    ''' returns "" for every account, while "3.6" passes IsNumeric and CLng rounds it to 4.
    ''' </summary>
    Private Sub LoadSystemSettings()
        Dim ls_udf As String
        Dim ll_defaultField As Long

        ls_udf = AppObject.GetPsSystem().GetSystemOption("missing divisions exch website userfieldno")
        If Not IsNumeric(ls_udf) OrElse CLng(ls_udf) > 4 OrElse CLng(ls_udf) < 0 Then
            Call OnError(New InvalidOperationException("Invalid value for ""missing divisions exch website userfieldno"" option in the System Options Admin Table." & vbCrLf & vbCrLf & _
                    String.Format("Defaulting to {0}.", CStr(ll_defaultField))))
            il_userDefinedField = 0
        Else
            il_userDefinedField = CLng(ls_udf)
        End If

    End Sub

    ''' <summary>
    ''' The connection parameters configured for the operating company's transaction connection are
    ''' passed to SetupToolkit as the Exchequer data directory.
    ''' </summary>
    Private Function ConnectExchequerTransaction(ByVal ao_transaction As Database.Transaction) As Long
        Dim ll_rc As Long
        Dim ls_connName As String
        Dim ls_connParams As String

        ls_connName = AppObject.GetPsSystem().GetConnectionName(OperatingCompany, Database.ConnectionModule.Transaction)
        ls_connParams = AppObject.GetPsSystem().GetConnectionParameters(ls_connName)
        ll_rc = SetupToolkit(ls_connParams)
        Return ll_rc

    End Function

    ''' <summary>
    ''' Returns 1 only if the toolkit ends up open. If it was closed and fails to open, the code
    ''' from OpenToolkit is returned; if it was neither closed nor open, 0 is returned; any runtime
    ''' error jumps to SetupError and gives -2. A toolkit that is already open is reused without
    ''' changing its data directory. LoadSource treats every value other than 1 as failure.
    ''' </summary>
    Public Function SetupToolkit(ByVal as_path As String) As Long
        ' This routine will set-up the toolkit the first time is is used
        ' All processing errors are handled immediately and this function
        ' will only return FAIL if the Exchequer set-up has failed.
        '
        '   Incoming Arguments:
        '
        '       as_path = Full path to the Exchequer Data Directory
        '
        Dim li_rc As Long

        On Error GoTo SetupError

        ' If this is the first time the function has been called, create an
        ' instance of the toolkit object        
        If io_exchToolkit Is Nothing Then
            io_exchToolkit = New Toolkit
            If io_exchToolkit Is Nothing Then
                Return -1
            End If
            ' Pass the data directory to the toolkit for future access
        End If

        ' The data directory is set only while the toolkit is closed, just before opening it.
        If io_exchToolkit.Status = TToolkitStatus.tkStatus_Closed Then
            io_exchToolkit.Configuration.DataDirectory = as_path
            li_rc = io_exchToolkit.OpenToolkit()
        End If

        If io_exchToolkit.Status = TToolkitStatus.tkStatus_Open Then
            ' License and path of data directory is okay
            li_rc = 1
        End If

        Return li_rc

SetupError:
        Return -2

    End Function

    Public ReadOnly Property ExchequerToolkit As Toolkit
        Get
            Return io_exchToolkit
        End Get
    End Property

    ''' <summary>
    ''' Built once through a DataStoreFactory that is disposed straight away; the store itself lives
    ''' on until CleanupIntegrationItem disposes it.
    ''' </summary>
    Public Property DeliveryLocations As DataStore
        Get
            If _deliveryLocationsReport Is Nothing Then
                Using len As New WeldaVan.Import.DataStoreFactory(AppObject)
                    _deliveryLocationsReport = len.GetTargetReport("deliverylocations")
                End Using
            End If
            Return _deliveryLocationsReport
        End Get
        Set(value As DataStore)
            _deliveryLocationsReport = value
        End Set
    End Property

    ''' <summary>
    ''' For one division row, finds the Exchequer account by the row's ledger id and creates a
    ''' contact from the account's contact name and email. It then creates or updates the division's
    ''' "Default Delivery" location from the delivery address. A missing account or a contact name
    ''' that cannot be split is not an error: the row returns 1 so the import moves on. Save
    ''' failures return the save's code after OnError, and exceptions give -1.
    ''' </summary>
    Public Overrides Function ImportContacts(ByVal ai_row As Integer) As Long
        Try
            Dim ls_accountType As String 'Placehoder to store the account type found on Exchequer
            Dim ls_lookupkey As String 'Placeholder to store the lookupkey
            Dim ll_rc As Long 'Placeholder to store the RC of the query
            Dim ls_salutation As String 'Placehlder to store the salutation obtained from the Ledger
            Dim ls_email As String 'Placeholder to store the email
            'Account Object
            Dim ls_contact_title As String = ""
            Dim ls_contact_forename As String = ""
            Dim ls_contact_surname As String = ""
            Dim llo_account As IAccount

            Dim ls_ledgerId As String
            Dim ls_divno As String
            Dim ls_addrno As String

            ' Customer rows take the ledger id from oprano and supplier rows from pledgerid.
            If GetLedgerType() = DivisionImportLedger.Customer Then
                ls_ledgerId = Division.GetItem(ai_row, "division_oprano")
            ElseIf GetLedgerType() = DivisionImportLedger.Supplier Then
                ls_ledgerId = Division.GetItem(ai_row, "division_pledgerid")
            Else
                ls_ledgerId = ""
            End If
            ls_divno = Division.GetItem(ai_row, "division_divno")
            ls_addrno = Division.GetItem(ai_row, "division_addrno")

            If GetLedgerType() = DivisionImportLedger.Customer Then
                ExchequerToolkit.Customer.Index = TAccountIndex.acIdxCode
                ll_rc = ExchequerToolkit.Customer.GetEqual(ExchequerToolkit.Customer.BuildCodeIndex(ls_ledgerId))
            ElseIf GetLedgerType() = DivisionImportLedger.Supplier Then
                ExchequerToolkit.Supplier.Index = TAccountIndex.acIdxCode
                ll_rc = ExchequerToolkit.Supplier.GetEqual(ExchequerToolkit.Supplier.BuildCodeIndex(ls_ledgerId))
            End If

            ' With a ledger type that is neither customer nor supplier, no lookup runs and ll_rc
            ' stays 0, so the row continues with no account.
            If ll_rc <> 0 Then
                Call OnMessage("Unable to find specified ledger in Exchequer:" & ls_ledgerId & _
                    ". No contact record has been created for division: " & ls_divno & ".")
                Return 1
            End If
            If GetLedgerType() = DivisionImportLedger.Customer Then
                llo_account = ExchequerToolkit.Customer
                ls_lookupkey = ExchequerToolkit.Customer.acContact
                ls_email = ExchequerToolkit.Customer.acEmailAddr
            ElseIf GetLedgerType() = DivisionImportLedger.Supplier Then
                llo_account = ExchequerToolkit.Supplier
                ls_lookupkey = ExchequerToolkit.Supplier.acContact
                ls_email = ExchequerToolkit.Supplier.acEmailAddr
            Else
                llo_account = Nothing
                ls_lookupkey = ""
                ls_email = ""
            End If

            ' A blank contact name means no contact is created, but the delivery address below is
            ' still processed.
            If Not ls_lookupkey Is Nothing And ls_lookupkey > "" Then
                'Split the lookup contact string
                If (SplitName(ls_lookupkey, ls_contact_title, ls_contact_forename, ls_contact_surname) < 1) Then
                    Return 1
                End If

                'Create a new contact record on Weldavan
                ll_rc = Contact.NewRecord()

                ' All fields are written to row 1 of the contact store after NewRecord, and the
                ' full contact name is also stored as the salutation.
                ll_rc = Contact.SetItem(1, "contact_rolecd", GetIntegrationItemSettings().RoleCode.Key)
                ll_rc = Contact.SetItem(1, "contact_title", ls_contact_title)
                ll_rc = Contact.SetItem(1, "contact_surname", ls_contact_surname)
                ll_rc = Contact.SetItem(1, "contact_forename", ls_contact_forename)
                ll_rc = Contact.SetItem(1, "contact_salutation", ls_lookupkey)

                ls_email = Trim(ls_email)
                Dim lb_writeEmailToAddEmail As Boolean = False
                ' An email already held by any contact is left off the new contact and written to
                ' dba.addemail after the save, linked to the new contact number. An empty email
                ' that matches nothing is written as empty; one that does match only gets a null.
                If Not Me.DoesEmailExist(ls_email) Then
                    ll_rc = Contact.SetItem(1, "contact_email", ls_email)
                Else
                    Contact.SetItemNull(1, "contact_email") 'It exists, so set it to null
                    If Not String.IsNullOrEmpty(ls_email) Then
                        lb_writeEmailToAddEmail = True
                    End If
                End If

                ll_rc = Contact.SetItem(1, "contact_divno", ls_divno)
                ll_rc = Contact.SetItem(1, "contact_addrno", ls_addrno)
                ll_rc = Contact.SetItem(1, "contact_source", "ACCOUNTS01") 'set the contact source to always accounts
                ll_rc = Contact.SetItem(1, "contact_contno", AppObject.GetPsSystem().GetNextPrimary("contact"))
                ll_rc = Contact.SetItem(1, "contact_emailflag", 0) 'TFS #1519 flag contact as false

                ll_rc = Contact.Save(True)

                ' Only 1 counts as success; any other return code is passed back to the caller.
                If ll_rc <> 1 Then
                    Call OnError(New InvalidOperationException("Error saving new contact."))
                    Return ll_rc
                End If

                ' The contact number is read back after the save so the extra email row points at
                ' the saved contact.
                Dim ls_contno As String = Contact.GetItem(1, "contact_contno")

                If Not String.IsNullOrEmpty(Trim(ls_contno)) Then
                    If lb_writeEmailToAddEmail Then
                        Try
                            ' The addemail id comes from the database's GetNextPrimary function
                            ' inside the insert; a failure here is reported but does not fail the
                            ' row, since the contact is already saved.
                            AppObject.GetConnectionFactory.GetConnectionManager.ExecuteScalar("INSERT INTO dba.addemail (addemailid, contno, email, description) VALUES(DBA.GetNextPrimary('addemail.addemailid'), ?, ?, 'Contact Email')", _
                               ls_contno, _
                               ls_email)
                        Catch ex As Exception
                            'Failed to save additional email address
                            Call OnError(ex)
                        End Try
                    End If
                End If

            End If

            ' Also reached when the ledger type is neither customer nor supplier, so the delivery
            ' address is skipped and the row still returns 1.
            If llo_account Is Nothing Then
                GoTo EndOfMethod
            End If

            Dim ls_addrStreet1 As String
            Dim ls_addrStreet2 As String
            Dim ls_addrTowm As String
            Dim ls_addrCounty As String
            Dim ls_addrPostcode As String
            Dim ls_deliveryPostcode As String
            Dim ls_addrCountry As String

            '814:02.10.14: Implement Different Delivery Address structure
            If _gotcountry = CountryAccessible.NotChecked Then
                Try
                    Dim llo_temp = llo_account.acDelAddress.Country
                    _gotcountry = CountryAccessible.GotCountry
                Catch ex As Exception
                    _gotcountry = CountryAccessible.NoCountry
                End Try
            End If

            ls_addrStreet1 = Trim(llo_account.acDelAddress.Street1)
            ls_addrStreet2 = Trim(llo_account.acDelAddress.Street2)
            ls_addrTowm = Trim(llo_account.acDelAddress.Town)
            ls_addrCounty = Trim(llo_account.acDelAddress.County)
            ls_addrPostcode = Trim(llo_account.acDelAddress.PostCode)
            ls_deliveryPostcode = Trim(llo_account.acDeliveryPostCode)
            ' Only NoCountry compares greater than GotCountry; a missing country object yields an
            ' empty string through ?. and Trim.
            ls_addrCountry = If(_gotcountry > CountryAccessible.GotCountry, String.Empty, Trim(llo_account.acDelAddress.Country?.cdName))

            ' Country alone does not count as an address; at least one of the six street, town,
            ' county or postcode values must be non-blank.
            If ls_addrStreet1 <> "" Or ls_addrStreet2 <> "" Or ls_addrTowm <> "" Or ls_addrCounty <> "" Or ls_addrPostcode <> "" Or ls_deliveryPostcode <> "" Then
                With Me.DeliveryLocations
                    ' Criteria are reset first so the divno filter from the previous row is
                    ' replaced rather than added to.
                    .ResetOriginalSqlSelectCriteria()
                    .AddSelectCriteria("divno = '" & Replace(ls_divno, "'", "''") & "' AND locationname = 'Default Delivery'")
                    ll_rc = .Retrieve(OperatingCompany)

                    ' Example: a retrieve returning 0 inserts a new row with a new id, the default
                    ' name and the division; 1 or more reuses row 1 and overwrites only its
                    ' address fields; a negative code stops the row.
                    Select Case ll_rc
                        Case Is < 0
                            Call OnError(New InvalidOperationException("Failed to load the locations report for division " & ls_divno))
                            Return ll_rc

                        Case 0
                            ll_rc = .InsertRow()
                            ' After InsertRow on an empty store the new row is row 1, so the fixed
                            ' index 1 below serves both the new and the existing case.
                            .SetItem(1, "deliverylocations_locationid", AppObject.GetPsSystem().GetNextPrimary("deliverylocations.locationid"))
                            .SetItem(1, "deliverylocations_locationname", "Default Delivery")
                            .SetItem(1, "deliverylocations_locationdescription", "This address was imported from Exchequer")
                            .SetItem(1, "deliverylocations_divno", ls_divno)
                    End Select

                    .SetItem(1, "deliverylocations_locaddress1", ls_addrStreet1)
                    .SetItem(1, "deliverylocations_locaddress2", ls_addrStreet2)
                    .SetItem(1, "deliverylocations_locaddress3", ls_addrTowm)
                    .SetItem(1, "deliverylocations_locaddress4", ls_addrCounty)
                    .SetItem(1, "deliverylocations_locaddress5", ls_addrPostcode)
                    .SetItem(1, "deliverylocations_postcode", ls_deliveryPostcode)
                    .SetItem(1, "deliverylocations_country", ls_addrCountry)
                    ' Now save the Default Delivery Location
                    ll_rc = .Save()
                    If ll_rc <> 1 Then
                        Call OnError(New InvalidOperationException("Error saving new delivery locations."))
                        Return ll_rc
                    End If
                End With
            End If

EndOfMethod:
            Return 1

        Catch ex As Exception
            Call OnError(ex)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Counts contacts whose email equals the value exactly as given; a null result counts as not
    ''' found, and any count above 0 as found.
    ''' </summary>
    Private Function DoesEmailExist(ByVal email As String) As Boolean
        Dim loRes = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar( _
            "select count(*) from dba.contact where email = ?", email)
        If TypeOf loRes Is DBNull Then
            Return False
        End If
        If CInt(loRes) > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the website from the configured user-defined field of the account found by ledger
    ''' id, or "" when the field number is 0. If the account is not found, an error is reported and
    ''' the toolkit's return code is returned as text.
    ''' </summary>
    Protected Overrides Function GetWebsite(ByVal as_ledgerId As String) As String

        Dim ll_rc As Long ' Placeholder to store the RC of the query

        ' il_userDefinedField stays 0 until LoadSystemSettings runs, so before LoadSource every
        ' call returns an empty string.
        If il_userDefinedField = 0 Then
            Return ""
        End If

        If GetLedgerType() = DivisionImportLedger.Customer Then
            ExchequerToolkit.Customer.Index = TAccountIndex.acIdxCode
            ll_rc = ExchequerToolkit.Customer.GetEqual(ExchequerToolkit.Customer.BuildCodeIndex(as_ledgerId))
        ElseIf GetLedgerType() = DivisionImportLedger.Supplier Then
            ExchequerToolkit.Supplier.Index = TAccountIndex.acIdxCode
            ll_rc = ExchequerToolkit.Supplier.GetEqual(ExchequerToolkit.Supplier.BuildCodeIndex(as_ledgerId))
        End If

        If ll_rc <> 0 Then
            Call OnError(New InvalidOperationException("Unable to find specified ledger in Exchequer."))
            Return CStr(ll_rc)
        End If

        If GetLedgerType() = DivisionImportLedger.Customer Then
            Select Case il_userDefinedField
                Case 1 : Return ExchequerToolkit.Customer.acUserDef1
                Case 2 : Return ExchequerToolkit.Customer.acUserDef2
                Case 3 : Return ExchequerToolkit.Customer.acUserDef3
                Case 4 : Return ExchequerToolkit.Customer.acUserDef4
                Case Else : Return ""
            End Select
        ElseIf GetLedgerType() = DivisionImportLedger.Supplier Then
            Select Case il_userDefinedField
                Case 1 : Return ExchequerToolkit.Supplier.acUserDef1
                Case 2 : Return ExchequerToolkit.Supplier.acUserDef2
                Case 3 : Return ExchequerToolkit.Supplier.acUserDef3
                Case 4 : Return ExchequerToolkit.Supplier.acUserDef4
                Case Else : Return ""
            End Select
        End If

        ' We should never reach here
        Return CStr(1)

    End Function

    Private Enum CountryAccessible
        NotChecked
        GotCountry
        NoCountry
    End Enum

    ''' <summary>
    ''' Closes the toolkit and fully releases the COM object when the import finishes; clearing the
    ''' field makes a later SetupToolkit create a new toolkit. Errors are passed to OnError.
    ''' </summary>
    Private Sub ExchequerDivisionImport_Finished(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Finished
        Try
            If io_exchToolkit IsNot Nothing Then
                io_exchToolkit.CloseToolkit()
                Runtime.InteropServices.Marshal.FinalReleaseComObject(io_exchToolkit)
                io_exchToolkit = Nothing
            End If
        Catch ex As Exception
            Call OnError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Disposes the delivery locations store and clears the field, so the property rebuilds it if
    ''' it is used again.
    ''' </summary>
    Protected Overrides Sub CleanupIntegrationItem()
        MyBase.CleanupIntegrationItem()
        If _deliveryLocationsReport IsNot Nothing Then
            _deliveryLocationsReport.Dispose()
            _deliveryLocationsReport = Nothing
        End If
    End Sub

End Class
