' Builds CrmAddress objects from DataWindow DataStores for a division, a contact or a delivery
' location. It also opens the delivery address form over a window given by its handle. Each lookup
' copies columns of row 1 into the CrmAddress fields and sends exceptions to the shared exception
' manager. GetAddressByAddressId supplies the address lines for the division and contact lookups.
' The division row supplies the operating company, which later selects the formatting templates.
Imports WeldaVan

<ComClass(CrmAddressHelper.ClassId, CrmAddressHelper.InterfaceId, CrmAddressHelper.EventsId)> _
Public Class CrmAddressHelper

#Region "COM GUIDs"
    Public Const ClassId As String = "2e4367af-71d3-486f-960d-be3059cd7895"
    Public Const InterfaceId As String = "ea0311ad-bbff-4816-934a-3afdb079bc7f"
    Public Const EventsId As String = "e110cee5-73a6-4078-be56-cff822817fa0"
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Always returns 1 and does no set-up.
    ''' </summary>
    Public Function InitialiseFramework() As Integer
        Return 1
    End Function

    Public Function GetDivisionAddressByDivision(ByVal ai_divno As Integer, ByVal ai_contno As Integer) As CrmAddress

        Try

            ' The Using blocks dispose each DataStore, even on the early returns inside them.
            Using ds_contact As New WeldaVan.DataWindow.DataStore("d_detail_contact")

                ' Without a contact row no address is built, and Nothing is returned before the
                ' division is read.
                If ds_contact.Retrieve(ai_contno) < 1 Then
                    Return Nothing
                End If

                Dim address As CrmAddress

                Using ds_division As New WeldaVan.DataWindow.DataStore("d_detail_division")
                    ds_division.Retrieve(ai_divno)
                    ' The address lines come from the division's address number; the contact
                    ' supplies only the name.
                    address = GetAddressByAddressId(ds_division.GetItem(1, "division_addrno"))
                    address.DivisionName = ds_division.GetItem(1, "division_divname")
                    address.OperatingCompany = ds_division.GetItem(1, "division_opcompany")
                End Using

                ' Trim drops the joining space when the forename or surname is empty.
                address.ContactName = Trim(ds_contact.GetItem(1, "contact_forename") + " " + ds_contact.GetItem(1, "contact_surname"))

                Return address

            End Using

        Catch ex As Exception
            ' After a handled exception the method falls through to return Nothing.
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

        Return Nothing

    End Function

    Public Function ShowAddressDialog(ByVal quoteno As Integer, ByVal handle As Long) As System.Windows.Forms.DialogResult
        Dim nativeWindow As New System.Windows.Forms.NativeWindow()
        Try

            ' Wrapping the caller's window handle in a NativeWindow lets ShowDialog make the form
            ' modal to that window.
            nativeWindow.AssignHandle(New IntPtr(handle))

            Using frm As New DeliveryAddressForm()
                frm.SetQuoteNo(quoteno)
                Return frm.ShowDialog(nativeWindow)
            End Using

        Catch ex As Exception
            ' No value is returned on an exception, so the caller gets the default
            ' DialogResult.None.
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        Finally
            ' Detaches the wrapper from the window, which the caller still owns, whether or not
            ' the dialog succeeded.
            If nativeWindow IsNot Nothing Then nativeWindow.ReleaseHandle()
        End Try


    End Function

    Public Function GetContactAddress(ByVal ai_contno As Integer) As CrmAddress

        Try

            Using ds_contact As New WeldaVan.DataWindow.DataStore("d_detail_contact")

                If ds_contact.Retrieve(ai_contno) < 1 Then
                    Return Nothing
                End If

                Dim address As CrmAddress

                ' Here the address lines come from the contact's own address number, and the
                ' division is found through the contact's division number.
                address = GetAddressByAddressId(ds_contact.GetItem(1, "contact_addrno"))

                address.ContactName = Trim(ds_contact.GetItem(1, "contact_forename") + " " + ds_contact.GetItem(1, "contact_surname"))

                Using ds_division As New WeldaVan.DataWindow.DataStore("d_detail_division")
                    ds_division.Retrieve(ds_contact.GetItem(1, "contact_divno"))
                    address.DivisionName = ds_division.GetItem(1, "division_divname")
                    address.OperatingCompany = ds_division.GetItem(1, "division_opcompany")
                End Using

                Return address

            End Using

        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

        Return Nothing

    End Function


    ''' <summary>
    ''' Has no try block, so exceptions reach the calling method's handler. A missing address row
    ''' yields an empty CrmAddress rather than Nothing, so callers can set its fields without a null
    ''' check.
    ''' </summary>
    Private Function GetAddressByAddressId(ByVal ai_addressId As Integer) As CrmAddress
        Using ds_delivery As New WeldaVan.DataWindow.DataStore("d_detail_address")

            If ds_delivery.Retrieve(ai_addressId) > 0 Then
                Dim address As New CrmAddress
                address.AddressLine1 = ds_delivery.GetItem(1, "address_address1")
                address.AddressLine2 = ds_delivery.GetItem(1, "address_address2")
                address.AddressLine3 = ds_delivery.GetItem(1, "address_address3")

                address.AddressLine4 = ds_delivery.GetItem(1, "address_address4")
                address.AddressLine5 = ds_delivery.GetItem(1, "address_address5")
                address.Country = ds_delivery.GetItem(1, "address_country")
                address.Postcode = ds_delivery.GetItem(1, "address_postcode")
                Return address
            End If
        End Using
        Return New CrmAddress
    End Function

    Public Function GetDeliveryLocationAddress(ByVal ai_locationId As Integer, ByVal ai_contno As Integer) As CrmAddress

        Try
            ' Created before the lookup, so an unknown location still returns an empty CrmAddress.
            ' Only an exception returns Nothing.
            Dim address As New CrmAddress
            Using ds_delivery As New WeldaVan.DataWindow.DataStore("d_detail_deliverylocations")

                If ds_delivery.Retrieve(ai_locationId) > 0 Then
                    address.AddressLine1 = ds_delivery.GetItem(1, "deliverylocations_locaddress1")
                    address.AddressLine2 = ds_delivery.GetItem(1, "deliverylocations_locaddress2")
                    address.AddressLine3 = ds_delivery.GetItem(1, "deliverylocations_locaddress3")
                    address.AddressLine4 = ds_delivery.GetItem(1, "deliverylocations_locaddress4")
                    address.AddressLine5 = ds_delivery.GetItem(1, "deliverylocations_locaddress5")
                    address.Country = ds_delivery.GetItem(1, "deliverylocations_country")
                    address.Postcode = ds_delivery.GetItem(1, "deliverylocations_postcode")
                    address.LocationName = ds_delivery.GetItem(1, "deliverylocations_locationname")
                    address.LocationDescription = ds_delivery.GetItem(1, "deliverylocations_locationdescription")

                    Dim divno As String = ds_delivery.GetItem(1, "deliverylocations_divno")
                    ' Division and contact details are filled only when the location's division
                    ' number is numeric and the contact row exists. Otherwise only the location's
                    ' address, names, country and postcode are set.
                    If IsNumeric(divno) Then

                        Using ds As New WeldaVan.DataWindow.DataStore("d_detail_contact")

                            If ds.Retrieve(ai_contno) >= 1 Then

                                Using ds_division As New WeldaVan.DataWindow.DataStore("d_detail_division")
                                    ds_division.Retrieve(divno)
                                    address.DivisionName = ds_division.GetItem(1, "division_divname")
                                    address.OperatingCompany = ds_division.GetItem(1, "division_opcompany")
                                End Using

                                address.ContactName = Trim(ds.GetItem(1, "contact_forename") + " " + ds.GetItem(1, "contact_surname"))

                            End If

                        End Using

                    End If

                End If


            End Using

            Return address

        Catch ex As Exception

            UI.ErrorHandler.ExceptionManager.HandleError(ex)

            Return Nothing

        End Try

    End Function


End Class
