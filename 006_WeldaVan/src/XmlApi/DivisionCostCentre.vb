Namespace XmlApi
''' <summary>
''' <para>Defines a Division Cost Centre object.</para>
''' <example/>
''' </summary>
Public Class DivisionCostCentre
    Inherits DetailObject
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub
    ''' <summary>
    ''' The division id and cost centre code go to the backing object in that order.
    ''' </summary>
    Public Overloads Function Load(divisionid As Integer, costcentrecode As String) As Integer
        Return Me.GetInternalObject().load(divisionid, costcentrecode)
    End Function

    Protected Overrides Function GetNewInternalObject() As Object
        'Check whether this object is available in the current build
        Me.AppObject.VerifyMinimumVersion("652000218")
        Return Me.AppObject.ObjectFactory.getdivcostcentre()
    End Function
    Public Overrides Function Load(arguments() As Object) As Integer

		' Of Integer, String mirrors the typed Load's parameters; keep the two in step.
		Return Updateobject.LoadFromArray(Of Integer, String)(arguments, AddressOf Load)

    End Function
End Class


''' <summary>
''' <para>Defines a Division Cost Centre list.</para>
''' <example/>
'''</summary>
Public Class DivisionCostCentreList
    Inherits ListObject
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub


    ''' <summary>
    ''' Same version as the single cost-centre wrapper, checked before the factory call.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        'Check whether this object is available in the current build
        Me.AppObject.VerifyMinimumVersion("652000218")
        Return Me.AppObject.ObjectFactory.getdivcostcentrelist()
    End Function
End Class
End Namespace
