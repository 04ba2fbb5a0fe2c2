' Registers a COM-creatable class on the shared base type that supplies no internal object,
' because GetNewInternalObject returns Nothing. Its one public method, GetConnectionDetails,
' returns an empty string without reading any state.
Imports System.Runtime.InteropServices
Imports WeldaVan.Core

Namespace XmlApi

<ComClass(ReconnectHandler.ClassId, ReconnectHandler.InterfaceId, ReconnectHandler.EventsId)> _
Public Class ReconnectHandler
    Inherits BaseObject

    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(appObject As WeldaVan.App)
        MyBase.New(appObject, False)
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

    Public Function GetConnectionDetails() As String
        Return ""
    End Function

#Region "Attributes for Com Registration"
    ''' <summary>
    ''' COM identity GUIDs read by the ComClass attribute above; clients registered against them
    ''' depend on these exact values.
    ''' </summary>
    Public Const ClassId As String = "f3ea7f41-c045-42b8-b5f7-b14719671be2"
    Public Const InterfaceId As String = "ad8b1636-e7af-49bd-b3ec-e52bbf79eb6e"
    Public Const EventsId As String = "ce710e11-15a6-4106-a7d1-a5fcbdcf9f0f"
#End Region

End Class
End Namespace
