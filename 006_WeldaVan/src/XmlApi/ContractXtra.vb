Imports System
Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' Unlike the classes above, this one has no ComClass attribute or GUID constants, and it declares
''' only constructors, Load and the factory getter.
''' </summary>
Public Class ContractXtra
    Inherits WeldaVan.XtraObject

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' The id goes to the internal object unchanged, and its result is the caller's only outcome.
    ''' </summary>
    Public Overloads Function Load(ByVal id As Integer) As Integer
        'Call the load method on the xtra layer (which supports attribute loading)
        Return GetInternalObject.load(id)
    End Function

    <ComVisible(False)>
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function


    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getcontractxtra()
    End Function

End Class
End Namespace
