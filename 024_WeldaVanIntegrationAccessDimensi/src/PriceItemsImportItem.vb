' Brings price items from the Access data into the target by matching a source and a target
' DataStore on customsort, with the delete and insert flags both set. An update goes ahead only
' when the base agrees and either the product categories differ or the target row is of type
' PRICE. A target row the base would delete is flagged obsolete and kept instead. The source query
' also receives the company's sort key filter option, and note columns are converted from Access
' text. When the run finishes, each proditem row lacking a proditem_xtra row gets one.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class PriceItemsImportItem
    Inherits AccessImportItem

    Public Sub New(appObject As App, ao_connectionModule As Database.ConnectionModule)
        MyBase.New(appObject, ao_connectionModule)
        ' Or combines the two flags so both hold at once.
        Me.ImportProperties = ImportProperties.DELETE_DISABLED Or ImportProperties.INSERT_DISABLED
        Me.SetTargetPrimaryKeys("customsort")
    End Sub

    ''' <summary>
    ''' Both reports are declared as already ordered, so their queries must return rows in matching
    ''' customsort order.
    ''' </summary>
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

    ''' <summary>
    ''' The category check ignores case: source "Dairy" against target "DAIRY" with type "Stock"
    ''' compares equal and is not PRICE, so the row is skipped; with type "price" it upper-cases to
    ''' PRICE and the row is updated.
    ''' </summary>
    Protected Overrides Function CanUpdateRow(ai_sourceRow As Integer, ai_targetRow As Integer) As Boolean
        If MyBase.CanUpdateRow(ai_sourceRow, ai_targetRow) Then
            Dim ls_sourceProductCatg As String = MyBase.SourceReport.GetItem(ai_sourceRow, "prodcateg").ToUpper()
            Dim ls_targetProductCatg As String = MyBase.TargetReport.GetItem(ai_targetRow, "prodcateg").ToUpper()
            Dim ls_targetProductType As String = MyBase.TargetReport.GetItem(ai_targetRow, "prodtype").ToUpper()

            ' only process records for the product category group designated as the PRICE group (to avoid updating the STOCK group, too)
            If ls_sourceProductCatg <> ls_targetProductCatg OrElse ls_targetProductType = "PRICE" Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns False in every path, so the row is never removed. When the base would delete it,
    ''' this sets obsolete = 1 on the matching proditem row for this company, unless the row already
    ''' reads "1".
    ''' </summary>
    Protected Overrides Function CanDeleteRow(ByVal ai_targetRow As Integer) As Boolean
        If MyBase.CanDeleteRow(ai_targetRow) Then
            Dim ls_obsolete As String = Me.TargetReport.GetItem(ai_targetRow, "obsolete")
            If ls_obsolete <> "1" Then
                Dim ls_partRef As String = Me.TargetReport.GetItem(ai_targetRow, "prodref")
                Dim ls_sql As String = "update dba.proditem set obsolete = 1 where opco_code = ? and prodref = ?"

                Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery(ls_sql, Me.OperatingCompany, ls_partRef)
            End If
        End If
        Return False
    End Function

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_dimensions_priceitem_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return New DataStore("d_accimp_dimensions_priceitem_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetSourceArgs() As Object()
        Dim lao_sourceArgs As Object() = MyBase.GetSourceArgs()
        ' A missing option becomes an empty string so the extra argument is always supplied.
        Dim ls_sortKeyFilter As String = Me.AppObject.GetPsSystem.GetSystemOption("access sort key filter", Me.OperatingCompany)
        If ls_sortKeyFilter Is Nothing Then ls_sortKeyFilter = String.Empty

        Dim ao_args(0) As Object
        ao_args(0) = ls_sortKeyFilter

        ' Appends the filter after the base arguments, e.g. base {a, b} gives {a, b, filter}, so
        ' it is the last positional retrieval argument.
        Return lao_sourceArgs.Concat(ao_args).ToArray()
    End Function

    Public Overrides Function GetTitle() As String
        Return "Price Items"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New AccessFromToImportItemSettings(Me.AppObject)
    End Function

    ''' <summary>
    ''' Maps target note columns to differently named source columns and passes them through
    ''' ConvertText; any other column comes from the base unchanged.
    ''' </summary>
    Protected Overrides Function GetSourceColumnValue(ByVal ai_sourceRow As Integer, ByVal as_column As String) As String
        Select Case as_column
            Case "memo" ' product notes.
                Return AccessFunctions.ConvertText(MyBase.GetSourceColumnValue(ai_sourceRow, "pr_text"))
            Case "privatememo" 'price notes.
                Return AccessFunctions.ConvertText(MyBase.GetSourceColumnValue(ai_sourceRow, "prc_price_recs_pr_notes"))
            Case Else
                Return MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
        End Select
    End Function

    Protected Overrides Sub OnFinished(ByVal e As System.EventArgs)
        MyBase.OnFinished(e)

        Dim pli_rows As Integer
        ' ON EXISTING SKIP leaves rows whose key already exists untouched and WITH AUTO NAME
        ' matches the selected columns by name, so each proditem row without an xtra row gets one;
        ' the affected-row count is then reported.
        pli_rows = Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery("BEGIN INSERT INTO dba.proditem_xtra ON EXISTING SKIP WITH AUTO NAME SELECT opco_code, prodref FROM dba.proditem; COMMIT; END;")
        OnMessage("Processed: " & pli_rows.ToString & " rows in " & "proditem_xtra" & ".")
    End Sub
End Class
