''' <summary>
''' Describes one column pairing between a CRM table and an Access Dimensions table, and renders
''' each side as a SQL column reference. The constructor strips surrounding double quotes from the
''' four names. CrmSqlField then wraps each part in double quotes again, while AccSqlField leaves
''' the Access names bare. AccSqlField can also alias the Access column with the CrmReportField
''' name, so both sides expose matching column names.
''' </summary>
Public Class FieldMapping

    Public Property CrmTableName As String
    Public Property CrmColumnName As String
    Public Property AccTableName As String
    Public Property AccColumnName As String
    Public Property AccTableOwner As String
    Public Property CrmTableOwner As String

    Public ReadOnly Property CrmSqlField As Object
        Get
            Return If(Not String.IsNullOrEmpty(CrmTableOwner), WrapQuotes(CrmTableOwner) & ".", "") & WrapQuotes(CrmTableName) & "." & WrapQuotes(CrmColumnName)
        End Get
    End Property

    Public ReadOnly Property AccSqlField As Object
        Get
            ' Example: with no owner, table SL_ACCOUNTS, column CUCODE and CRM sledger.sledgerid,
            ' the aliased result is "( SL_ACCOUNTS.CUCODE) AS sledger_sledgerid".
            Dim ls_field As String = If(Not String.IsNullOrEmpty(AccTableOwner), AccTableOwner & ".", "") & AccTableName & "." & AccColumnName
            If AliasAccFieldAsCrmName Then
                ls_field = "( " & ls_field & ") AS " & CrmReportField
            End If
            Return ls_field
        End Get
    End Property

    Public ReadOnly Property CrmReportField As Object
        Get
            ' Joins table and column with an underscore and no quotes, so proditem and prodref
            ' become proditem_prodref, which can serve as an alias.
            Return CrmTableName & "_" & CrmColumnName
        End Get
    End Property

    Public Property AliasAccFieldAsCrmName As Boolean

    Private Function UnwrapQuotes(as_field As String) As String
        Return as_field.TrimStart(""""c).TrimEnd(""""c)
    End Function

    Private Function WrapQuotes(as_field As String) As String
        as_field = as_field.Trim()
        If Not as_field.StartsWith("""") AndAlso Not as_field.StartsWith("""") Then
            as_field = """" & as_field & """"
        End If
        Return as_field
    End Function

    Public Sub New(as_crmTableName As String, as_crmColumnName As String, as_accTableName As String, as_accColumnName As String)
        ' Aliasing is on by default. The constructor leaves both owners unset, so they must be
        ' assigned afterwards if a prefix is wanted.
        AliasAccFieldAsCrmName = True
        CrmTableName = UnwrapQuotes(as_crmTableName)
        CrmColumnName = UnwrapQuotes(as_crmColumnName)
        AccTableName = UnwrapQuotes(as_accTableName)
        AccColumnName = UnwrapQuotes(as_accColumnName)
    End Sub

    Public Overrides Function ToString() As String
        Return "CRM Table Name: " & CrmTableName & vbCrLf & "CRM Column Name: " & CrmColumnName & vbCrLf & "Acc Table Name: " & AccTableName & vbCrLf & "Acc Column Name: " & AccColumnName
    End Function

End Class
