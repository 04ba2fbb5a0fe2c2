' Thin wrappers for a job, a job list and job extras. Each class gets its internal object from the
' app's ObjectFactory and forwards calls to it, and the parameterless constructors use
' App.SharedInstance.
Namespace XmlApi
Public Class Job : Inherits DetailObject

    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overloads Function Load(id As Integer) As Integer
        ' The internal object's load is called late-bound, and its result is converted to Integer.
        Return CInt(Me.GetInternalObject().load(id))
    End Function
    Public Overrides Function Load(arguments() As Object) As Integer
        ' The argument array and the integer overload are handed to UpdateObject.LoadFromArray.
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, AddressOf Me.Load)
    End Function
    Protected Overrides Function GetNewInternalObject() As Object
        Return Me.AppObject.ObjectFactory.getjob()
    End Function
End Class

Public Class JobList : Inherits ListObject

    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return Me.AppObject.ObjectFactory.getjoblist()
    End Function
End Class

Public Class JobXtra : Inherits XtraObject
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overloads Function Load(id As Integer) As Integer
        ' Same late-bound forwarding as Job.Load.
        Return CInt(Me.GetInternalObject().load(id))
    End Function

    Public Overrides Function Load(arguments() As Object) As Integer
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, AddressOf Me.Load)
    End Function

    Protected Overrides Function GetNewInternalObject() As Object
        Return Me.AppObject.ObjectFactory.getjobxtra()
    End Function
End Class

End Namespace
