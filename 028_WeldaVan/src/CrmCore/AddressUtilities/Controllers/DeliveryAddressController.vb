' Fills, loads and saves the delivery details of a quote. Each Populate method picks an id, using
' the optional argument unless it is -1 and otherwise the id stored on the details. It then
' fetches a CrmAddress through the helper and hands it to PopulateAddress, which copies name,
' lines, postcode, country and notes. LoadAddressDetails and SaveAddressDetails read and write the
' quote through queries kept in the resources, and LoadCountries supplies the picker list.
Imports System.Collections.Generic
Imports WeldaVan.CrmCore
Imports Resources = WeldaVan.CrmCore.Resources
Imports WeldaVan.Core


Namespace CrmCore.AddressUtilities.Controllers

  Public Class DeliveryAddressController
    Implements IDeliveryAddressController

    Private _crmAddressHelper As New CrmAddressHelper

    Public Sub PopulateContactAddress(ao_deliveryDetails As DeliveryDetails, Optional ai_contno As Integer = -1) Implements IDeliveryAddressController.PopulateContactAddress
      Dim lo_crmAddress As New CrmAddress

      ' Passing a contact number overrides the details' own Contno; the default -1 means
      ' ao_deliveryDetails.Contno is used.
      lo_crmAddress = _crmAddressHelper.GetContactAddress(If(ai_contno <> -1, ai_contno, ao_deliveryDetails.Contno))
      PopulateAddress(lo_crmAddress, ao_deliveryDetails)
    End Sub

    Public Sub PopulateDivisionAddress(ao_deliveryDetails As DeliveryDetails, Optional ai_divno As Integer = -1) Implements IDeliveryAddressController.PopulateDivisionAddress
      Dim lo_crmAddress As New CrmAddress

      lo_crmAddress = _crmAddressHelper.GetDivisionAddressByDivision( _
        If(ai_divno <> -1, ai_divno, ao_deliveryDetails.Divno), ao_deliveryDetails.Contno)
      PopulateAddress(lo_crmAddress, ao_deliveryDetails)
    End Sub

    Public Sub PopulateLocationAddress(ao_deliveryDetails As DeliveryDetails, Optional ai_locationId As Integer = -1) Implements IDeliveryAddressController.PopulateLocationAddress
      Dim lo_crmAddress As New CrmAddress

      ' The test here is written as = -1. A details object loaded with no default location also
      ' carries -1, and that value is passed to the helper unchanged.
      lo_crmAddress = _crmAddressHelper.GetDeliveryLocationAddress( _
        If(ai_locationId = -1, ao_deliveryDetails.DefaultLocationID, ai_locationId), ao_deliveryDetails.Contno)
      PopulateAddress(lo_crmAddress, ao_deliveryDetails)
    End Sub

    Private Sub PopulateAddress(ao_crmAddress As CrmAddress, ao_deliveryDetails As DeliveryDetails)
      Dim ls_name = ao_crmAddress.GetFormattedDeliveryName()

      ' The delivery name is overwritten only when the opco has a non-empty 'post delivery name'
      ' system option; otherwise the existing name is kept.
      If App.SharedInstance.GetPsSystem().GetSystemOption("post delivery name", ao_deliveryDetails.Opco) <> "" Then
        ao_deliveryDetails.Name = ls_name
      End If

      ' Indexes 0 to 4 are read, so the formatted lines must hold at least five entries.
      Dim as_addresses() = ao_crmAddress.GetFormattedLines
      ao_deliveryDetails.DeliveryAddress1 = as_addresses(0)
      ao_deliveryDetails.DeliveryAddress2 = as_addresses(1)
      ao_deliveryDetails.DeliveryAddress3 = as_addresses(2)
      ao_deliveryDetails.DeliveryAddress4 = as_addresses(3)
      ao_deliveryDetails.DeliveryAddress5 = as_addresses(4)

      ao_deliveryDetails.Postcode = ao_crmAddress.GetPostCode()
      ao_deliveryDetails.Country = ao_crmAddress.GetCountry()

      Dim as_notes() = ao_crmAddress.GetFormattedDeliveryNotes
      ' Only the first two notes fit the two note fields. Further entries are dropped, and a
      ' missing note clears its field to an empty string.
      Select Case as_notes.Count
        Case 0
          ao_deliveryDetails.DeliveryNotes1 = ""
          ao_deliveryDetails.DeliveryNotes2 = ""
        Case 1
          ao_deliveryDetails.DeliveryNotes1 = as_notes(0)
          ao_deliveryDetails.DeliveryNotes2 = ""
        Case Else
          ao_deliveryDetails.DeliveryNotes1 = as_notes(0)
          ao_deliveryDetails.DeliveryNotes2 = as_notes(1)
      End Select
    End Sub

    Public Function SaveAddressDetails(ao_deliveryDetail As DeliveryDetails) As Boolean Implements IDeliveryAddressController.SaveAddressDetails

      ' Arguments bind in order to the placeholders of the resource query, with Quoteno last. The
      ' method reports success only when the scalar result converts to 0.
      If CInt(App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteScalar( _
          Resources.Resources.UpdateDeliveryDetails, _
            ao_deliveryDetail.CustomerRef, ao_deliveryDetail.Name, _
            ao_deliveryDetail.DeliveryAddress1, ao_deliveryDetail.DeliveryAddress2, _
            ao_deliveryDetail.DeliveryAddress3, ao_deliveryDetail.DeliveryAddress4, ao_deliveryDetail.DeliveryAddress5, _
            ao_deliveryDetail.Country, ao_deliveryDetail.Postcode, _
            ao_deliveryDetail.DeliveryNotes1, ao_deliveryDetail.DeliveryNotes2, ao_deliveryDetail.Quoteno)) = 0 Then
        Return True
      Else
        Return False
      End If
    End Function

    Public Function LoadAddressDetails(ai_quoteno As Integer) As DeliveryDetails Implements IDeliveryAddressController.LoadAddressDetails

      Dim lo_deliveryDetail As DeliveryDetails = Nothing

      Try
        Using lo_reader As System.Data.IDataReader = App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteReader( _
            Resources.Resources.SelectDeliveryDetails, ai_quoteno)
          ' With no matching quote the reader yields no row and Nothing is returned. The same
          ' happens when any read or conversion throws, after the handler reports it.
          If lo_reader.Read() Then
            lo_deliveryDetail = New DeliveryDetails

            With lo_deliveryDetail
              .Quoteno = ai_quoteno
              ' An empty contno, such as a DBNull whose ToString is empty, becomes -1 so that CInt
              ' is never applied to it.
              If String.IsNullOrEmpty(lo_reader("contno").ToString()) Then
                .Contno = -1
              Else
                .Contno = CInt(lo_reader("contno"))
              End If
              ' divno has no such guard, so an empty value makes CInt throw and the whole load
              ' returns Nothing.
              .Divno = CInt(lo_reader("divno"))
              .Name = lo_reader("deliveryname").ToString()
              .Opco = lo_reader("opco_code").ToString()
              .CustomerRef = lo_reader("customerorderref").ToString()
              .DeliveryAddress1 = lo_reader("deliveryaddress1").ToString()
              .DeliveryAddress2 = lo_reader("deliveryaddress2").ToString()
              .DeliveryAddress3 = lo_reader("deliveryaddress3").ToString()
              .DeliveryAddress4 = lo_reader("deliveryaddress4").ToString()
              .DeliveryAddress5 = lo_reader("deliveryaddress5").ToString()
              .Country = lo_reader("deliverycountry").ToString()
              .Postcode = lo_reader("deliverypostcode").ToString()
              .DeliveryNotes1 = lo_reader("deliverynotes1").ToString()
              .DeliveryNotes2 = lo_reader("deliverynotes2").ToString()
              If String.IsNullOrEmpty(lo_reader("defaultlocationid").ToString()) Then
                .DefaultLocationID = -1
              Else
                .DefaultLocationID = CInt(lo_reader("defaultlocationid"))
              End If
              .HomeCountry = lo_reader("homecountry").ToString()
            End With
          End If
        End Using
      Catch ex As Exception
        WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
      End Try

      Return lo_deliveryDetail
    End Function

    Public Function LoadCountries() As List(Of String) Implements IDeliveryAddressController.LoadCountries
      Dim result = New List(Of String)
      ' Uses the same ordering as the combo-box list in AddressChangeController: GB first, then
      ' the other non-obsolete countries by name. Only the names are returned.
      Dim ls_sql = "SELECT country, 0 AS r " &
                  "FROM dba.country " &
                  "WHERE obsolete = 0 " &
                        "AND countrycode = 'GB' " &
                  "UNION " &
                  "SELECT country, 1 AS r " &
                  "FROM dba.country " &
                  "WHERE obsolete = 0 " &
                        "AND countrycode <> 'GB' " &
                  "ORDER BY r, country;"

      Using lo_reader As System.Data.IDataReader = App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteReader(ls_sql)
        While lo_reader.Read()
          result.Add(lo_reader("country").ToString)
        End While
      End Using

      Return result
    End Function

  End Class

End Namespace
