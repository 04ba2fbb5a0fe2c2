' Supplies the cached report data stores used for document type selection. GetNewInternalObject
' returns Nothing, so no internal object is wrapped. Each Get method loads in Generate mode with
' the system layout value set plus its own doc type value set.
Imports WeldaVan.DataWindow
Imports WeldaVan.Configuration

Namespace CRM.General
    Public Class DocTypeSelectionInternal
        Inherits BaseObject

        Public Sub New(appObject As App)
            MyBase.New(appObject)
        End Sub

        Protected Overrides Function GetNewInternalObject() As Object
            Return Nothing
        End Function

        Public Function GetReport() As DataStore
            Return GetCacheManager().LoadCachedReport("d_list_doctype_selection", "", CacheManager.LoadCachedMode.Generate, New String() {"datavalues\system_dwlayout", "datavalues\doctype"})
        End Function

        Public Function GetDocGroupReport() As DataStore
            Return GetCacheManager().LoadCachedReport("d_ddl_docgroup", "", CacheManager.LoadCachedMode.Generate, New String() {"datavalues\system_dwlayout", "datavalues\doctypegroup"})
        End Function
    End Class
End Namespace
