' Loads address data for a contact, a division or a delivery location and formats it into
' printable lines using templates configured per operating company. The shared loaders read
' Contact, Division, Address and DeliveryLocation records and copy their columns into the public
' fields. The formatting methods read a system option for the current OperatingCompany and use it
' as a template. GetFormattedLinesByOption then fills in bracketed tokens, splits the result into
' lines, resolves alternatives and tidies stray commas. OperatingCompany should be set before
' formatting, because it decides which template is read.
Imports WeldaVan.HostedApi.Business

Namespace XmlApi.Common

    Public Class CrmAddress
        Inherits BaseObject

        ''' <summary>
        ''' Key for the per-company system option lookups in the formatting methods; the loaders
        ''' take it from the division, overriding any value from a delivery location.
        ''' </summary>
        Public OperatingCompany As String
        Public DivisionName As String
        Public ContactName As String
        Public LocationName As String
        Public LocationDescription As String
        Public AddressLine1 As String
        Public AddressLine2 As String
        Public AddressLine3 As String
        Public AddressLine4 As String
        Public AddressLine5 As String
        Public Country As String
        Public Postcode As String

        ''' <summary>
        ''' Friend, so callers outside this assembly get instances through the shared loaders. Each
        ''' construction first has the app check its minimum version.
        ''' </summary>
        Friend Sub New(ByVal appObject As App)
            MyBase.New(appObject)
            appObject.VerifyMinimumVersion("652601102")
        End Sub
        Public Function GetFormattedLines() As String()
            Dim ls_option As String
            ' The "Deliver to" template for this company goes through the shared token processing
            ' below.
            ls_option = AppObject.GetPsSystem.GetSystemOption("Deliver to", OperatingCompany)
            Return GetFormattedLinesByOption(ls_option)
        End Function
        Public Function GetFormattedDeliveryNotes() As String()
            Dim ls_option As String
            ' The delivery notes template uses the same token grammar as the address lines.
            ls_option = AppObject.GetPsSystem.GetSystemOption("Delivery Notes", OperatingCompany)
            Return GetFormattedLinesByOption(ls_option)
        End Function
        ''' <summary>
        ''' Returns one entry per [#NL]-separated template line. When the template contains [CAL],
        ''' the remaining address lines are appended, blank entries are dropped and the result is
        ''' padded to at least six entries.
        ''' </summary>
        Public Function GetFormattedLinesByOption(ByVal as_option As String) As String()
            Dim ls_option As String
            Dim ls_formattedOption As String
            Dim ls_lastLine As String
            Dim ll_count As Integer
            Dim ll_countToTest As Integer
            Dim ls_inputsplits() As String
            Dim ll_loop As Integer
            Dim ll_loop2 As Integer

            ls_option = as_option
            ' The substituted copy is edited below, while ls_option keeps the raw template for the
            ' [CAL] checks later.
            ls_formattedOption = ls_option
            Dim la_Lines As New List(Of String)

            'begin conversion
            ls_formattedOption = Trim(Replace(ls_formattedOption, "[A1]", AddressLine1))
            ' Tokens are replaced in a fixed order, and the whole string is trimmed after each
            ' step. Country and Postcode have no token here.
            ls_formattedOption = Trim(Replace(ls_formattedOption, "[A2]", AddressLine2))
            ls_formattedOption = Trim(Replace(ls_formattedOption, "[A3]", AddressLine3))
            ls_formattedOption = Trim(Replace(ls_formattedOption, "[A4]", AddressLine4))
            ls_formattedOption = Trim(Replace(ls_formattedOption, "[A5]", AddressLine5))
            ls_formattedOption = Trim(Replace(ls_formattedOption, "[CN]", ContactName))
            ls_formattedOption = Trim(Replace(ls_formattedOption, "[DN]", DivisionName))
            ls_formattedOption = Trim(Replace(ls_formattedOption, "[LN]", LocationName))
            ls_formattedOption = Trim(Replace(ls_formattedOption, "[LD]", LocationDescription))

            ' Each [#NL] starts a new output entry; a template with no [#NL] yields a single
            ' entry.
            la_Lines.AddRange(Split(ls_formattedOption, "[#NL]"))

            For ll_loop = 0 To la_Lines.Count - 1 Step 1
                ls_lastLine = Trim(la_Lines.Item(ll_loop))
                'get xor line
                ls_inputsplits = Split(ls_lastLine, "[#XOR]")
                ls_lastLine = ""
                ' Keeps the first [#XOR] alternative that is not blank, else an empty line. For
                ' example, "[DN][#XOR][CN]" becomes the contact name when the division name is
                ' empty.
                For ll_loop2 = LBound(ls_inputsplits) To UBound(ls_inputsplits) Step 1
                    If Trim(ls_inputsplits(ll_loop2)) <> "" Then
                        ls_lastLine = Trim(ls_inputsplits(ll_loop2))
                        Exit For
                    End If
                Next
                'tidy up the line
                'start
                Do While Left(ls_lastLine, 1) = ","
                    ls_lastLine = ls_lastLine.Substring(1)
                Loop
                'tidy up the line
                'end
                Do While Right(ls_lastLine, 1) = ","
                    ls_lastLine = ls_lastLine.Substring(0, ls_lastLine.Length - 1)
                Loop
                ' Together with the two loops above, this strips commas left by empty values. For
                ' example, ",Town,,County," becomes "Town,County". A comma followed by a space is
                ' not collapsed.
                Do While ls_lastLine.Contains(",,")
                    ls_lastLine = Replace(ls_lastLine, ",,", ",")
                Loop
                ' A line consisting only of [CAL] is a marker. It is blanked here, and its effect
                ' comes from the block below.
                Do While ls_lastLine = "[CAL]"
                    ls_lastLine = ""
                Loop
                la_Lines(ll_loop) = Trim(ls_lastLine)
            Next

            'tidy up extra lines
            If ls_option.Contains("[CAL]") Then
                ' Select Case True takes the first true case, so the highest address token present
                ' in the raw template wins. The count is set one past that line, for example [A2]
                ' gives 3, even if that line's value was empty.
                Select Case True
                    Case ls_option.Contains("[A5]")
                        ll_countToTest = 6
                    Case ls_option.Contains("[A4]")
                        ll_countToTest = 5
                    Case ls_option.Contains("[A3]")
                        ll_countToTest = 4
                    Case ls_option.Contains("[A2]")
                        ll_countToTest = 3
                    Case ls_option.Contains("[A1]")
                        ll_countToTest = 2
                    Case Else
                        ll_countToTest = 1
                End Select
                For ll_count = ll_countToTest To 5
                    Select Case ll_count
                        Case 1
                            la_Lines.Add(Trim(AddressLine1))
                        Case 2
                            la_Lines.Add(Trim(AddressLine2))
                        Case 3
                            la_Lines.Add(Trim(AddressLine3))
                        Case 4
                            la_Lines.Add(Trim(AddressLine4))
                        Case 5
                            la_Lines.Add(Trim(AddressLine5))
                    End Select
                Next
                ' Runs backwards so RemoveAt does not shift entries still to be checked. This
                ' drops every blank entry, including those produced by the template itself.
                For ll_loop = (la_Lines.Count - 1) To 0 Step -1
                    If la_Lines.Item(ll_loop) = "" Then la_Lines.RemoveAt(ll_loop)
                Next
                ' Pads to six entries. Example: for "[A1][#NL][A2][#NL][CAL]" with A2 empty and A3
                ' "Town", A4 "County", the list is "1 High St","","","Town","County","". After
                ' removal three entries remain, and the loop from 3 to 5 adds three blanks.
                For ll_loop = la_Lines.Count To 5
                    la_Lines.Add("")
                Next
            End If
            'tidy up extra lines
            'end
            Return la_Lines.ToArray()
        End Function
        Public Function GetDivisionName() As String
            Return DivisionName
        End Function
        Public Function GetContactName() As String
            Return ContactName
        End Function
        Public Function GetPostCode() As String
            Return Postcode
        End Function
        Public Function GetCountry() As String
            Return Country
        End Function
        Public Overrides Function ToString() As String
            Dim ls_toString As String
            ls_toString = "Contact Name: " & ContactName & vbCrLf
            ls_toString += "Division Name: " & DivisionName & vbCrLf
            ls_toString += "Address 1: " & AddressLine1 & vbCrLf
            ls_toString += "Address 2: " & AddressLine2 & vbCrLf
            ls_toString += "Address 3: " & AddressLine3 & vbCrLf
            ls_toString += "Address 4: " & AddressLine4 & vbCrLf
            ls_toString += "Address 5: " & AddressLine5 & vbCrLf
            ls_toString += "Postcode: " & Postcode & vbCrLf
            ls_toString += "Location Name: " & LocationName & vbCrLf
            ls_toString += "Location Description: " & LocationDescription & vbCrLf
            ls_toString += "Operating Company: " & OperatingCompany
            Return ls_toString
        End Function

        Protected Overrides Function GetNewInternalObject() As Object
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns Nothing when the contact does not load. Otherwise it returns the division's
        ''' address, labelled with the division and the contact's name.
        ''' </summary>
        Public Shared Function GetDivisionAddressByDivision(ByVal appObject As App, ByVal divno As Integer, contno As Integer) As CrmAddress
            Dim lca_address As CrmAddress

            lca_address = Nothing
            Using lo_cont = New Contact(appObject)
                If lo_cont.Load(contno) < 1 Then
                    Return lca_address
                End If
                Using lo_div = New Division(appObject)
                    lo_div.Load(divno)
                    ' GetAddressByAddressId returns an object even when the address does not load,
                    ' so the fields below are set on an empty address in that case.
                    lca_address = GetAddressByAddressId(appObject, lo_div.GetItem(1, "division_addrno"))
                    lca_address.DivisionName = lo_div.GetItem(1, "division_divname")
                    lca_address.OperatingCompany = lo_div.GetItem(1, "division_opcompany")
                End Using
                ' Trim removes the joining space when either the forename or the surname is empty.
                lca_address.ContactName = Trim(lo_cont.GetItem(1, "contact_forename") + " " + lo_cont.GetItem(1, "contact_surname"))
            End Using
            Return lca_address
        End Function
        Public Function GetFormattedDeliveryName() As String
            Dim ls_option As String
            Dim ls_formattedOption As String
            Dim ls_inputsplits() As String
            Dim ll_loop2 As Integer

            ' This template is handled on its own: it has no address tokens, no [#NL] splitting
            ' and no comma tidying.
            ls_option = AppObject.GetPsSystem.GetSystemOption("post delivery name", OperatingCompany)
            ls_formattedOption = ls_option

            'begin conversion
            ls_formattedOption = Trim(Replace(ls_formattedOption, "[CN]", ContactName))
            ls_formattedOption = Trim(Replace(ls_formattedOption, "[DN]", DivisionName))
            ls_formattedOption = Trim(Replace(ls_formattedOption, "[LN]", LocationName))
            ls_formattedOption = Trim(Replace(ls_formattedOption, "[LD]", LocationDescription))

            ' As in GetFormattedLinesByOption, the first non-blank [#XOR] alternative is kept; if
            ' all are blank, the result is empty.
            ls_inputsplits = Split(ls_formattedOption, "[#XOR]")
            ls_formattedOption = ""
            For ll_loop2 = LBound(ls_inputsplits) To UBound(ls_inputsplits) Step 1
                If Trim(ls_inputsplits(ll_loop2)) <> "" Then
                    ls_formattedOption = Trim(ls_inputsplits(ll_loop2))
                    Exit For
                End If
            Next
            Return ls_formattedOption
        End Function
        ''' <summary>
        ''' Returns Nothing when the contact does not load. Otherwise it combines the contact's own
        ''' address with the name and operating company of the contact's division.
        ''' </summary>
        Public Shared Function GetContactAddress(ByVal appObject As App, contno As Integer) As CrmAddress
            Dim lca_address As CrmAddress

            lca_address = Nothing
            Using lo_cont = New Contact(appObject)
                If lo_cont.Load(contno) < 1 Then
                    Return lca_address
                End If
                lca_address = GetAddressByAddressId(appObject, lo_cont.GetItem(1, "contact_addrno"))
                lca_address.ContactName = Trim(lo_cont.GetItem(1, "contact_forename") + " " + lo_cont.GetItem(1, "contact_surname"))
                Using lo_div = New Division(appObject)
                    ' The division comes from the contact record, not from the address.
                    lo_div.Load(lo_cont.GetItem(1, "contact_divno"))
                    lca_address.DivisionName = lo_div.GetItem(1, "division_divname")
                    lca_address.OperatingCompany = lo_div.GetItem(1, "division_opcompany")
                End Using
            End Using
            Return lca_address
        End Function
        Private Shared Function GetAddressByAddressId(ByVal appObject As App, ByVal addressId As Integer) As CrmAddress
            Dim lca_new As CrmAddress

            Using lo_address = New Address(appObject)
                If lo_address.Load(addressId) > 0 Then
                    lca_new = New CrmAddress(appObject)
                    lca_new.AddressLine1 = lo_address.GetItem(1, "address_address1")
                    lca_new.AddressLine2 = lo_address.GetItem(1, "address_address2")
                    lca_new.AddressLine3 = lo_address.GetItem(1, "address_address3")
                    lca_new.AddressLine4 = lo_address.GetItem(1, "address_address4")
                    lca_new.Country = lo_address.GetItem(1, "address_country")
                    lca_new.Postcode = lo_address.GetItem(1, "address_postcode")
                    Return lca_new
                Else
                    Return New CrmAddress(appObject)
                End If
            End Using
        End Function

        Public Shared Function GetDeliveryLocationAddress(ByVal appObject As App, ByVal locationId As Integer, contno As Integer) As CrmAddress
            ' Created up front, so this method always returns an object, empty if the location
            ' does not load.
            Dim lca_deliveryAddress As New CrmAddress(appObject)
            Dim ls_divnumber As String

            Using lo_deliveryLocation As New DeliveryLocation(appObject)
                If lo_deliveryLocation.Load(locationId) > 0 Then
                    lca_deliveryAddress.AddressLine1 = lo_deliveryLocation.GetItem(1, "deliverylocations_locaddress1")
                    lca_deliveryAddress.AddressLine2 = lo_deliveryLocation.GetItem(1, "deliverylocations_locaddress2")
                    lca_deliveryAddress.AddressLine3 = lo_deliveryLocation.GetItem(1, "deliverylocations_locaddress3")
                    lca_deliveryAddress.AddressLine4 = lo_deliveryLocation.GetItem(1, "deliverylocations_locaddress4")
                    lca_deliveryAddress.Country = lo_deliveryLocation.GetItem(1, "deliverylocations_country")
                    ' This value is replaced by the division's operating company when the contact
                    ' loads.
                    lca_deliveryAddress.OperatingCompany = lo_deliveryLocation.GetItem(1, "deliverylocations_opco")
                    lca_deliveryAddress.Postcode = lo_deliveryLocation.GetItem(1, "deliverylocations_postcode")
                    lca_deliveryAddress.LocationName = lo_deliveryLocation.GetItem(1, "deliverylocations_locationname")
                    lca_deliveryAddress.LocationDescription = lo_deliveryLocation.GetItem(1, "deliverylocations_locationdescription")
                    Using lo_cont As New Contact(appObject)
                        If (lo_cont.Load(contno)) < 1 Then
                            ' When the contact does not load, only the location's fields are
                            ' returned, with no division or contact name.
                            Return lca_deliveryAddress
                        End If
                        ls_divnumber = lo_cont.GetItem(1, "contact_divno")
                        Using lo_div As New Division(appObject)
                            lo_div.Load(ls_divnumber)
                            lca_deliveryAddress.DivisionName = lo_div.GetItem(1, "division_divname")
                            lca_deliveryAddress.OperatingCompany = lo_div.GetItem(1, "division_opcompany")
                        End Using
                        lca_deliveryAddress.ContactName = Trim(lo_cont.GetItem(1, "contact_forename") + " " + lo_cont.GetItem(1, "contact_surname"))
                    End Using
                End If
            End Using
            Return lca_deliveryAddress
        End Function
    End Class
End Namespace
