Imports WeldaVan.DataWindow
Namespace Common
''' <summary>
''' Base for the imports that bring an accounts system's contact details into the CRM contact of the account (011): the
''' plug-in fills the source rows (contact_contno and the columns of GetColumnsToUpdate, one row per account that has a
''' CRM contact) and each row updates the contact of the same contno. Contacts are never inserted or deleted.
''' </summary>
Public MustInherit Class ContactUpdateImportItem
    Inherits WeldaVan.Import.ImportItem

    ''' <summary>The extensions offer this item without an application object: it runs on the shared one.</summary>
    Public Sub New()
        MyBase.New()
        SetTargetPrimaryKeys(New String() {"contact_contno"})
        ImportProperties = ImportProperties.Update
        PerformCataloguePriorityChecks = False
    End Sub

    Public Overrides Function GetTitle() As String
        Return "Contact Sync"
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Dim columns As New List(Of String) From {"contno"}
        columns.AddRange(GetColumnsToUpdate())
        Return GetDataStoreFactory.GetUpdateableReport("contact", columns)
    End Function

    ''' <summary>The contact columns (without the contact_ prefix) that the account's details update.</summary>
    Protected Overridable Function GetColumnsToUpdate() As List(Of String)
        Return New List(Of String) From {"forename", "surname", "email"}
    End Function

    ''' <summary>
    ''' The CRM contact of a ledger account: the first contact of the operating company's division whose sales ledger
    ''' (division.oprano) is the account; 0 when there is none.
    ''' </summary>
    Protected Function GetContactNumber(ByVal as_account As String) As Integer
        Dim lo_contno As Object = AppObject.GetConnectionFactory.GetConnectionManager.ExecuteScalar(
            "SELECT MIN(c.contno) FROM dba.contact c JOIN dba.division d ON d.divno = c.divno WHERE d.opcompany = ? AND d.oprano = ?",
            OperatingCompany, Trim(as_account))
        If lo_contno Is Nothing OrElse IsDBNull(lo_contno) Then Return 0
        Return CInt(lo_contno)
    End Function

    ''' <summary>A contact name split into title, forename and surname as the division import splits it.</summary>
    Protected Sub SplitName(ByVal as_name As String, ByRef as_title As String, ByRef as_forename As String, ByRef as_surname As String)
        DivisionImportItem.StandardSplitName(Trim(as_name), as_title, as_forename, as_surname)
    End Sub
End Class
End Namespace
