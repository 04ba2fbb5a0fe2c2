' Builds the import item for warehouses. It supplies fresh source and target DataStores from named
' report objects at the library location, plus a display title.
Imports WeldaVan.DataWindow

''' <summary>
''' Warehouses, using base defaults for checks, keys, sorting and settings.
''' </summary>
Public Class OperaWarehouse
	Inherits OperaImportItem

    Public Sub New(appObject As WeldaVan.App)
        ' Nothing is set after base construction, so the base constructor's defaults stay in
        ' force.
        MyBase.New(appObject)

    End Sub


    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_opera_warehouse_source", GetLibraryLocation())
    End Function

    ''' <summary>
    ''' The target report name matches the source name except for its final suffix.
    ''' </summary>
    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_opera_warehouse_target", GetLibraryLocation())
    End Function

    Public Overrides Function GetTitle() As String
        Return "Warehouses"
    End Function

End Class
