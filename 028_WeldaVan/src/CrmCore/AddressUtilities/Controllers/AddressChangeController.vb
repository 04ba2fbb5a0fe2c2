' Shared base for the address-change controllers. It loads the country picker list and copies
' address fields between two AddressDetails, while each subclass decides which tables
' SaveAddressDetails writes. Subclasses report the save outcome as a string, with an empty string
' meaning success.
Imports System.Collections.Generic
Imports WeldaVan.Core

Namespace CrmCore.AddressUtilities.Controllers

  Public MustInherit Class AddressChangeController
    Implements IAddressChangeController

    Public Function GetCountryList(ByVal showCode As Boolean) As List(Of ComboBoxItem) Implements IAddressChangeController.GetCountryList
      Dim result As New List(Of ComboBoxItem)
      ' The constant rank column r sorts the GB row ahead of all others, which then follow
      ' alphabetically by country. Obsolete countries are left out of both halves of the UNION.
      Dim sql = "SELECT countrycode, country, 0 AS r " & _
                    "FROM dba.country " & _
                    "WHERE obsolete = 0 " & _
                          "AND countrycode = 'GB' " & _
                    "UNION " & _
                    "SELECT countrycode, country, 1 AS r " & _
                    "FROM dba.country " & _
                    "WHERE obsolete = 0 " & _
                          "AND countrycode <> 'GB' " & _
                    "ORDER BY r, country;"

      Using r = App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteReader(sql)
        While r.Read()
          Dim ci As New ComboBoxItem
          ' Every item gets the same caller-supplied flag, so the whole list renders either with
          ' or without codes in brackets.
          ci.ShowCode = showCode
          ci.Code = r("countrycode").ToString()
          ci.Display = r("country").ToString()
          result.Add(ci)
        End While
      End Using
      Return result
    End Function

    Public MustOverride Function SaveAddressDetails(ByVal divno As String, ByVal opco As String, _
                                                    ByRef p365Data As AddressDetails, ByRef acntData As AddressDetails) _
                                                    As String Implements IAddressChangeController.SaveAddressDetails

    ''' <summary>
    ''' Copies name, address lines, country code, postcode, phone and fax, but not AddressNo,
    ''' SLAccount or CountryDesc. The target therefore keeps its own keys and its existing country
    ''' description.
    ''' </summary>
    Public Sub TransferAddressDetails(ByRef fromData As AddressDetails, ByRef toData As AddressDetails) Implements IAddressChangeController.TransferAddressDetails
      toData.Name = fromData.Name
      toData.Address1 = fromData.Address1
      toData.Address2 = fromData.Address2
      toData.Address3 = fromData.Address3
      toData.Address4 = fromData.Address4
      toData.Address5 = fromData.Address5
      toData.Country = fromData.Country
      toData.Postcode = fromData.Postcode
      toData.Phone = fromData.Phone
      toData.Fax = fromData.Fax
    End Sub
  End Class
End Namespace
