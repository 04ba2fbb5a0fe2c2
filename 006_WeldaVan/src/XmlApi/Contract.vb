' Exposes the object from the factory's getcontract through DetailObject and loads it by an
' Integer ID. The array form of Load passes its arguments to UpdateObject.LoadFromArray together
' with that Integer overload.
Imports System.Runtime.InteropServices

Namespace XmlApi
Public Class Contract
    Inherits DetailObject

#Region "Constructors"
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub
#End Region

#Region "Methods"
    Public Overloads Function Load(ByVal id As Integer) As Integer
        Return GetInternalObject.load(id)
    End Function

    <ComVisible(False)>
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        ' The typed local lets AddressOf bind the Integer overload, not this one.
        Dim instance As Contract = Me
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, AddressOf instance.Load)
    End Function

    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getcontract
    End Function
#End Region
End Class
End Namespace
