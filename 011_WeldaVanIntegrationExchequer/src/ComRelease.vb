Namespace Global.System.Runtime.InteropServices

    ''' <summary>
    ''' The release calls 011 makes on the toolkit's objects: a COM object is released by the framework's Marshal as
    ''' before; the toolkit on this machine is a managed stand-in (there is no COM here), whose objects have nothing to
    ''' release.
    ''' </summary>
    Friend Module Marshal

        Private ReadOnly FrameworkMarshal As Type = GetType(Object).Assembly.GetType("System.Runtime.InteropServices.Marshal")

        Private Function Release(ByVal method As String, ByVal o As Object) As Integer
            If Not CBool(FrameworkMarshal.GetMethod("IsComObject").Invoke(Nothing, {o})) Then Return 0
            Return CInt(FrameworkMarshal.GetMethod(method).Invoke(Nothing, {o}))
        End Function

        Public Function ReleaseComObject(ByVal o As Object) As Integer
            Return Release("ReleaseComObject", o)
        End Function

        Public Function FinalReleaseComObject(ByVal o As Object) As Integer
            Return Release("FinalReleaseComObject", o)
        End Function

    End Module

End Namespace
