Namespace XmlApi
''' <summary>
''' <para>Defines a division budget list object.</para>
''' </summary>
Public Class DivisionBudgetList
Inherits ListObject
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub


    ''' <summary>
    ''' The version check runs each time a backing object is requested, before the factory call.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        'Check whether this object is available in the current build
        Me.AppObject.VerifyMinimumVersion("652000218")
        Return Me.AppObject.ObjectFactory.getdivisionbudgetlist()
    End Function
End Class
End Namespace
