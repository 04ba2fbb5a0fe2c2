' Gives access to contact authorisations as a single record loaded by integer id and as a list.
' Both classes run the same version check before asking AppObject's factory for their internal
' object.
Imports WeldaVan.Messaging
Namespace XmlApi
Public Class ContactAuthorisation
    Inherits DetailObject
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub
    Public Overloads Function Load(id As Integer) As Integer
        ' Delegates to the internal object's load with the id and returns its result.
        Return GetInternalObject.load(id)
    End Function
    Protected Overrides Function GetNewInternalObject() As Object
        ' The version check runs before the factory is asked for the object.
        AppObject.VerifyMinimumVersion("652000218")
        Return AppObject.ObjectFactory.getcontactauthorisation
    End Function
    Public Overrides Function Load(arguments As Object()) As Integer
        ' Passes the argument array and the integer overload to LoadFromArray.
        Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function
End Class

Public Class ContactAuthorisationList
    Inherits ListObject
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub
    Protected Overrides Function GetNewInternalObject() As Object
        ' This is the same version check as in the single-record class.
        AppObject.VerifyMinimumVersion("652000218")
        Return AppObject.ObjectFactory.getcontactauthorisationlist
    End Function
End Class
End Namespace
