' Wraps the object from AppObject.ObjectFactory.GetContractScheduleList in a ListObject, adding no
' COM registration or members of its own.
Namespace XmlApi
Public Class ContractScheduleList
    Inherits WeldaVan.ListObject

    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.GetContractScheduleList()
    End Function
End Class
End Namespace
