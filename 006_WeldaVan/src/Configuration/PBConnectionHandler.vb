Imports System.Runtime.InteropServices
Namespace Configuration
<ClassInterface(ClassInterfaceType.None)> _
<Guid("d42a01e7-2bc1-49a7-91aa-f33179faad70")> _
Public Class PBConnectionHandler
    Inherits BaseObject
#Region " COM GUIDs "
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "d42a01e7-2bc1-49a7-91aa-f33179faad70"
    Public Const InterfaceId As String = "f8588575-25e1-4d3f-ac81-ee362b964fe9"
    Public Const EventsId As String = "20319e29-8e40-46b6-8f1b-e036afe28138"

#End Region

    ''' <summary>
    ''' COM creates this class through the parameterless constructor, which always binds it to the
    ''' shared App instance.
    ''' </summary>
    Public Sub New()
        MyBase.New(App.SharedInstance)

    End Sub

    ''' <summary>
    ''' Always reports 1 to the client and does no other work.
    ''' </summary>
    Public Function NotifyDisconnected() As Integer
        Return 1
    End Function

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

End Class
End Namespace
