' Writes one mapped SOP field value into an Access order database over ODBC. ProcessOrdMapping
' chooses the write by the mapping's upper-cased target table. Custom header tables get a typed
' value stored under the order and a UDF number. ORD_HEADER and ORD_DETAIL get a plain UPDATE.
' Note and secondary tables, like the custom tables, go through InsertOnExistingUpdate, which
' tries an INSERT first and falls back to an UPDATE on a duplicate-key error.
Imports System.Data.Odbc
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports WeldaVan.Data

Public Class AccessSopUdfExport
    Inherits SopUdfExport

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Sub ProcessOrdMapping(mapping As FieldMappingSop, accessConnMgr As Database.ConnectionManager, recordId As String, arg As String)
        ' The extra argument reaches GetTargetValue only through this dictionary, under the key
        ' shown.
        Dim extraData As New Dictionary(Of String, String) From {
            {"", arg}
       }

        ' Upper-casing makes the table match case-insensitive, so "ord_header" hits Case
        ' "ORD_HEADER". Error messages and SetOrderOtherCustomData still use mapping.TargetTable
        ' as given.
        Dim targetTable As String = mapping.TargetTable.ToUpper()
        Dim targetValue As String = ""

        ' For these tables TargetColumn carries the UDF number, not a column name: "3" gives
        ' udfNum 3, and "abc" throws. A name such as "ORD_HEADER_CUSTOMX" passes this prefix check
        ' but then reaches Case Else.
        If targetTable.StartsWith("ORD_HEADER_CUSTOM") Then
                Dim udfNum As Integer
                If Not Integer.TryParse(mapping.TargetColumn, udfNum) Then
                    Throw New Exception("Invalid NUMBER column: " & mapping.TargetColumn)
                End If

                Select Case targetTable
                    Case "ORD_HEADER_CUSTOM_CHAR"
                        SetOrderHeaderCustomData(accessConnMgr, "ORD_HEADER_CUSTOM_CHAR", "OHC", recordId, udfNum, GetTargetValue(Of String)(mapping, extraData))
                    Case "ORD_HEADER_CUSTOM_DATE"
                        SetOrderHeaderCustomData(accessConnMgr, "ORD_HEADER_CUSTOM_DATE", "OHD", recordId, udfNum, GetTargetValue(Of DateTime?)(mapping, extraData))
                    Case "ORD_HEADER_CUSTOM_FLAG"
                        Dim val = GetTargetValue(Of Integer?)(mapping, extraData)
                        ' Only null, 0 or 1 get past this check; 2 throws. A null value is passed
                        ' on, and SetOrderHeaderCustomData then skips the write.
                        If val.HasValue AndAlso val.Value <> 0 AndAlso val.Value <> 1 Then
                            Throw New Exception("Invalid flag value: " & val)
                        End If
                        SetOrderHeaderCustomData(accessConnMgr, "ORD_HEADER_CUSTOM_FLAG", "OHF", recordId, udfNum, val)
                    Case "ORD_HEADER_CUSTOM_NUMBER"
                        SetOrderHeaderCustomData(accessConnMgr, "ORD_HEADER_CUSTOM_NUMBER", "OHN", recordId, udfNum, GetTargetValue(Of Decimal?)(mapping, extraData))
                    Case Else
                        Throw New Exception("Unexpected target table: " & mapping.TargetTable)
                End Select

        Else
                ' Every non-custom table receives the value as a string.
                targetValue = GetTargetValue(Of String)(mapping, extraData)

                Select Case targetTable
                    Case "ORD_HEADER"
                        ' The column name goes into the SQL text, so it is validated first; the
                        ' values are bound to the ? placeholders. If no row matches, nothing is
                        ' updated and nothing is inserted.
                        accessConnMgr.ExecuteNonQuery($"Update ORD_HEADER SET {ValidColumnName(mapping.TargetColumn)} = ? WHERE OH_ORDER_NUMBER = ?", targetValue, recordId)
                    Case "ORD_DETAIL"
                        accessConnMgr.ExecuteNonQuery($"Update ORD_DETAIL SET {ValidColumnName(mapping.TargetColumn)} = ? WHERE OD_PRIMARY = ?", targetValue, recordId)
                    Case "ORD_HEADER_NOTE"
                        ' These three tables are upserted, keyed on the named primary-key column
                        ' with recordId as its value.
                        SetOrderOtherCustomData(accessConnMgr, mapping, targetValue, "OHNT_PRIMARY", recordId)
                    Case "ORD_HEADER2"
                        SetOrderOtherCustomData(accessConnMgr, mapping, targetValue, "OH_PRIMARY_2", recordId)
                    Case "ORD_DETAIL2"
                        SetOrderOtherCustomData(accessConnMgr, mapping, targetValue, "OD_PRIMARY_2", recordId)
                    Case Else
                        Throw New Exception("Unexpected target table: " & mapping.TargetTable)
                End Select
        End If
    End Sub

    ''' <summary>
    ''' Only identifiers that start with a letter or underscore and continue with letters, digits or
    ''' underscores pass. "OH_USER1" passes, while "OH USER", "1X", empty or null throw.
    ''' </summary>
    Private Shared Function ValidColumnName(columnName As String) As String
        If String.IsNullOrEmpty(columnName) OrElse Not Regex.IsMatch(columnName, "^[A-Za-z_][A-Za-z0-9_]*$") Then
            Throw New Exception("Invalid target column: " & columnName)
        End If
        Return columnName
    End Function

    ''' <summary>
    ''' A null value returns early, so an existing UDF row keeps its old data rather than being
    ''' cleared. The column names come from the prefix: "OHC" gives OHC_HEADER_LINK, OHC_NUMBER and
    ''' OHC_DATA. The parameter order differs between the INSERT and the UPDATE to match their
    ''' placeholders.
    ''' </summary>
    Private Sub SetOrderHeaderCustomData(accessConnMgr As Database.ConnectionManager, tableName As String, tablePrefix As String, recordId As String, udfNum As Integer, targetValue As Object)
        If targetValue Is Nothing Then
            Return
        End If

        Dim insertSql As String = String.Format("INSERT INTO {0}({1}_HEADER_LINK,{2}_NUMBER,{3}_DATA) VALUES (?,?,?)", tableName, tablePrefix, tablePrefix, tablePrefix)
        Dim insertParams As Object() = New Object() {recordId, udfNum, targetValue}

        Dim updateSql As String = String.Format("UPDATE {0} SET {1}_DATA = ? WHERE {2}_HEADER_LINK = ? AND {3}_NUMBER = ?", tableName, tablePrefix, tablePrefix, tablePrefix)
        Dim updateParams As Object() = New Object() {targetValue, recordId, udfNum}

        InsertOnExistingUpdate(accessConnMgr, insertSql, insertParams, updateSql, updateParams)
    End Sub

    ''' <summary>
    ''' A null value skips the write. The table name is the mapping's own text, already matched
    ''' case-insensitively to one of three names by the caller.
    ''' </summary>
    Private Sub SetOrderOtherCustomData(accessConnMgr As Database.ConnectionManager, mapping As FieldMappingSop, targetValue As String, pkColumnName As String, pkColumnValue As String)
        If targetValue Is Nothing Then
            Return
        End If

        Dim insertSql As String = String.Format("INSERT INTO {0} ({1},{2}) VALUES (?,?)", mapping.TargetTable, pkColumnName, ValidColumnName(mapping.TargetColumn))
        Dim insertParams As Object() = New Object() {pkColumnValue, targetValue}

        Dim updateSql As String = String.Format("UPDATE {0} SET {1} = ? WHERE {2} = ?", mapping.TargetTable, ValidColumnName(mapping.TargetColumn), pkColumnName)
        Dim updateParams As Object() = New Object() {targetValue, pkColumnValue}

        InsertOnExistingUpdate(accessConnMgr, insertSql, insertParams, updateSql, updateParams)
    End Sub

    ''' <summary>
    ''' Runs the INSERT first. If any error in the ODBC exception carries native code 2601 or 2627,
    ''' it runs the UPDATE and returns. An exception from that UPDATE propagates to the caller.
    ''' </summary>
    Private Sub InsertOnExistingUpdate(accessConnMgr As Database.ConnectionManager, insertSql As String, insertParams As Object(), updateSql As String, updateParams As Object())
        Try
            ' INSERT
            accessConnMgr.ExecuteNonQuery(insertSql, insertParams)

        Catch ex As Odbc.OdbcException
            For Each err As Odbc.OdbcError In ex.Errors
                ' 2601 Cannot insert duplicate key row in object 'xxx' with unique index 'uyyy'. The duplicate key value is (zzz).
                ' 2627 Violation of PRIMARY KEY constraint 'yyyy'. Cannot insert duplicate key in object 'xxx'. The duplicate key value is (zzz).
                If err.NativeError = 2601 OrElse err.NativeError = 2627 Then
                    ' UPDATE
                    accessConnMgr.ExecuteNonQuery(updateSql, updateParams)
                    Return
                End If
            Next

            ' A bare Throw rethrows any other ODBC failure with its original stack trace.
            Throw
        End Try
    End Sub


End Class
