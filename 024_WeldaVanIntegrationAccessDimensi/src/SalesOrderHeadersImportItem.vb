' Imports sales order headers into the salesorder_header table, keyed by order number on both
' sides. The target report is built from the source factory's updateable columns minus quoteno. It
' is filtered to the from/to order number range when the settings request a range, and sorted
' ascending by order number. The source value lookup is overridden to split a multi-line address
' into numbered delivery address columns.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration.TransactionsImportItems
Public Class SalesOrderHeadersImportItem
    Inherits AccessImportItem

    Public Sub New(ByVal appObject As WeldaVan.App, ByVal ao_connectionModule As WeldaVan.Database.ConnectionModule)
        MyBase.New(appObject, ao_connectionModule)

        PerformCataloguePriorityChecks = False
        Me.ImportProperties = WeldaVan.Import.ImportProperties.WhereClauses

        Me.SetSourcePrimaryKeys("salesorder_header_ordernumber")
        Me.SetTargetPrimaryKeys("salesorder_header_ordernumber")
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

        lds_source = New DataStore("d_accimp_dimensions_salesorderheader_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)

        Return lds_source
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Dim lds_target As WeldaVan.DataWindow.DataStore

        Dim ls_where As String
        Dim sortColumns As String
        Dim updateableColumns As List(Of String)

        updateableColumns = CType(Me.GetSourceDataStoreFactory(), WeldaVan.DataWindow.DataStoreFactory).GetUpdateableColumns("salesorder_header", True)

        ' quoteno is removed from the column list, so the target report never reads or writes it.
        Dim columns = (From c In updateableColumns
                       Where c <> "quoteno")

        ' The range applies only when RangeType is 1. Any other value makes the "or" term true, so
        ' every row is returned. For example, with RangeType 1, From A100 and To A200, the clause
        ' is "(ordernumber >= 'A100' and ordernumber <= 'A200') or 1 <> 1". The comparison is on
        ' strings, not numbers.
        ls_where = $"(ordernumber >= {QuoteLiteral(Me.GetIntegrationItemSettings.From)} and ordernumber <= {QuoteLiteral(Me.GetIntegrationItemSettings.To)}) or {CInt(Me.GetIntegrationItemSettings.RangeType)} <> 1"

        ' Ascending order by order number matches the TargetAlreadySorted claim.
        sortColumns = "salesorder_header.ordernumber ASC"

        lds_target = CType(Me.GetSourceDataStoreFactory(), WeldaVan.DataWindow.DataStoreFactory).
            GetUpdateableReport("salesorder_header", columns.ToList(), New WhereClause(ls_where), Nothing, sortColumns, False)

        Return lds_target
    End Function

    ''' <summary>
    ''' Wraps a value as an SQL string literal, doubling embedded quotes. For example, O'Neil
    ''' becomes 'O''Neil', and Nothing becomes ''.
    ''' </summary>
    Private Shared Function QuoteLiteral(ByVal value As Object) As String
        Return "'" & Convert.ToString(value).Replace("'", "''") & "'"
    End Function

    Public Overrides Function GetTitle() As String
        Return "Sales Order Headers"
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New TransactionsFromToImportItemSettings(Me.AppObject, True)
    End Function

    ''' <summary>
    ''' DirectCast throws if the stored settings are not TransactionsFromToImportItemSettings.
    ''' GetNewIntegrationItemSettings creates that type.
    ''' </summary>
    Public Function GetIntegrationItemSettings() As TransactionsFromToImportItemSettings
        Return DirectCast(GetImportItemSettings, TransactionsFromToImportItemSettings)
    End Function

    ''' <summary>
    ''' A column named salesorder_header_deliveryaddressN returns line N (counting from 1) of
    ''' ad_address, split on carriage returns and trimmed. For example, N=2 with "1 High
    ''' St&lt;CR&gt;Town" gives "Town". An empty address gives "". If N is past the last line, the
    ''' base value for the column name is used. A suffix that is not numeric makes Integer.Parse
    ''' throw.
    ''' </summary>
    Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, as_column As String) As String

        If as_column.StartsWith("salesorder_header_deliveryaddress") Then

            Dim address As String = MyBase.GetSourceColumnValue(ai_sourceRow, "ad_address")

            If String.IsNullOrWhiteSpace(address) Then
                Return ""
            End If

            Dim addressArray As String() = address.Split(ControlChars.Cr)
            Dim arrayItem As Integer = Integer.Parse(as_column.Substring("salesorder_header_deliveryaddress".Length))

            If arrayItem <= addressArray.Length Then
                Return Trim(addressArray(arrayItem - 1))
            End If
        End If

        Return MyBase.GetSourceColumnValue(ai_sourceRow, as_column)

    End Function

End Class
