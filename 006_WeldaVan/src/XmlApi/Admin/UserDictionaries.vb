' Exposes the user dictionaries list as an updatable list object. Construction runs the app's
' minimum-version check. The concrete implementation is created by name through the version setup,
' and Describe is delegated to it, with the result converted to String.
Namespace XmlApi.Admin

    Public Class UserDictionaries
        Inherits UpdatableListObject

        ' *****************************************************
        '   Construction and setup
        ' *****************************************************
        Public Sub New()
            ' Uses the shared application instance, so callers that pass no app still get the
            ' version check.
            Me.New(App.SharedInstance)
        End Sub
        Public Sub New(appObject As App)
            MyBase.New(appObject)
            appObject.VerifyMinimumVersion("699417000")
        End Sub

        Protected Overrides Function GetNewInternalObject() As Object

            Dim newObjectInstanceName As String
            ' A namespace of "WeldaVan.XmlApi.Admin" splits into at most three parts, so the name
            ' becomes "Admin.UserDictionaries".
            newObjectInstanceName = Me.GetType.Namespace.Split(New Char() {"."c}, 3).Last & "." & Me.GetType.Name

            ' The version setup resolves the derived name to an implementation object, and the
            ' base class later uses that object as the internal object.
            Return Me.AppObject.VersionSetup.GetNewNetObjectInstance(newObjectInstanceName, AppObject)
        End Function


        ' *****************************************************
        '   Exposed Methods in UserDictionaries Class
        ' *****************************************************
        Public Overrides Function Describe(syntax As String) As String
            Dim ret
            ' Late-bound call on the internal object; CStr converts the returned value.
            ret = GetInternalObject.Describe(syntax)

            Return CStr(ret)
        End Function


    End Class

End Namespace
