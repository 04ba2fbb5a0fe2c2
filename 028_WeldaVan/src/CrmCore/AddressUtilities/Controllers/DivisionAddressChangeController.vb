' Saves a division's edited address by writing the address row, then the division row with name,
' phone and fax, then the sales ledger row. The checks, the temp-account rule and the one-row test
' per write match the consumer controller, but the name is stored whole instead of being split
' into contact fields. An empty string means success; any other string names the failing step.
Imports WeldaVan.Core

Namespace CrmCore.AddressUtilities.Controllers
  Public Class DivisionAddressChangeController
    Inherits AddressChangeController

    Public Overrides Function SaveAddressDetails(ByVal divno As String, ByVal opco As String, ByRef p365Data As AddressDetails, ByRef acntData As AddressDetails) As String
      If p365Data.AddressNo < 1 Then
        Return "Unable to update the address details. Internal address number was not provided."
      End If

      If String.IsNullOrEmpty(acntData.SLAccount) Then
        Return "Unable to update the account details. Internal ledger id was not provided."
      End If

      ' Stays 2 unless the current ledger row for this account and opco holds tempaccount 1, so an
      ' existing flag of 1 is kept on rewrite.
      Dim tempAcnt = 2
      If App.SharedInstance.GetConnectionFactory().GetConnectionManager.ExecuteScalar( _
        "SELECT tempaccount FROM dba.sledger WHERE sledgerid = ? AND opco = ?;", _
        acntData.SLAccount, opco)?.ToString() = "1" Then
        tempAcnt = 1
      End If

      Try
        Dim sql = "INSERT INTO dba.address (addrno, address1, address2, address3, address4, address5, country, postcode) " & _
                  "ON EXISTING UPDATE VALUES (?,?,?,?,?,?,?,?);"
        Dim country = If(p365Data.CountryDesc Is Nothing, "", p365Data.CountryDesc)
        Dim rows = App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(sql, _
                    p365Data.AddressNo, p365Data.Address1, p365Data.Address2, p365Data.Address3, p365Data.Address4, p365Data.Address5, _
                    country, p365Data.Postcode)
        If rows <> 1 Then
          Return "Failed to save details into the address table. Returned " & rows
        End If

        ' divno arrives as a string and is bound as the key, and p365Data.Name goes to divname
        ' unchanged.
        sql = "INSERT INTO dba.division (divno, divname, phone, fax) " & _
              "ON EXISTING UPDATE VALUES (?,?,?,?);"
        rows = App.SharedInstance.GetConnectionFactory().GetConnectionManager.ExecuteNonQuery(sql, _
                   divno, p365Data.Name, p365Data.Phone, p365Data.Fax)
        If rows <> 1 Then
          Return "Failed to save details into the division table. Returned " & rows
        End If

        sql = "INSERT INTO dba.sledger (opco, sledgerid, name, address1, address2, address3, address4, address5, country, postcode, telephone, fax, countrycode, tempaccount) " & _
                  "ON EXISTING UPDATE VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?);"
        ' A Nothing description is stored as empty, and the code goes separately into countrycode.
        Dim accountCountry = If(acntData.CountryDesc Is Nothing, "", acntData.CountryDesc)
        rows = App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(sql, _
                      opco, acntData.SLAccount, acntData.Name, acntData.Address1, _
                      acntData.Address2, acntData.Address3, acntData.Address4, acntData.Address5, accountCountry, _
                      acntData.Postcode, acntData.Phone, acntData.Fax, acntData.Country, tempAcnt)
        If rows <> 1 Then
          Return "Failed to save details into the sledger table. Returned " & rows
        End If
      Catch ex As Exception
        ' After the handler reports the exception, a non-empty result is returned, so callers
        ' treat it as a failure.
        WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        Return False
      End Try
      Return ""
    End Function

  End Class

End Namespace
