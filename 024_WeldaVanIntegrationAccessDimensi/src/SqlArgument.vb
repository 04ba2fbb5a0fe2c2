''' <summary>
''' Holds one named SQL argument and formats its value for insertion into SQL text. The constructor
''' rejects any value containing an apostrophe or semicolon with FormatException. SqlValue renders
''' Nothing as null, wraps String-typed values in single quotes, and leaves other values unchanged,
''' so 5 stays 5.
''' </summary>
Public Class SqlArgument

    Public Property Name As String
    Public Property [Type] As System.Type
    Public Property Value As String

    Public ReadOnly Property SqlValue As String
        Get
            Dim ls_value As String
            If Value Is Nothing Then
                ls_value = "null"
            Else
                ls_value = If([Type] Is GetType(String), "'" & Value & "'", Value).ToString()
            End If
            Return ls_value
        End Get
    End Property

    Public Sub New(as_name As String, as_value As String, ao_type As System.Type)
        If as_value IsNot Nothing AndAlso (as_value.Contains("'") OrElse as_value.Contains(";")) Then
            Throw New FormatException("Invalid characters detected in SQL")
        End If
        Name = as_name
        Value = as_value
        [Type] = ao_type
    End Sub

End Class
