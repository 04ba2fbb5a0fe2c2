' Wraps the object returned by the app's ObjectFactory.getcontractschedule, forwarding loads by id
' and status changes to it and returning its integer results.
Imports System.Runtime.InteropServices

Namespace XmlApi
Public Class ContractSchedule
    Inherits DetailObject

#Region "Constructors"
    Public Sub New()
        ' Without an app argument, the shared App instance is used.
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
        Dim instance As ContractSchedule = Me
        ' Hands the array to UpdateObject.LoadFromArray with the Integer overload of Load as its
        ' callback, so both overloads end in the same internal load call.
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, AddressOf instance.Load)
    End Function

    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getcontractschedule
    End Function

    ''' <summary>
    ''' The status code is passed through as given. The internal object's return code comes back
    ''' unchanged.
    ''' </summary>
    Public Function ChangeStatus(ByVal statuscode As String) As Integer
        Return GetInternalObject.changestatus(statuscode)
    End Function

#End Region
End Class
End Namespace
