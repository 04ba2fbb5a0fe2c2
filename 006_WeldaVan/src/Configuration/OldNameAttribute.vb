Namespace Configuration
    ''' <summary>
    ''' Marks an installation string with a name used by older code.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field, AllowMultiple:=True)>
    Friend Class OldNameAttribute
        Inherits Attribute

        ''' <summary>
        ''' Matched ignoring case; must not repeat another old name or any member name.
        ''' </summary>
        Public Property OldName As String

        Public Sub New(as_oldName As String)
            OldName = as_oldName
        End Sub
    End Class
End Namespace
