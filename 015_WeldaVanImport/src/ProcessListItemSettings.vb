' Base settings for process-list items: the overridable hooks return no retrieval arguments, no
' where clause and an empty filter, so subclasses override only the parts they use.
Imports WeldaVan.Integration

Public Class ProcessListItemSettings : Inherits WeldaVan.Integration.IntegrationItemSettings

#Region "CONSTRUCTORS"
    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub
#End Region

    Public Overridable Function GetSourceRetrievalArguments() As Object()
        Return Nothing
    End Function

    Public Overridable Function GetSourceWhereClause() As WeldaVan.Database.WhereClause
        Return Nothing
    End Function

    Public Overridable Function GetSourceFilter() As String
        Return ""
    End Function
End Class
