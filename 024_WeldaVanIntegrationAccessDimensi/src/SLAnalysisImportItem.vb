' Imports SL analysis rows, reading source and target through two named DataStores loaded from the
' library. The target rows are matched on customsort. Both sides are reported to the base class as
' already sorted, and catalogue priority checks are switched off.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Public Class SLAnalysisImportItem
    Inherits AccessImportItem

    Public Sub New(ByVal appObject As WeldaVan.App, ByVal ao_connectionModule As WeldaVan.Database.ConnectionModule)
        MyBase.New(appObject, ao_connectionModule)

        PerformCataloguePriorityChecks = False
        ' Only the target keys are set here. Source keys are left to whatever the base class
        ' provides.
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

        lds_source = New DataStore("d_accimp_dimensions_sl_analysis_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)

        Return lds_source
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Dim lds_target As WeldaVan.DataWindow.DataStore

        ' The target is a fixed DataStore here, not one built from a factory, so its columns and
        ' order come from the library definition.
        lds_target = New DataStore("d_accimp_dimensions_sl_analysis_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)

        Return lds_target
    End Function

    Public Overrides Function GetTitle() As String
        Return "SL Analysis"
    End Function

End Class
