' Defines an update-only division sync that matches source and target rows on division_divno. The
' source report is retrieved for the current operating company. The target report writes back to
' the division and address tables. Both reports load from the same library file, synchronously,
' with both sides declared as already sorted.
Imports System.Environment
Imports WeldaVan.Core
Imports WeldaVan.DataWindow
Imports WeldaVan.Customisation
Imports WeldaVan.CoreUI
Namespace Common
Public Class DivisionUpdateImportItem
    Inherits WeldaVan.Import.ImportItem

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
        SetTargetPrimaryKeys(New String() {"division_divno"})
        ImportProperties = ImportProperties.Update
        PerformCataloguePriorityChecks = False
    End Sub

    Public Overrides Function GetNewSourceReport() As Global.WeldaVan.DataWindow.DataStore
        Return New DataStore("d_accimp_divupdate_source", GetLibraryLocation)
    End Function

    Public Overrides Function GetNewTargetReport() As Global.WeldaVan.DataWindow.DataStore
        Dim loDS As New DataStore("d_accimp_divupdate_target", GetLibraryLocation)
        loDS.Table.PerformMultiTableUpdates = True

        Dim loMulti = loDS.Table.MultiTableUpdateService
        ' Each table the target report writes to is registered together with its own key column.
        loMulti.AddToUpdate("division", {"division_divno"})
        loMulti.AddToUpdate("address", {"address_addrno"})
        loMulti = Nothing

        Return loDS
    End Function

    Public Overrides Function GetTitle() As String
        Return "Division Sync"
    End Function

    Protected Overrides ReadOnly Property LoadDataAsynchronously As Boolean
        Get
            Return False
        End Get
    End Property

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

    Public Overrides Function GetSourceArgs() As Object()
        ' OperatingCompany is the sole retrieval argument passed to the source report.
        Return New String() {OperatingCompany}
    End Function

    Public Shared Function GetLibraryLocation() As String
        ' The path is built under the machine-wide Common Program Files folder, so it is the same
        ' for every user.
        Return GetFolderPath(SpecialFolder.CommonProgramFiles) & "\WeldaVan Shared\Automation\Accounts Import\accimp.pbd"
    End Function

End Class
End Namespace
