' Builds one "Default Delivery" location row for each Exchequer customer that has a delivery
' address, so those rows can be compared with the existing rows for the same operating company.
' LoadSourceFromExchequer walks every customer record through the toolkit and reads its delivery
' address fields. It inserts a source row for each customer whose address is not blank. Each row
' reuses the location id already stored for that operating company and ledger id, found through
' AddressLookupReport, or else takes a new primary key. The target side reads the existing default
' delivery rows with the same column list. The lookup stores are created on first use and disposed
' by CleanupImport.
Imports Enterprise04
Imports WeldaVan.App
Imports WeldaVan.Import
Imports WeldaVan.Import.Common
Imports WeldaVan.XmlApi
Imports WeldaVan.DataWindow

Public Class DeliveryAddressUpdateImportItem
    Inherits ExchequerImportItem

    ''' <summary>
    ''' Caches, for this instance, whether the toolkit's delivery address exposes a country, so the
    ''' probe in LoadSourceFromExchequer runs only on the first customer that reaches it.
    ''' </summary>
    Private _gotcountry As CountryAccessible = CountryAccessible.NotChecked
    Private _divisionList As DivisionList
    Private _addressLookupReport As DataStore

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
        PerformCataloguePriorityChecks = False
        ' Declares opco and sledgerid as the key columns for target rows; LoadSourceFromExchequer
        ' fills both on every source row, while the location id may be newly generated.
        SetTargetPrimaryKeys(New String() {"opco", "sledgerid"})
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Delivery Address Sync"
    End Function

    Protected Overrides Function GetConnectionModule() As Database.ConnectionModule
        Return Database.ConnectionModule.Transaction
    End Function


    Public Overrides Function GetNewSourceReport() As DataStore
        Return DirectCast(GetSourceDataStoreFactory(), WeldaVan.DataWindow.DataStoreFactory).GetUpdateableReport(
        "deliverylocations", GetSourceColumns())
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        ' Only rows named "Default Delivery" for the current operating company are read, matching
        ' the name every source row is given; single quotes in the company code are doubled so it
        ' stays one SQL literal.
        Dim loWhere As New Database.WhereClause(
            "locationname = 'Default Delivery' AND opco = '" & Replace(OperatingCompany, "'", "''") & "'")
        Return DirectCast(GetTargetDataStoreFactory(), WeldaVan.DataWindow.DataStoreFactory).GetUpdateableReport(
            "deliverylocations", GetSourceColumns(), loWhere, Nothing
        )
    End Function

    ''' <summary>
    ''' Shared by the source and target reports so both carry the same column set.
    ''' </summary>
    Private Function GetSourceColumns() As List(Of String)
        Return New String() { _
            "locationid",
            "locationname",
            "locationdescription",
            "locaddress1",
            "locaddress2",
            "locaddress3",
            "locaddress4",
            "locaddress5",
            "postcode",
            "country",
            "opco",
            "sledgerid"
            }.ToList()
    End Function

    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim ll_rc As Long
        Dim li_count As Integer = 0

        OnSourceRetrieved("Loading Exchequer Source...")

        ' Customers are read in account code order; GetFirst and GetNext return 0 while a record
        ' was found, so any other code ends the loop.
        With ExchequerToolkit.Customer
            .Index = TAccountIndex.acIdxCode
            ll_rc = .GetFirst()

            Do While ll_rc = 0

                ' A stop request abandons the load with -1 before the end-of-retrieve event is
                ' raised.
                If StopRequested Then
                    Return -1
                End If

                ' VIPER 2174
                ' Use the getter for the delivery address
                ' instead of the .acDelAddress1/2/3 properties 
                ' because these are longer than default and 
                ' return the wrong value when retrieved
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
                        Dim llo_temp = .acDelAddress.Country
                        _gotcountry = CountryAccessible.GotCountry
                    Catch ex As Exception
                        _gotcountry = CountryAccessible.NoCountry
                    End Try
                End If

                ls_addrStreet1 = Trim(.acDelAddress.Street1)
                ls_addrStreet2 = Trim(.acDelAddress.Street2)
                ls_addrTowm = Trim(.acDelAddress.Town)
                ls_addrCounty = Trim(.acDelAddress.County)
                ls_addrPostcode = Trim(.acDelAddress.PostCode)
                ls_deliveryPostcode = Trim(.acDeliveryPostCode)
                ' Only NoCountry is greater than GotCountry in the enum, so the country is read
                ' only after a successful probe; a missing country object gives Nothing through ?.
                ' and Trim turns that into an empty string.
                ls_addrCountry = If(_gotcountry > CountryAccessible.GotCountry, String.Empty, Trim(.acDelAddress.Country?.cdName))

                ' Country is not part of this test, so a customer whose only delivery detail is
                ' the country gets no row; any one non-blank street, town, county or postcode
                ' value is enough.
                If ls_addrStreet1 <> "" Or ls_addrStreet2 <> "" Or ls_addrTowm <> "" Or ls_addrCounty <> "" Or ls_addrPostcode <> "" Or ls_deliveryPostcode <> "" Then

                    'Investigator 415 : 11.08.14 : Change to use Del Addr instead of Invoice
                    Dim ls_ledgerId = Trim(.acCode)
                    OnSourceRetrieved("Loading Delivery Address: " & ls_ledgerId & " - " & CStr(li_count))

                    'TFS 3.3570: If the division has changed then you will find a match.
                    'So cannot search on the division. We search on the ledger id which should not be changeable.
                    Dim ls_locationId = GetLocationId(ls_ledgerId)
                    If Trim(ls_locationId) = "" Then
                        ls_locationId = AppObject.GetPsSystem().GetNextPrimary("deliverylocations.locationid")
                    End If

                    ' Column names in this report carry the table prefix, unlike the bare names in
                    ' GetSourceColumns.
                    Dim ll_row = SourceReport.InsertRow
                    SourceReport.SetItem(ll_row, "deliverylocations_locationid", ls_locationId)
                    SourceReport.SetItem(ll_row, "deliverylocations_opco", OperatingCompany)
                    SourceReport.SetItem(ll_row, "deliverylocations_sledgerid", ls_ledgerId)
                    SourceReport.SetItem(ll_row, "deliverylocations_locationname", "Default Delivery")
                    SourceReport.SetItem(ll_row, "deliverylocations_locationdescription", "This address was imported from Exchequer")
                    SourceReport.SetItem(ll_row, "deliverylocations_locaddress1", ls_addrStreet1)
                    SourceReport.SetItem(ll_row, "deliverylocations_locaddress2", ls_addrStreet2)
                    SourceReport.SetItem(ll_row, "deliverylocations_locaddress3", ls_addrTowm)
                    SourceReport.SetItem(ll_row, "deliverylocations_locaddress4", ls_addrCounty)
                    SourceReport.SetItem(ll_row, "deliverylocations_locaddress5", ls_addrPostcode)
                    SourceReport.SetItem(ll_row, "deliverylocations_postcode", ls_deliveryPostcode)
                    SourceReport.SetItem(ll_row, "deliverylocations_country", ls_addrCountry)
                    li_count += 1
                    OnSourceRowRetrieved(li_count)
                End If
                ll_rc = .GetNext
            Loop
        End With

        ' li_count is the number of customers that produced a row, not the number of customers
        ' read.
        OnSourceEndRetrieved(Me, New Sybase.DataWindow.EndRetrieveEventArgs(li_count))
        AppObject.GetLogger().WriteLine("Finished loadings contacts...", "contactupdate")
        Return 1
    End Function

    ''' <summary>
    ''' Returns the location id of the first row found for the current operating company and ledger
    ''' id, or an empty string when the retrieve returns no rows or an error code.
    ''' </summary>
    Private Function GetLocationId(ByVal as_ledgerId As String) As String
        Dim ll_row As Long
        With AddressLookupReport
            ll_row = .Retrieve(OperatingCompany, as_ledgerId)
            If ll_row < 1 Then
                Return ""
            Else
                Return .GetItem(1, "deliverylocations_locationid")
            End If
        End With
    End Function

    ''' <summary>
    ''' Returns the division number of the first division whose oprano equals the ledger id, or an
    ''' empty string when none is found or the retrieve fails. ClearSelectCriteria runs first so a
    ''' filter from an earlier call does not stay in force, and quotes are doubled for the SQL
    ''' filter.
    ''' </summary>
    Private Function GetDivNo(ByVal as_sledgerId As String) As String
        Dim ll_row As Long
        With DivisionList
            .ClearSelectCriteria()
            .AddSelectCriteriaSql("oprano = '" & Replace(as_sledgerId, "'", "''") & "'")
            ll_row = .Retrieve()
            If ll_row < 1 Then
                Return ""
            Else
                Return .GetItem(1, "division_divno")
            End If
        End With
    End Function

    ''' <summary>
    ''' Created on first read; a list set from outside replaces the cached one and is disposed by
    ''' CleanupImport just like a built one.
    ''' </summary>
    Public Property DivisionList As DivisionList
        Get
            If _divisionList Is Nothing Then
                _divisionList = New DivisionList
            End If
            Return _divisionList
        End Get
        Set(value As DivisionList)
            _divisionList = value
        End Set
    End Property

    ''' <summary>
    ''' Built lazily from the "d_accimp_exch_sync_deladdress" object in the library location;
    ''' GetLocationId retrieves it with operating company and ledger id as arguments.
    ''' </summary>
    Public Property AddressLookupReport As DataStore
        Get
            If _addressLookupReport Is Nothing Then
                _addressLookupReport = New DataStore(
                    "d_accimp_exch_sync_deladdress",
                    GetLibraryLocation(),
                    AppObject
                )
            End If
            Return _addressLookupReport
        End Get
        Set(value As DataStore)
            _addressLookupReport = value
        End Set
    End Property

    ''' <summary>
    ''' Disposes both lazily created stores and clears their fields, so a later read of either
    ''' property builds a fresh one.
    ''' </summary>
    Public Overrides Sub CleanupImport()
        MyBase.CleanupImport()
        If _addressLookupReport IsNot Nothing Then
            _addressLookupReport.Dispose()
            _addressLookupReport = Nothing
        End If
        If _divisionList IsNot Nothing Then
            _divisionList.Dispose()
            _divisionList = Nothing
        End If
    End Sub

    Private Enum CountryAccessible
        NotChecked
        GotCountry
        NoCountry
    End Enum

End Class
