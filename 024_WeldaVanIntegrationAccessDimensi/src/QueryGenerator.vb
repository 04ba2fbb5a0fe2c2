''' <summary>
''' Builds a query path of the form entity(key), so "Orders" and "5" give "Orders(5)". Each
''' SelectFields call appends another "?$select=a,b" to the same string.
''' </summary>
Public Class QueryGenerator
    Private Property QueryString() As String
    Public Sub New(entityId As String, key As String)
        QueryString = ""
        QueryString = String.Format("{0}({1})", entityId, key)
    End Sub

    Public Function SelectFields(fields As String()) As String
        QueryString += String.Format("?$select={0}", String.Join(",", fields))
        Return QueryString
    End Function

    Public Function Query()
        Return QueryString
    End Function
End Class
