' Imports bill of materials rows, pairing a named source DataStore with a named target DataStore
' from the library. Target rows are matched on customsort, both sides are declared pre-sorted, and
' where clauses are enabled as an import property. The settings are created as
' AccessFromToImportItemSettings, so this item works with a from/to selection.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class StockAssembliesImportItem
    Inherits AccessImportItem

    Public Sub New(ByVal appObject As WeldaVan.App, ByVal ao_connectionModule As WeldaVan.Database.ConnectionModule)
        MyBase.New(appObject, ao_connectionModule)

        PerformCataloguePriorityChecks = False
        ' Where clauses are turned on, but no clause is built in this class. Any filtering comes
        ' from the base class or the settings.
        ImportProperties = WeldaVan.Import.ImportProperties.WhereClauses

        ' As in SLAnalysisImportItem, only the target key customsort is set. The source keys come
        ' from the base class.
        Me.SetTargetPrimaryKeys("customsort")
    End Sub

    Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Dim lds_source As DataStore

        lds_source = New DataStore("d_accimp_dimensions_bom_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)

        Return lds_source
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Dim lds_target As WeldaVan.DataWindow.DataStore

        lds_target = New DataStore("d_accimp_dimensions_bom_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)

        Return lds_target
    End Function

    Public Overrides Function GetTitle() As String
        Return "Bill of Materials"
    End Function

    ''' <summary>
    ''' Swaps in the from/to settings type whenever the base class asks for new settings.
    ''' </summary>
    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New AccessFromToImportItemSettings(Me.AppObject)
    End Function

End Class
