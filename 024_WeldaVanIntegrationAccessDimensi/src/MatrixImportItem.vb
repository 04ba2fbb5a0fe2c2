' Imports stock matrix rows from Access through paired source and target reports declared as
' already sorted, so the base class can compare them in order. Unlike the currency import, it
' keeps the base ImportProperties and deletion behaviour and only turns off the catalogue priority
' checks.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import


Public Class MatrixImportItem
    Inherits AccessImportItem

    Public Sub New(appObject As App, ao_connectionModule As ConnectionModule)

        MyBase.New(appObject, ao_connectionModule)

        Me.PerformCataloguePriorityChecks = False

    End Sub

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore

        Return New DataStore("d_accimp_dimensions_stkmatrix_source",
                                 AccessFunctions.GetLibraryLocation(), Me.AppObject)

    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore

        Return New DataStore("d_accimp_dimensions_stkmatrix_target",
                                 AccessFunctions.GetLibraryLocation(), Me.AppObject)

    End Function

    Public Overrides Function GetTitle() As String

        Return "Matrix"

    End Function

    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
