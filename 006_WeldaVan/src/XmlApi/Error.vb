' Exposes error-reporting and logging settings to COM clients by forwarding calls, late-bound, to
' an internal object that the app's object factory supplies through geterror. The getters always
' forward. SetLogOptions and SetMode behave differently: while no internal object exists, they
' write the value to the app's Credentials and return 1. Otherwise they return the internal
' object's own result.
Imports System.Runtime.InteropServices
Imports WeldaVan.Core

Namespace XmlApi

<ComClass([Error].ClassId, [Error].InterfaceId, [Error].EventsId)> _
Public Class [Error]
    Inherits BaseObject

    ''' <summary>
    ''' COM creation needs a public parameterless constructor, so this one binds to the shared App
    ''' instance.
    ''' </summary>
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.New(appObject, False)
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return _appObject.ObjectFactory.geterror()
    End Function

    ''' <summary>
    ''' Fixed DispIds keep late-bound COM callers bound to the same member, even though the
    ''' declaration order differs from the ID order.
    ''' </summary>
    <DispId(3)> _
    Public Function GetErrorCode() As Integer
        Return GetInternalObject().geterrorcode()
    End Function

    <DispId(1)> _
    Public Function GetErrorSource() As String
        Return GetInternalObject().geterrorsource()
    End Function

    <DispId(2)> _
    Public Function GetErrorText() As String
        Return GetInternalObject().geterrortext()
    End Function

    <DispId(8)> _
    Public Function GetLogLocation() As String
        Return GetInternalObject().getloglocation()
    End Function

    <DispId(9)> _
    Public Function GetLogMultiFiles() As Boolean
        Return GetInternalObject().getlogmultifiles()
    End Function

    <DispId(4)> _
    Public Function GetMode() As Integer
        Return GetInternalObject().getmode()
    End Function

    <DispId(7)> _
    Public Function LockSettings() As Integer
        Return GetInternalObject().locksettings()
    End Function

    <DispId(5)> _
    Public Function SetLogOptions(loglocation As String, multifiles As Boolean) As Integer
        ' This tests the field instead of calling GetInternalObject. Settings made before any
        ' internal object exists are therefore kept on Credentials rather than sent to an object.
        If _internalObject Is Nothing Then
            AppObject.Credentials.LogFileName = loglocation
            AppObject.Credentials.LogMulitpleFiles = multifiles
            Return 1
        Else
            Return GetInternalObject().setlogoptions(loglocation, multifiles)
        End If
    End Function

    <DispId(6)> _
    Public Function SetMode(mode As Integer) As Integer
        If _internalObject Is Nothing Then
            AppObject.Credentials.ErrorMode = mode
            Return 1
        Else
            Return GetInternalObject().setmode(mode)
        End If
    End Function

    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

#Region "Attributes for Com Registration"
    ''' <summary>
    ''' These GUIDs form the class's COM identity, and changing them breaks clients registered
    ''' against the current values.
    ''' </summary>
    Public Const ClassId As String = "7fbf9215-1652-4a21-b9bd-6f610b47c151"
    Public Const InterfaceId As String = "a08e87dc-ac30-445e-a362-dc680c7f6d83"
    Public Const EventsId As String = "253c9938-20b3-4e07-8338-4d6036bf10b2"
#End Region

End Class
End Namespace
