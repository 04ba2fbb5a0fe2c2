' Pairs a code with a description, which ToString returns for display.
Namespace Configuration
Public Class OperatingCompany
    Public Property Code As String
    Public Property Description As String
    Public Overrides Function ToString() As String
        Return Description
    End Function
End Class
End Namespace
