' Defines one Access import step for customer price lists for the AccessImportItem base. It
' supplies a source and a target report, each built fresh from a named object in the Access
' library location, along with a display title and range-based settings. The constructor turns off
' catalogue priority checks once the base constructor has finished.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import


''' <summary>
''' Syncs customer price list rows, limited by the from/to range settings.
''' </summary>
Public Class PriceListCustImportItem

    Inherits AccessImportItem

    Public Sub New(appObject As App, ao_connectionModule As ConnectionModule)

        MyBase.New(appObject, ao_connectionModule)

        ' This is set after MyBase.New, so it replaces whatever value the base constructor left.
        Me.PerformCataloguePriorityChecks = False

    End Sub

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore

        Return New DataStore("d_accimp_dimensions_stkpricelistcust_source",
                                 AccessFunctions.GetLibraryLocation(), Me.AppObject)

    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore

        Return New DataStore("d_accimp_dimensions_stkpricelistcust_target",
                                 AccessFunctions.GetLibraryLocation(), Me.AppObject)

    End Function

    Public Overrides Function GetTitle() As String
        Return "Price List Cust"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        ' Uses range settings in place of the base default.
        Return New AccessFromToImportItemSettings(Me.AppObject)
    End Function

End Class
