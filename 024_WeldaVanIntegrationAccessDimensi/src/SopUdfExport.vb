' Resolves SOP user defined field mappings for a quote and its lines and writes the values into a
' target DataStore. Mappings are read from ZACCOUNTS.int_sopudfmapping per opco. Each one resolves
' to a static value, a column from its source report, or a column of the current Quote, QuoteLine
' or their lazily loaded xtra records. Callers set Quote and optionally QuoteLine before calling
' ProcessMapping. Setting either one clears its cached xtra record, so the next lookup reloads it
' for the new record.
Imports WeldaVan.XmlApi

Public Class SopUdfExport

    Private AppObject As App

    Private _quote As Quote
    Public Property Quote As Quote
        Get
            Return _quote
        End Get
        Set(value As Quote)
            _quote = value
            ' Clears the cached xtra so it is reloaded for the new quote on the next quote_xtra
            ' lookup.
            QuoteXtra = Nothing
        End Set
    End Property

    Private _QuoteXtra As QuoteXtra
    Public Property QuoteXtra As QuoteXtra
        Get
            Return _QuoteXtra
        End Get
        Set
            _QuoteXtra = Value
        End Set
    End Property

    Private _quoteLine As QuoteLine
    Public Property QuoteLine As QuoteLine
        Get
            Return _quoteLine
        End Get
        Set(value As QuoteLine)
            _quoteLine = value
            ' Clears the cached line xtra so the next quotelne_xtra lookup loads it for the new
            ' line.
            QuoteLineXtra = Nothing
        End Set
    End Property

    Private _QuoteLineXtra As QuoteLineXtra
    Public Property QuoteLineXtra As QuoteLineXtra
        Get
            Return _QuoteLineXtra
        End Get
        Set
            _QuoteLineXtra = Value
        End Set
    End Property

    Public Sub New(appObject As App)
        Me.AppObject = appObject
    End Sub

    ''' <summary>
    ''' Checks to see if there are UDF export mappings set up in CRM. These need manual migration to ZACCOUNTS.int_sopudfmapping
    ''' </summary>
    Public Function CheckForOldUdfExporters(opco As String) As Exception

        ' Finds the database system of the connection configured for this opco's quotation_sop
        ' module; the result is Nothing when no row matches.
        Dim dbSystem As String = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar("select dc.dbsystem from dba.system_dbconnections dc join dba.system_moduleconnections mc on dc.connection_name = mc.connection_name WHERE mc.opco = ? AND mc.module = 'quotation_sop'", {opco})?.ToString()

        Dim schema As String
        Dim tableName As String

        ' Each known system maps to its own legacy mapping table. Sage50 and any other or missing
        ' system have nothing to check.
        Select Case dbSystem
            Case "access"
                schema = "DBA"
                tableName = "x_rber_udf_order_mapping"
            Case "operaii"
                schema = "DBA"
                tableName = "x_rber_oudf_mappings"
            Case "exchequer"
                schema = "DBA"
                tableName = "x_rber_eud_fieldvalue"
            Case "sage50"
                Return Nothing
            Case Else
                Return Nothing
        End Select

        ' The count is selected only when the table exists, so a missing table gives an empty
        ' scalar and the method returns Nothing.
        Dim sql As String = $"
            IF EXISTS (SELECT table_name FROM sys.SYSTABLE WHERE table_name = '{tableName}') THEN
                SELECT COUNT() FROM {schema}.{tableName};
            END IF"

        Dim count As String = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(sql)?.ToString

        If String.IsNullOrWhiteSpace(count) Then
            Return Nothing
        ElseIf CInt(count) > 0 Then
            ' The problem is returned as an Exception rather than thrown, leaving the caller to
            ' decide how to report it.
            Return New Exception($"There are UDF export mappings configured in table {tableName}. These may need migrating to ZACCOUNTS.int_sopudfmapping")
        Else
            Return Nothing
        End If

    End Function

    Public Function GetUdfMappings(opco As String, targetSearchTerm As String) As List(Of FieldMappingSop)

        Dim mapReport As DataWindow.DataStore
        Using dsetFactory As New Import.DataStoreFactory(AppObject)
            Dim safeOpco As String = If(opco, "").Replace("'", "''")
            Dim safeSearchTerm As String = If(targetSearchTerm, "").Replace("'", "''")
            ' targetSearchTerm is used with LIKE, so callers may pass wildcards such as "%".
            ' Quotes in both values are doubled.
            Dim sql As String = $"SELECT opco_code, mappingtype, source, targetfield FROM ZACCOUNTS.int_sopudfmapping WHERE opco_code = '{safeOpco}' AND targetfield LIKE '{safeSearchTerm}'"
            mapReport = dsetFactory.GenerateDataStoreBySql(sql)
        End Using

        Dim count As Integer = mapReport.Retrieve()

        Dim l_mappings As New List(Of FieldMappingSop)
        For i = 1 To count
            ' A null source column becomes a Nothing source rather than an empty string.
            Dim source As String = Nothing
            If Not mapReport.IsItemNull(i, "source") Then
                source = mapReport.GetItem(i, "source")
            End If
            l_mappings.Add(New FieldMappingSop(mapReport.GetItem(i, "opco_code"),
                                               CInt(mapReport.GetItem(i, "mappingtype")),
                                               source,
                                               mapReport.GetItem(i, "targetfield")))
        Next

        Return l_mappings

    End Function

#Region "TargetValueLookups"

    ''' <summary>
    ''' Retrieves the mapping's source report with one argument and reads only row 1. Values come
    ''' back as dates when T is DateTime or DateTime?, otherwise as the raw item. A null cell yields
    ''' Nothing.
    ''' </summary>
    Protected Function GetTargetValueReport(Of T)(mapping As FieldMappingSop, retrieveArg As String) As Object
        Dim targetValue As Object = Nothing
        Dim reportColumn As String = mapping.GetSourceReportColumn()
        mapping.SourceReport.Retrieve(retrieveArg)
        If Not mapping.SourceReport.IsItemNull(1, reportColumn) Then
            If GetType(T) Is GetType(DateTime) OrElse GetType(T) Is GetType(DateTime?) Then
                targetValue = mapping.SourceReport.GetItemDate(1, reportColumn)
            Else
                targetValue = mapping.SourceReport.GetItem(1, reportColumn)
            End If
        End If
        Return targetValue
    End Function

    Protected Function GetTargetValue(Of T)(mapping As FieldMappingSop, Optional retrieveArg As Dictionary(Of String, String) = Nothing) As T

        If retrieveArg Is Nothing Then
            retrieveArg = GetDefaultRetArgs()
        End If

        Dim targetValue As Object = Nothing
        Select Case mapping.MappingType
            Case MappingType.StaticValue
                targetValue = mapping.SourceStaticValue
            Case MappingType.ReportColumn
                ' With several arguments the value is chosen by key. A single argument, such as
                ' the "" key from the one-string overload, is used whatever its key. An empty
                ' dictionary passes Nothing.
                targetValue = GetTargetValueReport(Of T)(mapping, If(retrieveArg.Count > 1, retrieveArg("QuoteId"), retrieveArg.FirstOrDefault.Value))
            Case MappingType.ReportColumnLine
                targetValue = GetTargetValueReport(Of T)(mapping, If(retrieveArg.Count > 1, retrieveArg("QuoteLineId"), retrieveArg.FirstOrDefault.Value))
            Case MappingType.DatabaseValue
                Dim colName As String = mapping.GetSourceReportColumn()
                Select Case mapping.SourceTable.ToLower()
                    Case "quotehdr"
                        ' UnexpectedSourceTable always throws, so these guards stop the lookup
                        ' when the needed record is not set.
                        If Quote Is Nothing Then UnexpectedSourceTable(mapping)
                        If Not Quote.IsItemNull(1, colName) Then
                            targetValue = Quote.GetItem(1, colName)
                        End If
                    Case "quote_xtra"
                        If Quote Is Nothing Then UnexpectedSourceTable(mapping)
                        ' The xtra record is loaded once per quote using its quote number and
                        ' reused until Quote is replaced.
                        If QuoteXtra Is Nothing Then
                            QuoteXtra = New QuoteXtra(AppObject)
                            QuoteXtra.Load(Quote.GetItem(1, "quotehdr_quoteno"))
                        End If
                        If Not QuoteXtra.IsItemNull(1, colName) Then
                            targetValue = QuoteXtra.GetItem(1, colName)
                        End If
                    Case "quotelne", "quoteline"
                        If QuoteLine Is Nothing Then UnexpectedSourceTable(mapping)
                        If Not QuoteLine.IsItemNull(1, colName) Then
                            targetValue = QuoteLine.GetItem(1, colName)
                        End If
                    Case "quotelne_xtra", "quoteline_xtra"
                        If QuoteLine Is Nothing Then UnexpectedSourceTable(mapping)
                        If QuoteLineXtra Is Nothing Then
                            QuoteLineXtra = New QuoteLineXtra(AppObject)
                            QuoteLineXtra.Load(QuoteLine.GetItem(1, "quotelne_lineid"))
                        End If
                        If Not QuoteLineXtra.IsItemNull(1, colName) Then
                            targetValue = QuoteLineXtra.GetItem(1, colName)
                        End If
                    Case Else
                        UnexpectedSourceTable(mapping)
                End Select
            Case Else
                Throw New Exception("Unexpected mapping type: " & mapping.MappingType)
        End Select

        ' A missing value returns the default of T, such as Nothing for String or 0 for Integer.
        If targetValue Is Nothing Then
            Return Nothing
        Else
            Dim targetType As Type = GetType(T)
            ' Nullable targets are converted to the underlying type first and then wrapped. For
            ' example, "12" requested as Integer? becomes 12 via ChangeType.
            If targetType.IsGenericType AndAlso targetType.GetGenericTypeDefinition() Is GetType(Nullable(Of )) Then
                Dim objType As Type = Nullable.GetUnderlyingType(targetType)
                Dim safeValue As Object = Convert.ChangeType(targetValue, objType)
                Return CType(Activator.CreateInstance(targetType.GetGenericTypeDefinition.MakeGenericType(objType), safeValue), T)
            Else
                Return CType(targetValue, T)
            End If
        End If
    End Function

    Private Sub UnexpectedSourceTable(mapping As FieldMappingSop)
        Throw New Exception($"Unexpected source table '{mapping.SourceTable}' for target '{mapping.GetTargetReportColumn()}'")
    End Sub

    Public Sub ProcessMapping(mapping As FieldMappingSop, targetDataStore As DataWindow.DataStore, targetRow As Integer, retrieveArg As String)
        ' Wraps the single argument under an empty key; with one entry GetTargetValue uses it for
        ' either report mapping type.
        ProcessMapping(mapping, targetDataStore, targetRow, New Dictionary(Of String, String) From {{"", retrieveArg}})
    End Sub

    Public Sub ProcessMapping(mapping As FieldMappingSop, targetDataStore As DataWindow.DataStore, targetRow As Integer)
        ProcessMapping(mapping, targetDataStore, targetRow, GetDefaultRetArgs())
    End Sub

    ''' <summary>
    ''' Every value is fetched as a String and set on the target row. The first attempt uses the
    ''' mapping's target report column. If SetItem reports failure with a negative result, it
    ''' retries with the lowercased TargetColumn and throws only if both fail.
    ''' </summary>
    Public Sub ProcessMapping(mapping As FieldMappingSop, targetDataStore As DataWindow.DataStore, targetRow As Integer, retrieveArgs As Dictionary(Of String, String))

        Dim targetColumn As String = mapping.GetTargetReportColumn()

        Dim value As String = GetTargetValue(Of String)(mapping, retrieveArgs)
        Dim setResult As Integer = targetDataStore.SetItem(targetRow, targetColumn, value)
        If setResult < 0 Then
            setResult = targetDataStore.SetItem(targetRow, mapping.TargetColumn.ToLower, value)
            If setResult < 0 Then
                Throw New Exception($"Failed to set '{targetColumn}' to '{value}'")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keys are added only for records that are set, so a quote with no current line gives one
    ''' entry and report lookups fall back to that single value.
    ''' </summary>
    Public Function GetDefaultRetArgs() As Dictionary(Of String, String)

        Dim retrieveArgs As New Dictionary(Of String, String)

        If Quote IsNot Nothing Then
            retrieveArgs.Add("QuoteId", Quote.GetItem(1, "quotehdr_quoteno"))
        End If

        If QuoteLine IsNot Nothing Then
            retrieveArgs.Add("QuoteLineId", QuoteLine.GetItem(1, "quotelne_lineid"))
        End If

        Return retrieveArgs

    End Function

#End Region

End Class
