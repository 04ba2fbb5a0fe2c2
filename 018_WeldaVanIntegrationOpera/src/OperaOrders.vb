' Imports sales orders with the salesorder source and target report definitions, built against the
' source and target app objects respectively. It replaces the base import flags with renumbering,
' report printing and a transaction range, and it turns off catalogue priority checks. Its
' settings object is a FromToImportItemSettings.
Imports WeldaVan.DataWindow
Imports WeldaVan.Database
Imports WeldaVan.Import


Public Class OperaOrders
    Inherits OperaImportItem

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
        ' Combined with Or. Unlike the base set, this one has no rollback and no reconciliation
        ' printing.
        MyBase.ImportProperties = ImportProperties.AllowRenumber Or ImportProperties.PrintReport Or ImportProperties.UseTransactionRange
        MyBase.PerformCataloguePriorityChecks = False


    End Sub


#Region "Public Methods"

    Public Overrides Function GetNewSourceReport() As DataStore

        Return New DataStore("d_accimp_opera_salesorder_source", GetLibraryLocation(), GetSourceAppObject())

    End Function

    Public Overrides Function GetNewTargetReport() As DataStore

        Return New DataStore("d_accimp_opera_salesorder_target", GetLibraryLocation(), GetTargetAppObject())

    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New FromToImportItemSettings(AppObject)
    End Function

    Public Overrides Function GetTitle() As String

        Return "Sales Orders"

    End Function

#End Region

#Region "Private Methods"


#End Region

End Class
