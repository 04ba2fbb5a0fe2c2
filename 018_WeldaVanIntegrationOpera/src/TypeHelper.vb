''' <summary>
''' Maps a .NET type to an SQL column type name, using a single shared method on a class whose
''' constructor is private. For strings, the optional length decides between varchar(n) and long
''' varchar. All integral types become integer. Types not listed, such as Char or nullable wrappers,
''' throw NotImplementedException.
''' </summary>
Public NotInheritable Class TypeHelper

#Region "New"

    Private Sub New()

    End Sub

#End Region

#Region "Properties"

    Public Shared Function DotNetTypeToDatabaseType(ao_type As System.Type, Optional ai_length As Integer = -1) As String
        If ao_type Is GetType(String) Then
            ' -1 means no length was given. For example, length 50 gives "varchar(50)", while
            ' 40000 or no length gives "long varchar".
            If ai_length = -1 OrElse ai_length > 32767 Then
                Return "long varchar"
            Else
                Return "varchar(" & ai_length.ToString() & ")"
            End If
        ElseIf ao_type Is GetType(Decimal) Then
            Return "decimal"
        ElseIf ao_type Is GetType(Boolean) Then
            Return "bit"
        ElseIf ao_type Is GetType(Double) Then
            Return "double"
        ElseIf ao_type Is GetType(Single) Then
            Return "float"
        ElseIf ao_type Is GetType(UShort) OrElse ao_type Is GetType(UInteger) OrElse ao_type Is GetType(ULong) _
            OrElse ao_type Is GetType(Byte) OrElse ao_type Is GetType(Short) OrElse ao_type Is GetType(Integer) _
            OrElse ao_type Is GetType(Long) OrElse ao_type Is GetType(SByte) Then
            Return "integer"
        ElseIf ao_type Is GetType(DateTime) Then
            Return "timestamp"
        Else
            Throw New NotImplementedException()
        End If


    End Function

#End Region

End Class
