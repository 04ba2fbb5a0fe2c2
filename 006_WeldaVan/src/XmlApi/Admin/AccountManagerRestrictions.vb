' Wraps an admin list object whose real implementation is created by name through the app's
' version setup. Construction first runs the app's minimum-version check, and Describe then passes
' through to the internal object that the base class obtains from GetNewInternalObject.
Namespace XmlApi.Admin

    Public Class AccountManagerRestrictions
        Inherits UpdatableListObject

        ' *****************************************************
        '   Construction and setup
        ' *****************************************************
        Public Sub New()
            ' With no argument the shared application instance is used, so both constructors pass
            ' through the same version check.
            Me.New(App.SharedInstance)
        End Sub
        Public Sub New(appObject As App)
            MyBase.New(appObject)
            appObject.VerifyMinimumVersion("699417000")
        End Sub

        Protected Overrides Function GetNewInternalObject() As Object

            Dim newObjectInstanceName As String
            ' A namespace of "WeldaVan.XmlApi.Admin" yields "Admin", giving
            ' "Admin.AccountManagerRestrictions". Renaming the class or namespace changes which
            ' implementation loads.
            newObjectInstanceName = Me.GetType.Namespace.Split(New Char() {"."c}, 3).Last & "." & Me.GetType.Name

            Return Me.AppObject.VersionSetup.GetNewNetObjectInstance(newObjectInstanceName, AppObject)
        End Function


        ' *****************************************************
        '   Exposed Methods in AccountManagerRestrictions Class
        ' *****************************************************
        Public Overrides Function Describe(syntax As String) As String
            Dim ret
            ' ret is untyped, so Describe binds at run time on whatever object the version setup
            ' returned, and CStr fits its result to the String return type.
            ret = GetInternalObject.Describe(syntax)

            Return CStr(ret)
        End Function


    End Class

End Namespace
