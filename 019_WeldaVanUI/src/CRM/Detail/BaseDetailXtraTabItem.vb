' Plain bag of tab settings with no behaviour of its own; every member is an auto-property that
' callers fill in and read.
Namespace CRM.Detail
Public Class BaseDetailXtraTabItem
#Region " Properties "
    Public Property TabName() As String
    Public Property TabPosition() As Integer
    Public Property ReportName() As String
    Public Property CreateObjectType() As String
    Public Property TabType() As String
    Public Property UpdateTable() As String
    Public Property PkColumns() As String
    Public Property IncrementFields() As String
    Public Property Filter() As String
    Public Property PluginDependency() As String
    Public Property ConnectionName() As String
#End Region

End Class
End Namespace
