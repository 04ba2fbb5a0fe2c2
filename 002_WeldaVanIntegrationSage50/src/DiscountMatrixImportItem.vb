' Builds discount matrix rows from Sage stock records. Each stock item carries five discount
' bands, a to e, with ten quantity/rate levels each, and LoadSource turns every band in use into
' its own source row. The source report uses the target layout, so both sides compare on the same
' columns, keyed by discount group, matrix and type. Rows are produced band by band within each
' stock item, so neither report is declared presorted.
Imports WeldaVan.Database
Imports WeldaVan.Import
Imports WeldaVan.DataWindow
Imports Sybase.DataWindow

Public Class DiscountMatrixImportItem
    Inherits SageImportItem

    Public Sub New(ao_connectionModule As ConnectionModule, app As WeldaVan.App)
        MyBase.New(ao_connectionModule, app)
        PerformCataloguePriorityChecks = False
        ImportProperties = Import.ImportProperties.AllowInsert Or Import.ImportProperties.AllowSourceOnlyInsert Or Import.ImportProperties.AllowUpdate Or Import.ImportProperties.AllowDelete
        ' A row is identified by the three columns together, so one stock code can appear once per
        ' band.
        SetTargetPrimaryKeys("discountgroup", "discountmatrix", "discounttype")
    End Sub

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        ' Built from the target layout rather than a retrievable source object; LoadSource fills
        ' it row by row.
        Return New WeldaVan.DataWindow.DataStore("d_accimp_sage_discmatrix_target", SageImportItem.GetLibraryLocation, GetSourceAppObject())
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_sage_discmatrix_target", SageImportItem.GetLibraryLocation, GetTargetAppObject())
    End Function

    Public Overrides Function GetTitle() As String
        Return "Discounts"
    End Function

    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function LoadSource() As Long
        Dim ll_row As Integer
        Dim li_sourceCount As Integer

        li_sourceCount = 0
        Dim ls_qty As String
        Dim ls_description As String
        Dim lds_source As New WeldaVan.DataWindow.DataStore("d_accimp_sage_discmatrix_source", SageImportItem.GetLibraryLocation(), MyBase.AppObject)
        Using lds_source
            ' The raw Sage columns are read through this separate datastore on the source
            ' connection, not through SourceReport.
            lds_source.SetTransaction(GetSourceConnection(True).GetTransactionObject)
            lds_source.FixedTransaction = True
            lds_source.Retrieve()

            For li_row = 1 To lds_source.RowCount
                ' Checked once per stock row, so a stop takes effect between items and returns -1,
                ' leaving the rows built so far in SourceReport.
                If StopRequested Then
                    Return -1
                End If
                For Each ls_item In New String() {"a", "b", "c", "d", "e"}
                    ls_qty = lds_source.GetItem(li_row, "disc_" & ls_item & "_level_1_qty")
                    ' A band counts as used only when its level 1 quantity is numeric and above
                    ' zero. For example, a stock item with qty 10 in band a, 0 in band b and 5 in
                    ' band c yields rows DISCA and DISCC, and band b is skipped.
                    If IsNumeric(ls_qty) AndAlso CDec(ls_qty) > 0 Then
                        ll_row = Me.SourceReport.InsertRow
                        Me.SourceReport.SetItem(ll_row, "opco", MyBase.OperatingCompany)
                        Me.SourceReport.SetItem(ll_row, "discountmatrix", lds_source.GetItem(li_row, "stock_code"))
                        Me.SourceReport.SetItem(ll_row, "discountgroup", "DISC" & ls_item.ToUpper)
                        Me.SourceReport.SetItem(ll_row, "discounttype", "G")
                        ls_description = lds_source.GetItem(li_row, "description")
                        ' A blank description falls back to the group name, e.g. DISCB.
                        If Trim(ls_description) = "" Then
                            ls_description = "DISC" & ls_item.ToUpper
                        End If
                        Me.SourceReport.SetItem(ll_row, "discountdesc", ls_description)
                        ' Copies all ten levels, including any levels after the last one in use.
                        For li_matrix = 1 To 10
                            Me.SourceReport.SetItem(ll_row, "quantity" & li_matrix, lds_source.GetItem(li_row, "disc_" & ls_item & "_level_" & li_matrix & "_qty"))
                            Me.SourceReport.SetItem(ll_row, "qtydiscount" & li_matrix, lds_source.GetItem(li_row, "disc_" & ls_item & "_level_" & li_matrix & "_rate"))
                        Next
                        li_sourceCount = li_sourceCount + 1
                        OnSourceRetrieved("Loading..." & li_sourceCount)
                        OnSourceRowRetrieved(li_sourceCount)
                    End If
                Next
            Next

            OnSourceEndRetrieved(li_sourceCount)
            ' Clears the new-row flags set by InsertRow, so the generated rows are not treated as
            ' pending inserts of the source report.
            Me.SourceReport.ResetUpdateStatus()
        End Using

    End Function

End Class
