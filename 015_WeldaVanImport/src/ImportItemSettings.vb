' Holds the default retrieval settings for an import item, which a subclass overrides: no source
' arguments, where clause or filter, an empty target filter, and a ValidateSettings result of 1.
Imports WeldaVan.Database
Imports WeldaVan.Integration

Public Class ImportItemSettings
	Inherits Integration.IntegrationItemSettings

	Sub New(ByVal appObject As App)
		MyBase.New(appObject)
	End Sub

	Public Overridable Function GetSourceRetrievalArguments() As Object()
		Return Nothing
	End Function

    Public Overridable Function GetSourceWhereClause() As WhereClause
		Return Nothing
	End Function

	Public Overridable Function GetSourceFilter() As String
		Return ""
	End Function

    Public Overridable Function GetTargetRetrievalArguments() As Object()
        ' The target retrieval takes the item's operating company as its only argument.
        Return {GetIntegrationItem.OperatingCompany}
    End Function

	Public Overridable Function GetTargetWhereClause() As WhereClause
		Return Nothing
	End Function

    Public Overridable Function GetTargetFilter() As String
        Return ""
    End Function

    Public Overridable Function GetImportItem() As ImportItem
        ' The cast fails if the integration item is not an ImportItem.
        Return CType(GetIntegrationItem(), ImportItem)
    End Function
	Public Overridable Function ValidateSettings() As Int64
		Return 1
	End Function
	Public Overrides Function GetNewVisualComponent() As Integration.IntegrationItemSettingsControl
		Return New ImportItemSettingsControl
	End Function
End Class
