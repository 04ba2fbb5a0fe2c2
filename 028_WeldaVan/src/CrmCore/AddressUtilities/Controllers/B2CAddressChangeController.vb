' Saves a consumer's edited address by writing three rows in turn: the address record, a contact
' record built from a split name, and the sales ledger record. Inputs are checked first, and each
' write must report exactly one row. The method returns an empty string on success, or a message
' naming the step that failed, and it stops before writing any later table.
Imports WeldaVan.Core

Namespace CrmCore.AddressUtilities.Controllers
  Public Class B2CAddressChangeController
    Inherits AddressChangeController

    Public Overrides Function SaveAddressDetails(ByVal contno As String, ByVal opco As String, ByRef p365Data As AddressDetails, ByRef acntData As AddressDetails) As String
      If p365Data.AddressNo < 1 Then
        Return "Unable to update the address details. Internal address number was not provided."
      End If

      If String.IsNullOrEmpty(acntData.SLAccount) Then
        Return "Unable to update the account details. Internal ledger id was not provided."
      End If

      ' tempaccount is written back as 1 only when the existing ledger row already holds 1. In
      ' every other case, including when no row is found and the scalar is Nothing, 2 is stored.
      Dim tempAcnt = 2
      If App.SharedInstance.GetConnectionFactory().GetConnectionManager.ExecuteScalar( _
        "SELECT tempaccount FROM dba.sledger WHERE sledgerid = ? AND opco = ?;", _
        acntData.SLAccount, opco)?.ToString() = "1" Then
        tempAcnt = 1
      End If

      Try
        Dim sql = "INSERT INTO dba.address (addrno, address1, address2, address3, address4, address5, country, postcode) " & _
                  "ON EXISTING UPDATE VALUES (?,?,?,?,?,?,?,?);"
        ' The address table stores the country description, not the code. A Nothing description
        ' becomes an empty string.
        Dim country = If(p365Data.CountryDesc Is Nothing, "", p365Data.CountryDesc)
        Dim rows = App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(sql, _
                    p365Data.AddressNo, p365Data.Address1, p365Data.Address2, p365Data.Address3, p365Data.Address4, p365Data.Address5, _
                    country, p365Data.Postcode)
        If rows <> 1 Then
          Return "Failed to save details into the address table. Returned " & rows
        End If

        'Processing the contact details
        Dim title As String = ""
        Dim forename As String = ""
        Dim surname As String = ""

        Dim titles() = {"mr", "mrs", "miss", "ms", "mr.", "mrs.", "miss.", "ms."}
        ' Splits on single spaces. 'Mr John Smith' gives title Mr, forename John and surname
        ' Smith; 'Mrs Smith' gives title Mrs and surname Smith; 'Smith' alone becomes the surname.
        ' Repeated spaces leave empty parts, which end up in the forename.
        Dim names = p365Data.Name.Split(" "c).ToList()

        If names.Count > 0 Then
          Select Case names.Count
            Case 1 'Only surname and needs to be populated
              surname = names(0)
            Case 2 'Only title or forename and surname
              If titles.Contains(names(0).ToLower()) Then
                title = names(0)
              Else
                forename = names(0)
              End If
              surname = names(1)
            Case Else 'possibilities are multiple forenames, multipla forenames with title or multipla forenames with surname only
              ' Titles match case-insensitively, with or without a trailing dot. Whatever remains
              ' between the title and the last word becomes the forename, so 'Ann Marie Jones'
              ' gives forename 'Ann Marie'.
              If titles.Contains(names(0).ToLower()) Then
                title = names(0)
                names.RemoveAt(0)
              End If
              surname = names(names.Count - 1)
              names.RemoveAt(names.Count - 1)
              forename = String.Join(" ", names)
          End Select
        End If

        sql = "INSERT INTO dba.contact (contno, title, forename, surname, primephone, primefax) " & _
              "ON EXISTING UPDATE VALUES (?,?,?,?,?,?);"
        rows = App.SharedInstance.GetConnectionFactory().GetConnectionManager.ExecuteNonQuery(sql, _
                   contno, title, forename, surname, p365Data.Phone, p365Data.Fax)
        If rows <> 1 Then
          Return "Failed to save details into the division table. Returned " & rows
        End If

        sql = "INSERT INTO dba.sledger (opco, sledgerid, name, address1, address2, address3, address4, address5, country, postcode, telephone, fax, countrycode, tempaccount) " & _
                  "ON EXISTING UPDATE VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?);"
        Dim accountCountry = If(acntData.CountryDesc Is Nothing, "", acntData.CountryDesc)
        ' The ledger row receives both the description (country) and the code (countrycode), plus
        ' tempAcnt from the earlier lookup.
        rows = App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(sql, _
                      opco, acntData.SLAccount, acntData.Name, acntData.Address1, _
                      acntData.Address2, acntData.Address3, acntData.Address4, acntData.Address5, accountCountry, _
                      acntData.Postcode, acntData.Phone, acntData.Fax, acntData.Country, tempAcnt)
        If rows <> 1 Then
          Return "Failed to save details into the sledger table. Returned " & rows
        End If
      Catch ex As Exception
        ' Exceptions, including a Nothing Name reaching Split, go to the shared handler, and a
        ' non-empty result is returned.
        WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        Return False
      End Try
      Return ""
    End Function

  End Class

End Namespace
