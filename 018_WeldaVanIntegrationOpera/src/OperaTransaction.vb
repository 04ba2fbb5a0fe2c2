' Transaction that rewrites SQL for an operating company. It replaces the o_ prefix after a double
' quote, a space or an opening bracket with the lowercased company code and an underscore.
' Example: with company AB, "o_x" becomes "ab_x".
Imports WeldaVan.Database

Public Class OperaTransaction
    Inherits Transaction

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function AdjustSqlSyntaxForOperatingCompany(as_SqlSyntax As Object) As String
        Dim ls_SqlSyntax = CStr(as_SqlSyntax)

        If GetOperatingCompany() <> "" Then
            ' The binary compare is case-sensitive, so O_ is left as it is. An empty company skips
            ' every replacement.
            ls_SqlSyntax = Replace(ls_SqlSyntax, """o_", $"""{GetOperatingCompany.ToLower}_", 1, -1, CompareMethod.Binary)
            ls_SqlSyntax = Replace(ls_SqlSyntax, " o_", $" {GetOperatingCompany.ToLower}_", 1, -1, CompareMethod.Binary)
            ls_SqlSyntax = Replace(ls_SqlSyntax, "(o_", $"({GetOperatingCompany.ToLower}_", 1, -1, CompareMethod.Binary)
            Return ls_SqlSyntax
        End If

        Return CStr(as_SqlSyntax)

    End Function
End Class
