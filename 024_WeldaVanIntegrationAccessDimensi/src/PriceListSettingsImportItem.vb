' Gives the AccessImportItem base the price list settings reports and a title. The source and
' target reports are each built anew on every call from the Access library location. The settings
' factory is not overridden, so the base's own settings apply.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

''' <summary>
''' Syncs price list settings rows with the default settings, which have no range filter.
''' </summary>
Public Class PriceListSettingsImportItem
    Inherits AccessImportItem

    Public Sub New(appObject As App, ao_connectionModule As ConnectionModule)

        MyBase.New(appObject, ao_connectionModule)

        ' Assigned after the base constructor, so this value wins over any value set there.
        Me.PerformCataloguePriorityChecks = False

    End Sub
    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore

        Return New DataStore("d_accimp_dimensions_stkpricelistsettings_source",
                                 AccessFunctions.GetLibraryLocation(), Me.AppObject)

    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore

        Return New DataStore("d_accimp_dimensions_stkpricelistsettings_target",
                                 AccessFunctions.GetLibraryLocation(), Me.AppObject)

    End Function

    Public Overrides Function GetTitle() As String
        Return "Price List Settings"
    End Function

End Class
