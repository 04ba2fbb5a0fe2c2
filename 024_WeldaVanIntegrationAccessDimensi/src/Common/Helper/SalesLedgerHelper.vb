' Turns a SalesLedger record into the parameter set for the AA_SL_ACCOUNT_INSERT_EDIT_S procedure,
' working through the AbstractHelper base. GenerateBlank registers each parameter with a default,
' and the typed properties read and write those same entries by their lowercased names. Map then
' overwrites the entries from the ledger and from lookups on the connection it is given. The
' export and country codes are worked out first, and they decide whether EU trade columns are
' fetched. A named model account then fills the sort, user and contact fields and backs up the tax
' code and credit limit; SetUpsert sets the insert flag, and one company name adds a last override
' of User1.
Imports WeldaVan.Database
Imports WeldaVan.Integration.Models

Namespace Common.Helper
    Public Class SalesLedgerHelper
        Inherits AbstractHelper(Of SalesLedger)

        ''' <summary>
        ''' Carries the three results of GetExportAndCountryCodes back to Map, which copies both
        ''' codes into fields and uses IsEUState to decide whether to run the SYS_COUNTRY
        ''' trade-terms query.
        ''' </summary>
        Private Class ExportCountryCodeData
            Public ExportCode, CountryCode As String
            Public IsEUState As Boolean
        End Class

        ''' <summary>
        ''' Compared with the company name given to the constructor; only on an exact match does Map
        ''' run the industry lookup that can replace User1.
        ''' </summary>
        Private Const COMPANY_NAME_PELNEMEX As String = "Pelnemex Audio"

        ''' <summary>
        ''' Set once in the constructor and read only at the end of Map.
        ''' </summary>
        Private ReadOnly _sopCompanyName As String

        ''' <summary>
        ''' The base class runs this procedure; its parameters are the fields registered in
        ''' GenerateBlank and exposed by the properties below.
        ''' </summary>
        Protected Overrides ReadOnly Property ProcedureName As String = "AA_SL_ACCOUNT_INSERT_EDIT_S"

        ''' <summary>
        ''' The base class keeps app and opco, and the SOP company name is kept here only for the
        ''' company check in Map.
        ''' </summary>
        Public Sub New(app As App, opco As String, sopCompanyName As String)
            MyBase.New(app, opco)
            _sopCompanyName = sopCompanyName
        End Sub

        ''' <summary>
        ''' Maps the create-or-edit choice onto the insert flag, 1 to create and 0 to edit. The
        ''' function returns Nothing, which as a Boolean is False, whatever argument is passed.
        ''' </summary>
        Protected Overrides Function SetUpsert(creating As Boolean) As Boolean
            Insert_Flag = If(creating, 1, 0)

            Return Nothing
        End Function

        ''' <summary>
        ''' Hands the base class the operating company code stored on the ledger itself, unchanged.
        ''' </summary>
        Protected Overrides Function GetOperatingCompany(ledger As SalesLedger) As String
            Return ledger.OperatingCompanyCode
        End Function

        ''' <summary>
        ''' Tax_Code and Credit_Limit are taken from the ledger before the model-account query, so
        ''' that query only fills them when the ledger left them blank, or Nothing or zero. All
        ''' lookups except the industry lookup use the connection passed in here.
        ''' </summary>
        Protected Overrides Sub Map(ledger As SalesLedger, connection As ConnectionManager)
            User_Id = UserId(connection)

            ' The ledger id becomes the account key of the record being inserted or edited.
            Account = ledger.SalesLedgerId
            Name = ledger.Name
            Dim fullAddress As String = ""
            If Not String.IsNullOrWhiteSpace(ledger.AddressLine1) Then
                fullAddress &= ledger.AddressLine1
                If Not String.IsNullOrWhiteSpace(ledger.AddressLine2) Then fullAddress &= $"{Environment.NewLine}{ledger.AddressLine2}"
            ElseIf Not String.IsNullOrWhiteSpace(ledger.AddressLine2) Then
                fullAddress = ledger.AddressLine2
            End If
            Me.Address = fullAddress
            Address_User1 = ledger.AddressLine3
            Address_User2 = ledger.AddressLine4
            Postcode = ledger.Postcode
            ' Country is stored through NamedFields under @PS_Country rather than through Fields;
            ' see the Country property.
            Country = ledger.Country
            Phone = ledger.Telephone
            Fax = ledger.Fax
            Email = ledger.Email
            Tax_Code = ledger.TaxCode
            Vat_Reg_No = ledger.VatRegistrationCode
            ' The export code is derived from the ledger's country code, not its country name;
            ' GetExportAndCountryCodes lists the cases.
            Dim exportCountryData As ExportCountryCodeData = GetExportAndCountryCodes(connection, ledger.CountryCode)
            Export_Code = exportCountryData.ExportCode
            Country_Code = exportCountryData.CountryCode

            ' EU trade terms are only read for countries flagged as EC. Any other country leaves
            ' these three fields at their current values. Null columns are skipped, so they too
            ' leave the field as it was, and if several rows match, the last row read wins.
            If exportCountryData.IsEUState Then
                Dim sql As String = "SELECT [CO_DEL_TERMS], [CO_TRN_NATURE], [CO_TRNSPRT_MODE] FROM [dbo].[SYS_COUNTRY] WHERE [CO_CODE] = ?"
                Using dr As IDataReader = connection.ExecuteReader(sql, exportCountryData.CountryCode)
                    While dr.Read()
                        If Not dr.IsDBNull(dr.GetOrdinal("CO_DEL_TERMS")) Then Ec_Delivery = dr.GetString(dr.GetOrdinal("CO_DEL_TERMS"))
                        If Not dr.IsDBNull(dr.GetOrdinal("CO_TRN_NATURE")) Then Ec_Trn_Nature = dr.GetString(dr.GetOrdinal("CO_TRN_NATURE"))
                        If Not dr.IsDBNull(dr.GetOrdinal("CO_TRNSPRT_MODE")) Then Ec_Trn_Mode = dr.GetString(dr.GetOrdinal("CO_TRNSPRT_MODE"))
                    End While
                End Using
            End If

            Price_Key = ledger.PriceBandId
            Credit_Limit = ledger.CreditLimit
            On_Stop = ledger.OnStop

            ' When a model account is named, its row supplies the sort, the three user fields, the
            ' contact and the salute, replacing whatever those fields held. The tax code is taken
            ' from it only when the ledger gave none. If the query returns several rows, the last
            ' row's values stand for the fields that are always overwritten.
            If Not String.IsNullOrWhiteSpace(ledger.ModelAccountUsed) Then
                Dim sql = My.Resources.SQL_SLEDGERDATA
                Using dr As IDataReader = connection.ExecuteReader(sql, ledger.ModelAccountUsed)
                    While dr.Read()
                        Sort = dr.GetString(dr.GetOrdinal("CUSORT"))
                        User1 = dr.GetString(dr.GetOrdinal("CUUSER1"))
                        User2 = dr.GetString(dr.GetOrdinal("CUUSER2"))
                        User3 = dr.GetString(dr.GetOrdinal("CUUSER3"))
                        Contact = dr.GetString(dr.GetOrdinal("CUCONTACT"))
                        Salute = dr.GetString(dr.GetOrdinal("CUSALUTE"))
                        If String.IsNullOrWhiteSpace(Tax_Code) Then
                            Tax_Code = dr.GetString(dr.GetOrdinal("CU_TAX_CODE"))
                        End If
                        ' For example, a ledger credit limit of 0 with a model limit of 5000 ends
                        ' as 5000, while a ledger limit of 2500 is kept.
                        If Credit_Limit Is Nothing OrElse Credit_Limit = 0 Then Credit_Limit = dr.GetDouble(dr.GetOrdinal("CU_CREDIT_LIMIT"))

                    End While
                End Using
            End If

            ' A currency ISO code is required. A blank code stops the whole mapping with an
            ' exception before the currency lookup runs, leaving the fields set above as they are.
            Dim isoCode As String = ledger.CurrencyCode
            If String.IsNullOrWhiteSpace(isoCode) Then
                Throw New Exception("Please set an IsoCode on this Currency")
            End If
            Dim sql0 As String = " SELECT [CURREC_SYMBOL] FROM [dbo].[SYS_CURRENCY_REC] WHERE [CURREC_ISO_CODE] = ?"
            ' The symbol stored against the ISO code becomes Currency_Code, and the scalar result
            ' is assigned as returned, with no conversion.
            Dim currency As Object = connection.ExecuteScalar(sql0, isoCode)
            Currency_Code = currency

            ' This runs after the model-account copy, so an industry value found here replaces the
            ' model account's User1.
            If _sopCompanyName = COMPANY_NAME_PELNEMEX Then
                ' pelnemexGetIndustry returns Nothing only when no row is found. A null database
                ' value comes back as "" and still overwrites User1.
                Dim industryValue As String = pelnemexGetIndustry(ledger.OperatingCompanyCode, ledger.SalesLedgerId)
                If industryValue IsNot Nothing Then User1 = industryValue
            End If
        End Sub

        ''' <summary>
        ''' Works out the export code and the country code to send. Both the home country and the
        ''' ledger country are trimmed and upper-cased, so " fr " and "FR" compare equal. An empty
        ''' or home country gives "U" with no country code. A country with no SYS_COUNTRY row, or
        ''' with a null flag, gives "O". Otherwise a flag of 1 gives "E" and any other flag gives
        ''' "O", both carrying the code. Example: with home GB and ledger " fr " flagged 1, the
        ''' result is E, FR, and IsEUState is True.
        ''' </summary>
        Private Function GetExportAndCountryCodes(connection As ConnectionManager, vatCountryCode As String) As ExportCountryCodeData
            Dim homeCountry As Object = connection.ExecuteScalar("SELECT [HOME_COUNTRY] FROM [dbo].[SYS_DATAINFO]")
            Dim ledgerCountryCode As String = If(vatCountryCode, String.Empty).Trim().ToUpperInvariant
            ' A missing home country is treated as empty, and then only an empty ledger country
            ' counts as home.
            If homeCountry Is Nothing Then homeCountry = String.Empty
            Dim homeCountryCode As String = homeCountry.Trim().ToUpperInvariant
            ' The second condition excludes the home country, so when the ledger country is home
            ' the query finds no row and no EC flag.
            Dim recordECFlag As Object = connection.ExecuteScalar("SELECT [CO_EC_FLAG] FROM [dbo].[SYS_COUNTRY] WHERE [CO_CODE] = ? AND [CO_CODE] <> ?", ledgerCountryCode, homeCountryCode)

            ' IsEUState is True only when the flag value is 1. A missing row or a null flag leaves
            ' it False, and Map then skips the EU trade-terms query.
            Dim countryData As New ExportCountryCodeData With {.IsEUState = (recordECFlag IsNot DBNull.Value AndAlso recordECFlag = 1)}
            If ledgerCountryCode = "" OrElse ledgerCountryCode = homeCountryCode Then
                ' country_code is null when same as homeCountryCode.
                countryData.ExportCode = "U"
                countryData.CountryCode = Nothing
            ElseIf recordECFlag Is Nothing OrElse recordECFlag Is DBNull.Value Then
                countryData.ExportCode = "O"
                countryData.CountryCode = If(ledgerCountryCode = "", Nothing, ledgerCountryCode)
            Else
                ' A flag other than 1, such as 0, marks a listed country that is not EC.
                countryData.ExportCode = If(recordECFlag = 1, "E", "O")
                countryData.CountryCode = ledgerCountryCode
            End If

            Return countryData
        End Function

        Protected Overrides Sub GenerateBlank()
            AddField("default_string", "")
            AddField("insert_flag", 0)
            AddField("user_id", "")
            AddField("account", "")
            AddField("account_type", "C")
            AddField("name", "")
            AddField("address", "")
            AddField("address_user1", "")
            AddField("address_user2", "")
            AddField("postcode", "")
            AddField("phone", "")
            AddField("fax", "")
            AddField("mobile_number", "")
            AddField("email", "")
            AddField("internet_address", "")
            AddField("currency_code", "")
            AddField("any_currency", 0)
            AddField("export_code", "U")
            AddField("analysis", "")
            AddField("tax_code", "")
            AddField("bank_analysis", "")
            AddField("vat_reg_no", "")
            AddField("country_code", "")
            AddField("ec_delivery", "")
            AddField("ec_trn_nature", "")
            AddField("ec_trn_mode", "")
            AddField("language_code", "ENGLISH")
            AddField("next_contact_date", "")
            AddField("profile_level", 0)
            AddField("on_stop", 0)
            AddField("inv_layout", "")
            AddField("price_key", 1)
            AddField("tot_disc", 0)
            AddField("line_disc", 0)
            AddField("credit_limit", 0)
            AddField("terms", "")
            AddField("sett_disc1", 0)
            AddField("sett_days1", 0)
            AddField("sett_disc2", 0)
            AddField("sett_days2", 0)
            AddField("del_charge", 0)
            AddField("del_charge_pcnt", 0)
            AddField("min_order", 0)
            AddField("a_p_days", 0)
            AddField("due_date_type", 0)
            AddField("due_days", 30)
            AddField("sort", "")
            AddField("user1", "")
            AddField("user2", "")
            AddField("user3", "")
            AddField("notes", "")
            AddField("contact_comp_type", 0)
            AddField("contact", "")
            AddField("contact_title", "")
            AddField("contact_initials", "")
            AddField("contact_surname", "")
            AddField("contact_firstname", "")
            AddField("salute", "")
            AddField("contact_job", "")
            AddNamedField("@PS_Country", "")
        End Sub

        ''' <summary>
        ''' Each property below reads and writes the Fields entry keyed by its own name in
        ''' lowercase, which must match the name given to AddField in GenerateBlank. Renaming a
        ''' property therefore changes the key it uses.
        ''' </summary>
        Public Property Default_String() As Object
            Get
                Return Me.Fields("Default_String".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Default_String".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Insert_Flag() As Object
            Get
                Return Me.Fields("Insert_Flag".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Insert_Flag".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property User_Id() As Object
            Get
                Return Me.Fields("User_Id".ToLowerInvariant())
            End Get
            Set
                Me.Fields("User_Id".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Account() As Object
            Get
                Return Me.Fields("Account".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Account".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Account_Type() As Object
            Get
                Return Me.Fields("Account_Type".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Account_Type".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Name() As Object
            Get
                Return Me.Fields("Name".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Name".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Address() As Object
            Get
                Return Me.Fields("Address".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Address".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Address_User1() As Object
            Get
                Return Me.Fields("Address_User1".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Address_User1".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Address_User2() As Object
            Get
                Return Me.Fields("Address_User2".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Address_User2".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Postcode() As Object
            Get
                Return Me.Fields("Postcode".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Postcode".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Phone() As Object
            Get
                Return Me.Fields("Phone".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Phone".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Fax() As Object
            Get
                Return Me.Fields("Fax".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Fax".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Mobile_Number() As Object
            Get
                Return Me.Fields("Mobile_Number".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Mobile_Number".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Email() As Object
            Get
                Return Me.Fields("Email".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Email".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Internet_Address() As Object
            Get
                Return Me.Fields("Internet_Address".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Internet_Address".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Currency_Code() As Object
            Get
                Return Me.Fields("Currency_Code".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Currency_Code".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Any_Currency() As Object
            Get
                Return Me.Fields("Any_Currency".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Any_Currency".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Export_Code() As Object
            Get
                Return Me.Fields("Export_Code".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Export_Code".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Analysis() As Object
            Get
                Return Me.Fields("Analysis".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Analysis".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Tax_Code() As Object
            Get
                Return Me.Fields("Tax_Code".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Tax_Code".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Bank_Analysis() As Object
            Get
                Return Me.Fields("Bank_Analysis".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Bank_Analysis".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Vat_Reg_No() As Object
            Get
                Return Me.Fields("Vat_Reg_No".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Vat_Reg_No".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Country_Code() As Object
            Get
                Return Me.Fields("Country_Code".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Country_Code".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Ec_Delivery() As Object
            Get
                Return Me.Fields("Ec_Delivery".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Ec_Delivery".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Ec_Trn_Nature() As Object
            Get
                Return Me.Fields("Ec_Trn_Nature".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Ec_Trn_Nature".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Ec_Trn_Mode() As Object
            Get
                Return Me.Fields("Ec_Trn_Mode".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Ec_Trn_Mode".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Language_Code() As Object
            Get
                Return Me.Fields("Language_Code".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Language_Code".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Next_Contact_Date() As Object
            Get
                Return Me.Fields("Next_Contact_Date".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Next_Contact_Date".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Profile_Level() As Object
            Get
                Return Me.Fields("Profile_Level".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Profile_Level".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property On_Stop() As Object
            Get
                Return Me.Fields("On_Stop".ToLowerInvariant())
            End Get
            Set
                Me.Fields("On_Stop".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Inv_Layout() As Object
            Get
                Return Me.Fields("Inv_Layout".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Inv_Layout".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Price_Key() As Object
            Get
                Return Me.Fields("Price_Key".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Price_Key".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Tot_Disc() As Object
            Get
                Return Me.Fields("Tot_Disc".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Tot_Disc".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Line_Disc() As Object
            Get
                Return Me.Fields("Line_Disc".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Line_Disc".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Credit_Limit() As Object
            Get
                Return Me.Fields("Credit_Limit".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Credit_Limit".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Terms() As Object
            Get
                Return Me.Fields("Terms".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Terms".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Sett_Disc1() As Object
            Get
                Return Me.Fields("Sett_Disc1".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Sett_Disc1".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Sett_Days1() As Object
            Get
                Return Me.Fields("Sett_Days1".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Sett_Days1".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Sett_Disc2() As Object
            Get
                Return Me.Fields("Sett_Disc2".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Sett_Disc2".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Sett_Days2() As Object
            Get
                Return Me.Fields("Sett_Days2".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Sett_Days2".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Del_Charge() As Object
            Get
                Return Me.Fields("Del_Charge".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Del_Charge".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Del_Charge_Pcnt() As Object
            Get
                Return Me.Fields("Del_Charge_Pcnt".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Del_Charge_Pcnt".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Min_Order() As Object
            Get
                Return Me.Fields("Min_Order".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Min_Order".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property A_P_Days() As Object
            Get
                Return Me.Fields("A_P_Days".ToLowerInvariant())
            End Get
            Set
                Me.Fields("A_P_Days".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Due_Date_Type() As Object
            Get
                Return Me.Fields("Due_Date_Type".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Due_Date_Type".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Due_Days() As Object
            Get
                Return Me.Fields("Due_Days".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Due_Days".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Sort() As Object
            Get
                Return Me.Fields("Sort".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Sort".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property User1() As Object
            Get
                Return Me.Fields("User1".ToLowerInvariant())
            End Get
            Set
                Me.Fields("User1".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property User2() As Object
            Get
                Return Me.Fields("User2".ToLowerInvariant())
            End Get
            Set
                Me.Fields("User2".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property User3() As Object
            Get
                Return Me.Fields("User3".ToLowerInvariant())
            End Get
            Set
                Me.Fields("User3".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Notes() As Object
            Get
                Return Me.Fields("Notes".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Notes".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Contact_Comp_Type() As Object
            Get
                Return Me.Fields("Contact_Comp_Type".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Contact_Comp_Type".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Contact() As Object
            Get
                Return Me.Fields("Contact".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Contact".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Contact_Title() As Object
            Get
                Return Me.Fields("Contact_Title".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Contact_Title".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Contact_Initials() As Object
            Get
                Return Me.Fields("Contact_Initials".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Contact_Initials".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Contact_Surname() As Object
            Get
                Return Me.Fields("Contact_Surname".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Contact_Surname".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Contact_Firstname() As Object
            Get
                Return Me.Fields("Contact_Firstname".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Contact_Firstname".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Salute() As Object
            Get
                Return Me.Fields("Salute".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Salute".ToLowerInvariant()) = Value
            End Set
        End Property

        Public Property Contact_Job() As Object
            Get
                Return Me.Fields("Contact_Job".ToLowerInvariant())
            End Get
            Set
                Me.Fields("Contact_Job".ToLowerInvariant()) = Value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other properties, this one goes through NamedFields, under the literal key
        ''' registered by AddNamedField.
        ''' </summary>
        Public Property Country As Object
            Get
                Return NamedFields("@PS_Country")
            End Get
            Set
                NamedFields("@PS_Country") = Value
            End Set
        End Property

        ''' <summary>
        ''' Reads the industry text for the sales ledger id on a connection manager obtained from
        ''' App, not on the connection that Map holds. If several rows come back, the first column
        ''' of the last row wins. The value is written to the log before it is returned, including
        ''' when it is Nothing.
        ''' </summary>
        Private Function pelnemexGetIndustry(opco As String, sledgerId As String) As String
            Dim industryText As String = Nothing

            Using dr As IDataReader = App.GetConnectionFactory().GetConnectionManager().ExecuteReader(My.Resources.SQL_AdlibGetIndustrySQL, sledgerId)
                While dr.Read()
                    industryText = GetString(dr.GetValue(0))
                End While
            End Using

            App.GetLogger().WriteLine($"Industry: {industryText}")
            Return industryText
        End Function

        ''' <summary>
        ''' Converts a column value to text and gives an empty string for Nothing, so only a missing
        ''' row leaves pelnemexGetIndustry returning Nothing.
        ''' </summary>
        Private Function GetString(obj As Object) As String
            If obj IsNot Nothing Then
                Return obj.ToString

            Else
                Return ""
            End If
        End Function
    End Class
End Namespace
