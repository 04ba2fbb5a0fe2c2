' Wraps a single note loaded by numeric id, using the notepad object from the application's object
' factory as its internal object.
Imports WeldaVan.XmlApi.Internal

Namespace XmlApi

Public Class Notepad
    Inherits DetailObject

    Private Const LOG_SECTION As String = "xmlapi.notepad"

    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getnotepad()
    End Function

    Public Overloads Function Load(ByVal noteid As Integer) As Integer
        Return CInt(GetInternalObject().Load(noteid))
    End Function

    ''' <summary>
    ''' Generic entry point: only the first element is used, converted with CInt, so an empty array
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        Return Load(CInt(arguments(0)))
    End Function

End Class

End Namespace
