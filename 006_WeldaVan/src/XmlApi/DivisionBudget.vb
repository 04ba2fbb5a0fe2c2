Namespace XmlApi
''' <summary>
''' <para>Defines a division budget object.</para>
''' </summary>
Public Class DivisionBudget
Inherits DetailObject
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Public by default; the late-bound result is converted to Integer at run time.
    ''' </summary>
    Overloads Function Load(id As Integer) As Integer
        Return Me.GetInternalObject().load(id)
    End Function


    Protected Overrides Function GetNewInternalObject() As Object
        'Check whether this object is available in the current build
        Me.AppObject.VerifyMinimumVersion("652000218")
        Return Me.AppObject.ObjectFactory.getdivisionbudget()
    End Function
    ''' <summary>
    ''' The type argument must match the typed Load's parameter list.
    ''' </summary>
    Public Overrides Function Load(arguments() As Object) As Integer
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function
End Class
End Namespace
