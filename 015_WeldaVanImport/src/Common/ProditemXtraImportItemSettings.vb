' Settings for the Product Xtra import that restrict the target rows to an inclusive range of
' prodref values.
Imports WeldaVan.Database
Imports WeldaVan.Integration

Namespace Common
Public Class ProditemXtraImportItemSettings
    Inherits FromToImportItemSettings

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetTargetWhereClause() As WhereClause
        ' Single quotes are doubled so the values stay inside the SQL literals; for example, From
        ' "A1" and To "B'2" give prodref between 'A1' and 'B''2'.
        Return New WhereClause("prodref between '" & Replace(From, "'", "''") & "' and '" & Replace([To], "'", "''") & "'")
    End Function

    Public Overrides Function GetNewVisualComponent() As IntegrationItemSettingsControl
        Return New ProditemXtraImportItemSettingsControl()
    End Function
End Class
End Namespace
