Imports WeldaVan.Database

''' <summary>
''' 011's account-to-CRM syncs: the contact name and e-mail of Exchequer's customer accounts update the CRM contact of
''' the division whose sales ledger is the account; their delivery addresses become the ledgers' default delivery locations.
''' </summary>
<Collection("Exchequer company")>
Public Class AccountSyncTests
    Implements IDisposable

    Private Const DivNo As Integer = 911101
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureCompany(_manager)
        Dispose()
        _manager.ExecuteNonQuery("insert into dba.division (divno, divname, opcompany, oprano) values (?, 'Acme Ltd', ?, 'ACME01')", DivNo, Opco)
        _manager.ExecuteNonQuery("insert into dba.contact (contno, divno, forename, surname) values (?, ?, 'J', 'Smyth')", DivNo, DivNo)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.contact where contno = ?", DivNo)
        _manager.ExecuteNonQuery("delete from dba.division where divno = ?", DivNo)
        _manager.ExecuteNonQuery("delete from dba.deliverylocations where opco = ?", Opco)
    End Sub

    <Fact>
    Public Sub ContactSync_TakesTheAccountsContactNameAndEmail()
        WriteFile("customers", "[{'acCode': 'ACME01', 'acContact': 'Mr John Smith', 'acEmailAddr': 'john@acme.example'}, {'acCode': 'NOCRM1', 'acContact': 'Ms Ann Other'}]")
        Using item As New ContactUpdateImportItem() With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Using reader = _manager.ExecuteReader("select title, forename, surname, salutation, email from dba.contact where contno = ?", DivNo)
            Assert.True(reader.Read())
            Assert.Equal("Mr|John|Smith|Mr John Smith|john@acme.example", String.Join("|", Enumerable.Range(0, 5).Select(Function(i) reader.GetValue(i).ToString())))
        End Using
    End Sub

    <Fact>
    Public Sub DeliveryAddressSync_MakesTheAccountsDeliveryAddressItsDefaultLocationAndALaterRunUpdatesIt()
        WriteFile("customers", "[{'acCode': 'ACME01', 'acDelAddress': {'Lines': ['', 'Unit 4', 'Dock Rd', 'Hull', '']}, 'acDeliveryPostCode': 'HU1 1AA'}, {'acCode': 'NODEL1'}]")
        Dim locations = Function() As List(Of String)
                            Dim result As New List(Of String)
                            Using reader = _manager.ExecuteReader("select sledgerid, locationname, locaddress1, locaddress2, locaddress3, postcode from dba.deliverylocations where opco = ? order by locationid", Opco)
                                While reader.Read()
                                    result.Add(String.Join("|", Enumerable.Range(0, 6).Select(Function(i) reader.GetValue(i).ToString())))
                                End While
                            End Using
                            Return result
                        End Function
        Using item As New DeliveryAddressUpdateImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' An account without a delivery address gets none.
        Assert.Equal({"ACME01|Default Delivery|Unit 4|Dock Rd|Hull|HU1 1AA"}, locations())

        WriteFile("customers", "[{'acCode': 'ACME01', 'acDelAddress': {'Lines': ['', 'Unit 9', 'Dock Rd', 'Hull', '']}, 'acDeliveryPostCode': 'HU1 1AA'}]")
        Using item As New DeliveryAddressUpdateImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"ACME01|Default Delivery|Unit 9|Dock Rd|Hull|HU1 1AA"}, locations())
    End Sub
End Class
