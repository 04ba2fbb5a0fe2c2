' Imports currencies with the fcurrency source and target report definitions from the library
' location and with catalogue priority checks turned off. Loading is inherited from
' OperaImportItem.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class OperaFCurrency
    Inherits OperaImportItem

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)

        MyBase.PerformCataloguePriorityChecks = False

    End Sub


#Region "Public Methods"

    Public Overrides Function GetNewSourceReport() As DataStore

        Return New DataStore("d_accimp_opera_fcurrency_source", GetLibraryLocation())

    End Function

    Public Overrides Function GetNewTargetReport() As DataStore

        Return New DataStore("d_accimp_opera_fcurrency_target", GetLibraryLocation())

    End Function

    Public Overrides Function GetTitle() As String

        Return "Currencies"

    End Function

#End Region

End Class
