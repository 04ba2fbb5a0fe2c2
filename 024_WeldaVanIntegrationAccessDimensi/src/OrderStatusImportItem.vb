' Imports order statuses into ZACCOUNTS.dimensions_orderstatus. Rows from a source DataStore in
' the library are matched to rows of an updateable target report, using the order status code as
' the key on both sides. Both reports are reported to the base class as already sorted. Deletion
' is overridden so that a target row missing from the source is never removed; it is marked
' obsolete through a direct update instead.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Public Class OrderStatusImportItem
    Inherits AccessImportItem

    Public Sub New(ByVal appObject As WeldaVan.App, ByVal ao_connectionModule As WeldaVan.Database.ConnectionModule)
        MyBase.New(appObject, ao_connectionModule)

        PerformCataloguePriorityChecks = False
        Me.ImportProperties = WeldaVan.Import.ImportProperties.WhereClauses

        ' The source and target keys use the same column name, so rows pair up by code.
        Me.SetSourcePrimaryKeys("dimensions_orderstatus_code")
        Me.SetTargetPrimaryKeys("dimensions_orderstatus_code")
    End Sub

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Dim lds_source As DataStore
        lds_source = New DataStore("d_accimp_dimensions_orderstatus_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
        Return lds_source
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Dim lds_target As WeldaVan.DataWindow.DataStore

        ' Target rows are ordered by the code cast to Integer, so numeric codes sort by value. For
        ' example, "9" comes before "10" instead of after it, which is the order that
        ' TargetAlreadySorted claims.
        lds_target = CType(Me.GetTargetDataStoreFactory(), WeldaVan.DataWindow.DataStoreFactory).
           GetUpdateableReport("ZACCOUNTS.dimensions_orderstatus", GetColumns(), Nothing, Nothing, "cast(code as Integer)")

        Return lds_target
    End Function

    ''' <summary>
    ''' These are the table columns the updateable target report selects and may write back.
    ''' </summary>
    Private Function GetColumns() As List(Of String)
        Dim columns As New List(Of String)
        With columns
            .Add("opco")
            .Add("code")
            .Add("description")
            .Add("sequence")
            .Add("obsolete")
        End With
        Return columns
    End Function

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

    Public Overrides Function GetTitle() As String
        Return "Order Status"
    End Function

    ''' <summary>
    ''' Always returns False, so the base class never deletes a row. When the base rule would allow
    ''' a delete and the row is not yet obsolete ("0"), the row is marked obsolete instead.
    ''' </summary>
    Protected Overrides Function CanDeleteRow(ByVal ai_targetRow As Integer) As Boolean
        '6923 handle the case where the missing record comes from an obsoleted record in Dimensions

        If MyBase.CanDeleteRow(ai_targetRow) Then
            If TargetReport.GetItem(ai_targetRow, "dimensions_orderstatus_obsolete") = "0" Then
                Dim code = TargetReport.GetItem(ai_targetRow, "dimensions_orderstatus_code")
                ' The positional parameters are bound in order: the row's code first, then this
                ' item's OperatingCompany. This limits the update to a single company's row.
                Dim updateStatement = $"update ZACCOUNTS.dimensions_orderstatus set obsolete = 1 where code = ? and opco = ?"
                GetTargetAppObject.GetConnectionFactory().GetConnectionManager.ExecuteNonQuery(updateStatement, New Object() {code, Me.OperatingCompany})
            End If
        End If

        Return False
    End Function

End Class
