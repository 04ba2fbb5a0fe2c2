' Detail definition for company records. A company takes no parent ids, depends on the
' company-type and user data sections, and receives a new number when row 1 lacks a positive one.
Imports WeldaVan.XmlApi

Namespace CRM.Detail
Public Class CompanyDetail
    Inherits BaseDetail


#Region " Constructors "
    Public Sub New()
        MyBase.New("company")
    End Sub
#End Region


#Region " Overrides "
    Protected Overrides Sub SetParentRecordIds(ByVal parentAncestorDataStore As Ancestor)

    End Sub

    Protected Overrides Function GetNewDetailObject() As DetailObject
        Return New Company(AppObject)
    End Function

    Protected Overrides Function GetDependantSections() As IEnumerable(Of String)
        Return {"datavalues\comptype",
                "datavalues\user"}
    End Function

    Protected Overrides Sub SetPrimaryKeys()
        Dim ls_id As String = GetDetailReport().GetItem(1, "company_compno")
        AppObject.GetLogger().WriteLine("SetPrimaryKeys-Compno: " & ls_id, LOG_SECTION)

        If Not IsNumeric(ls_id) OrElse CInt(ls_id) < 1 Then
            ' The key sequence is requested by the name "company", not by a table.column form like
            ' the other details use.
            ls_id = AppObject.GetPsSystem().GetNextPrimary("company")
            AppObject.GetLogger().WriteLine("SetPrimaryKeys-New Compno: " & ls_id, LOG_SECTION)
            GetDetailReport().SetItem(1, "company_compno", ls_id)
            SetObjectId(ls_id, False)
        End If
    End Sub
#End Region
End Class
End Namespace
