' Imports the discount matrix, keyed on discountmatrix and discountgroup. GetNewTargetReport also
' loads the operating company's sales ledgers into SalesLedgersReports. GetSourceColumnValue
' checks that list and sets the discount type to S when a row's discount group is a sales ledger
' id. GetNewTargetReport must therefore run before any discounttype value is read. CleanupImport
' disposes the ledger list.
Imports WeldaVan.Import
Imports WeldaVan.Enumerations
Imports WeldaVan.Database
Imports WeldaVan.DataWindow

Public Class OperaDiscountMatrix
    Inherits OperaImportItem

    Private _salesLedgersReport As DataStore

    Public Sub New(appObject As WeldaVan.App)
        MyBase.New(appObject)
        SetTargetPrimaryKeys("discountmatrix", "discountgroup")
        PerformCataloguePriorityChecks = False
    End Sub

#Region "Properties"

    Public Property SalesLedgersReports As DataStore
        Get
            Return _salesLedgersReport
        End Get
        Set(value As DataStore)
            _salesLedgersReport = value
        End Set
    End Property

#End Region

    Private Function IsSalesLedger(as_sledgerId As String) As Boolean

        ' Tildes are doubled before apostrophes are escaped, so the tilde added for an apostrophe
        ' is not doubled again. Example: o'k becomes o~'k. A row number above 0 means the ledger
        ' was found.
        If SalesLedgersReports.FindRow("sledger_sledgerid = '" & Replace(Replace(as_sledgerId, "~", "~~"), "'", "~'") & "'", 0, SalesLedgersReports.RowCount) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_opera_discmatrix_source", GetLibraryLocation())
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        SalesLedgersReports = New DataStore("d_list_sledger_offline")
        ' The operating company filter is SQL, so apostrophes are doubled here rather than
        ' tilde-escaped.
        SalesLedgersReports.AddSelectCriteria("sledger.opco = '" & Replace(OperatingCompany, "'", "''") & "'")
        SalesLedgersReports.Retrieve()
        Return New DataStore("d_accimp_opera_discmatrix_target", GetLibraryLocation())
    End Function

    Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, as_column As String) As String

        Select Case as_column
            Case "discounttype"

                ' Reads the group through this same override, which passes that column straight to
                ' the base.
                If IsSalesLedger(GetSourceColumnValue(ai_sourceRow, "discountgroup")) Then
                    Return "S"
                Else
                    Return MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
                End If

            Case Else
                Return MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
        End Select


    End Function

    Public Overrides Function GetTitle() As String
        Return "Discount Matrix"
    End Function

    Public Overrides Sub CleanupImport()

        If Not SalesLedgersReports Is Nothing Then
            _salesLedgersReport.Dispose()
            ' Clearing the field after disposal makes a repeated cleanup skip the dispose.
            _salesLedgersReport = Nothing
        End If

        MyBase.CleanupImport()

    End Sub

  
End Class
