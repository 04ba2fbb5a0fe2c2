' Extension methods that read a column from an IDataReader by ordinal or by name and turn DBNull
' into Nothing, so callers test for Nothing instead of DBNull. The generic overloads also convert
' the value to T.
Namespace Database
    Public Module DataReaderExtensions

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetItem(ByVal dataReader As IDataReader, ByVal i As Integer) As Object
            Dim result As Object = dataReader(i)
            If TypeOf result Is DBNull Then
                result = Nothing
            End If
            Return result
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetItem(ByVal dataReader As IDataReader, ByVal name As String) As Object
            Dim result As Object = dataReader(name)
            If TypeOf result Is DBNull Then
                result = Nothing
            End If
            Return result
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetItem(Of T)(ByVal dataReader As IDataReader, ByVal i As Integer) As T
            Dim result As T
            Dim obj As Object = dataReader(i)

            ' For a value type T, Nothing becomes its default, so a null Integer column reads as
            ' 0, the same as a stored 0.
            If TypeOf obj Is DBNull Then
                result = Nothing
            Else
                ' The conversion happens at run time, so a value that cannot become T throws here
                ' instead of yielding Nothing.
                result = CType(obj, T)
            End If
            Return result
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetItem(Of T)(ByVal dataReader As IDataReader, ByVal name As String) As T
            Dim result As T
            Dim obj As Object = dataReader(name)
            If TypeOf obj Is DBNull Then
                result = Nothing
            Else
                result = CType(obj, T)
            End If
            Return result
        End Function
    End Module
End Namespace
