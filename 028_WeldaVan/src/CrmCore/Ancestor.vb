' Turns a data table of ancestor rows into a list of Ancestor entries, one per kept row, ordered
' by the sequence column, each holding the row's id, type, title and icon1616 value.
Namespace CrmCore
Friend Class Ancestor
    Public Sub New(as_objId As String, as_objType As String, as_title As String, as_img As String)
        ObjectId = as_objId
        ObjectType = as_objType
        Title = as_title
        Image = as_img
    End Sub
    Property ObjectId As String
    Property ObjectType As String
    Property Title As String
    Property Image As String

    Public Shared Function FromDataTable(dataTable As DataTable) As List(Of Ancestor)
        Dim ancestorList As New List(Of Ancestor)
        Dim ledger As Boolean = False
        Dim rows As DataRow() = dataTable.Select(Nothing, "sequence")
        For index As Integer = 0 To rows.Length - 1
            Dim row As DataRow = rows(index)
            Dim rObjectType As String = row.Field(Of [String])("objecttype")
            ' Ledger rows (sledger or pledger) are kept only when the first sorted row is one,
            ' which sets ledger and lets later ledger rows through; otherwise each is skipped,
            ' e.g. types account, sledger, quote give two entries.
            If Not ledger Then
                If rObjectType = "sledger" OrElse rObjectType = "pledger" Then
                    If index <> 0 Then
                        Continue For
                    End If
                    ledger = True
                End If
            End If
            Dim rObjectId As String = row.Field(Of [String])("objectid")
            ' Quote rows use their object id as title; every other type uses desc1.
            Dim rTitle As String = If(rObjectType = "quote", rObjectId, row.Field(Of [String])("desc1"))
            ancestorList.Add(New Ancestor(rObjectId, rObjectType, rTitle, row.Field(Of [String])("icon1616")))
        Next
        Return ancestorList
    End Function
End Class
End Namespace
