' Builds wrapper objects by name for COM callers: CreateNewObject finds a type in the
' WeldaVan.XmlApi namespace of App's assembly, constructs it with the shared App and gives it the
' caller's object.
Option Strict Off
Option Explicit On

Imports System.Reflection

Namespace Configuration
<ComClass(WrapperFactory.ClassId, WrapperFactory.InterfaceId, WrapperFactory.EventsId)>
Public Class WrapperFactory
    Inherits BaseObject

    Public Const ClassId As String = "c4fcc214-481f-4bcf-ade4-900dfc6606c1"

    Public Const InterfaceId As String = "61d9fab0-e184-4032-a665-cb316f7dafa6"

    Public Const EventsId As String = "7849f671-112f-4f77-bf5b-07fb97ad41c1"

    Public Sub New()
        MyBase.New(App.SharedInstance)
    End Sub

    Function CreateNewObject(ByVal objectName As String, ByVal pbDotNet As Object) As System.Object
        Dim o As BaseObject
        Dim ty As Type
        ' The name is appended as given, so "Foo" looks up WeldaVan.XmlApi.Foo; an unknown name
        ' yields Nothing and CreateInstance then throws.
        ty = Assembly.GetAssembly(GetType(App)).GetType("WeldaVan.XmlApi." & objectName)
        ' Requires a constructor on the named type taking App and Boolean, else CreateInstance throws.
        o = Activator.CreateInstance(ty, {App.SharedInstance, False})
        o.SetInternalObject(pbDotNet)
        Return o
    End Function
    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

End Class
End Namespace
