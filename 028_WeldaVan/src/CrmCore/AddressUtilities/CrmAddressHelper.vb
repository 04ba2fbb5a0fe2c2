' Loads CrmAddress objects from DataStore records and shows the address dialogs. Each Get method
' starts either from an address record, through GetAddressByAddressId, or from a delivery-location
' row. It then adds the division name, operating company and contact name from the division and
' contact records. Because OperatingCompany is set here, the returned objects can go straight to
' the formatting methods of CrmAddress. Errors are reported through ExceptionManager rather than
' thrown, so callers may receive Nothing or a partly filled address.
Imports EvtaRo
Imports System.Runtime.InteropServices
Imports WeldaVan.DataWindow
Imports WeldaVan.UI.ErrorHandler

Namespace CrmCore.AddressUtilities
<ComClass("92339d65-954a-4a2c-a1f2-f4c0e60d5613", "698e8fbe-f5ff-4886-b648-b8ec2fb63883", "cf063864-db2b-4fa5-9f4e-bc27ce218e11")>
Public Class CrmAddressHelper

    ''' <summary>
    ''' These constants repeat the ComClass GUIDs that COM uses to identify the class, its interface
    ''' and its events.
    ''' </summary>
    Public Const ClassId As String = "92339d65-954a-4a2c-a1f2-f4c0e60d5613"

    Public Const InterfaceId As String = "698e8fbe-f5ff-4886-b648-b8ec2fb63883"

    Public Const EventsId As String = "cf063864-db2b-4fa5-9f4e-bc27ce218e11"

    ''' <summary>
    ''' Show the dialog box to change a the delivery address
    ''' </summary>
    ''' <returns>Dialog Results</returns>
    Public Function ShowAddressChangeDialog() As Object
        ' The Using block disposes the form once ShowDialog returns; the result comes back typed
        ' as Object.
        Using AddressChangeWindow As New AddressChangeForm
            Return AddressChangeWindow.ShowDialog
        End Using
    End Function

    ''' <summary>
    ''' Show the dialog box to change a the delivery address
    ''' </summary>
    ''' <param name="quoteno">Quotation number</param>
    ''' <param name="handle">hadle of the owner</param>
    ''' <returns>dialog result</returns>
    Public Function ShowAddressDialog(quoteno As Integer, ByVal handle As Long) As DialogResult
        ' NativeWindow wraps the caller's raw window handle so it can act as the dialog's owner
        ' without creating a new window.
        Dim window As New NativeWindow


        Try
            window.AssignHandle(New IntPtr(handle))

            Using AddressChangeForm As New DeliveryAddressForm()
                AddressChangeForm.SetQuoteNo(quoteno)
                Dim result = AddressChangeForm.ShowDialog(window)
                ' Only OK is passed through; Cancel or any other result is reported as -1, which
                ' is not a named DialogResult member.
                If result = Windows.Forms.DialogResult.OK Then
                    Return DialogResult.OK
                Else
                    Return CType(-1, DialogResult)
                End If
            End Using
        Catch ex As Exception
            'Sink
            ExceptionManager.HandleError(ex)
        Finally
            ' ReleaseHandle detaches the wrapper on every path, including errors, so the borrowed
            ' handle does not stay assigned; it does not destroy the window.
            If window IsNot Nothing Then
                window.ReleaseHandle()
            End If
        End Try

        ' This line is reached only after an exception, since both branches inside the Using block
        ' return.
        Return CType(-1, DialogResult)

    End Function
    ''' <summary>
    ''' Returns the address of the primary location
    ''' </summary>
    ''' <param name="ai_divno">Division Number</param>
    ''' <param name="ai_contno">Contact Number (Pass NULL for division level addresses </param>
    Public Function GetDivisionAddressByDivision(ByVal ai_divno As Integer, ByVal ai_contno As Integer) As CrmAddress
        ' Reads the division first to find its address record, then overlays the division's name
        ' and operating company. A contact number below 1 means a division-level address with a
        ' blank contact name. An unknown contact leaves ContactName as GetAddressByAddressId left
        ' it. Returns Nothing if an error occurs before the address is built.
        Dim toReturn As CrmAddress = Nothing
        Try
            Using contactDW As New DataStore("d_detail_contact", App.SharedInstance)
                Using divDW As New DataStore("d_detail_division", App.SharedInstance)


                    divDW.Retrieve(ai_divno)
                    toReturn = GetAddressByAddressId(divDW.GetItem(1, "division_addrno"))
                    toReturn.DivisionName = divDW.GetItem(1, "division_divname")
                    toReturn.OperatingCompany = divDW.GetItem(1, "division_opcompany")
                End Using
                If ai_contno < 1 Then
                    toReturn.ContactName = ""
                Else
                    If contactDW.Retrieve(ai_contno) >= 1 Then
                        toReturn.ContactName = Trim(contactDW.GetItem(1, "contact_forename") & " " & contactDW.GetItem(1, "contact_surname"))
                    End If
                End If
            End Using
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            'Sink
        End Try
        Return toReturn
    End Function

    Public Function GetContactAddress(ByVal ai_contno As Integer) As CrmAddress
        ' Returns Nothing when the contact is not found or an error occurs. Otherwise the
        ' contact's own address record is used, and the contact's division supplies the division
        ' name and operating company.
        Dim toReturn As CrmAddress = Nothing
        Try
            Using contactDW As New DataStore("d_detail_contact", App.SharedInstance)
                If contactDW.Retrieve(ai_contno) >= 1 Then
                    toReturn = GetAddressByAddressId(contactDW.GetItem(1, "contact_addrno"))
                    toReturn.ContactName = Trim(contactDW.GetItem(1, "contact_forename") & " " & contactDW.GetItem(1, "contact_surname"))

                    Using divDW As New DataStore("d_detail_division", App.SharedInstance)
                        divDW.Retrieve(contactDW.GetItem(1, "contact_divno"))
                        toReturn.DivisionName = divDW.GetItem(1, "division_divname")
                        toReturn.OperatingCompany = divDW.GetItem(1, "division_opcompany")
                    End Using
                End If
            End Using
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            'Sink
        End Try
        Return toReturn
    End Function

    ''' <summary>
    ''' Returns a new object even when no address row exists, so callers can set further fields
    ''' without a null check. The address record supplies four lines, so AddressLine5 is left unset.
    ''' Errors are not caught here and go to the calling method's handler.
    ''' </summary>
    Private Function GetAddressByAddressId(ByVal ai_addressId As Integer) As CrmAddress
        Using addressDW As New DataStore("d_detail_address", App.SharedInstance)
            If addressDW.Retrieve(ai_addressId) > 0 Then
                Return New CrmAddress With {
                    .AddressLine1 = addressDW.GetItem(1, "address_address1"),
                    .AddressLine2 = addressDW.GetItem(1, "address_address2"),
                    .AddressLine3 = addressDW.GetItem(1, "address_address3"),
                    .AddressLine4 = addressDW.GetItem(1, "address_address4"),
                    .Country = addressDW.GetItem(1, "address_country"),
                    .Postcode = addressDW.GetItem(1, "address_postcode")
                    }
            Else
                Return New CrmAddress
            End If
        End Using

    End Function

    Public Function GetDeliveryLocationAddress(ByVal ai_locationId As Integer, ai_contno As Integer) As CrmAddress
        Try

            ' Created up front so that an unknown location still yields an empty address rather
            ' than Nothing; Nothing is returned only on error.
            Dim toReturn As New CrmAddress()
            Using locDW As New DataStore("d_detail_deliverylocations", App.SharedInstance)
                If locDW.Retrieve(ai_locationId) > 0 Then
                    toReturn.AddressLine1 = locDW.GetItem(1, "deliverylocations_locaddress1")
                    toReturn.AddressLine2 = locDW.GetItem(1, "deliverylocations_locaddress2")
                    toReturn.AddressLine3 = locDW.GetItem(1, "deliverylocations_locaddress3")
                    toReturn.AddressLine4 = locDW.GetItem(1, "deliverylocations_locaddress4")
                    toReturn.Country = locDW.GetItem(1, "deliverylocations_country")
                    ' This operating company is kept only when the contact lookup below finds no
                    ' row. A found contact's division overwrites it, and the final value then
                    ' selects the formatting templates.
                    toReturn.OperatingCompany = locDW.GetItem(1, "deliverylocations_opco")
                    toReturn.Postcode = locDW.GetItem(1, "deliverylocations_postcode")
                    toReturn.LocationName = locDW.GetItem(1, "deliverylocations_locationname")
                    toReturn.LocationDescription = locDW.GetItem(1, "deliverylocations_locationdescription")


                    Dim ls_deliveryDivision As String
                    Using contactDW As New DataStore("d_detail_contact", App.SharedInstance)
                        If contactDW.Retrieve(ai_contno) >= 1 Then
                            ls_deliveryDivision = contactDW.GetItem(1, "contact_divno")
                            Using divDW As New DataStore("d_detail_division", App.SharedInstance)
                                divDW.Retrieve(ls_deliveryDivision)
                                toReturn.DivisionName = divDW.GetItem(1, "division_divname")
                                toReturn.OperatingCompany = divDW.GetItem(1, "division_opcompany")
                            End Using
                            ' The contact name is filled only when the contact exists; forename
                            ' and surname are joined and trimmed, so a missing part leaves no
                            ' stray space.
                            toReturn.ContactName = Trim(contactDW.GetItem(1, "contact_forename") & " " & contactDW.GetItem(1, "contact_surname"))
                        End If
                    End Using

                End If
                Return toReturn
            End Using
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            Return Nothing
        End Try

    End Function

End Class
End Namespace
