''' <summary>Small value conversions used by the controls.</summary>
Friend Module ValueHelper
    ''' <summary>The text, or "" for Nothing.</summary>
    Friend Function IfEmptyString(value As String) As String
        Return If(value, "")
    End Function
End Module
