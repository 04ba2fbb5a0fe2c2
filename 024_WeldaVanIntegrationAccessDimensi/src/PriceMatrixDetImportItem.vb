' Feeds the AccessImportItem base the price matrix detail reports and a title. Unlike its sibling
' items, its constructor also replaces the target key columns. No settings override is given, so
' the base default settings are used.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

''' <summary>
''' Syncs price matrix detail rows.
''' </summary>
Public Class PriceMatrixDetImportItem
    Inherits AccessImportItem

    Public Sub New(appObject As App, ao_connectionModule As ConnectionModule)

        MyBase.New(appObject, ao_connectionModule)

        ' Both this assignment and the key change below follow MyBase.New, so they take effect
        ' over anything the base constructor set.
        Me.PerformCataloguePriorityChecks = False
        ' Target rows are matched on customsort alone.
        Me.SetTargetPrimaryKeys(New String() {"customsort"})

    End Sub

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore

        Return New DataStore("d_accimp_dimensions_stkpricematrixdet_source",
                                 AccessFunctions.GetLibraryLocation(), Me.AppObject)

    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore

        Return New DataStore("d_accimp_dimensions_stkpricematrixdet_target",
                                 AccessFunctions.GetLibraryLocation(), Me.AppObject)

    End Function

    Public Overrides Function GetTitle() As String

        Return "Price Matrix Det"

    End Function

End Class
