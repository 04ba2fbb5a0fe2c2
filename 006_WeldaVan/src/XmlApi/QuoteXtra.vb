#Region "Imports"


#End Region

Namespace XmlApi
''' <summary>
''' Universal Xtra Object
''' </summary>
<Microsoft.VisualBasic.ComClass("60eb9081-d5c6-4b40-96a2-8213d125c8aa", "7c496fcb-f2d6-487e-9e5b-fea6f874a983", "fd65c278-04cb-4424-8d49-f0711b710efb")> _
Public Class QuoteXtra
    Inherits XtraObject

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "60eb9081-d5c6-4b40-96a2-8213d125c8aa"
    ''' <summary>
    ''' InterfaceId and EventsId must stay identical to the strings in the ComClass attribute above.
    ''' </summary>
    Public Const InterfaceId As String = "7c496fcb-f2d6-487e-9e5b-fea6f874a983"
    Public Const EventsId As String = "fd65c278-04cb-4424-8d49-f0711b710efb"
#End Region

    ' A creatable COM class must have a 
    ' Public Sub New() with no parameters, 
    ' otherwise, the class will not be 
    ' registered in the COM registry and 
    ' cannot be created via the CreateObject 
    ' function.
    ''' <summary>
    ''' PowerBuilder Unmanaged Object Constructor
    ''' </summary>
    Public Sub New()
        ' COM creation passes no arguments, so every COM-created QuoteXtra is bound to
        ' App.SharedInstance.
        MyClass.New(App.SharedInstance)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

#Region "DataObject Methods"

    ''' <summary>
    ''' DispIds are part of the COM contract, and late-bound clients that call by dispatch ID break
    ''' if a number moves. Each override here only passes through to the base class.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(13)> _
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <System.Runtime.InteropServices.DispId(11)> _
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <System.Runtime.InteropServices.DispId(15)> _
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <System.Runtime.InteropServices.DispId(16)> _
    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <System.Runtime.InteropServices.DispId(14)> _
    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <System.Runtime.InteropServices.DispId(18)> _
    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <System.Runtime.InteropServices.DispId(8)> _
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    <System.Runtime.InteropServices.DispId(9)> _
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    <System.Runtime.InteropServices.DispId(10)> _
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    <System.Runtime.InteropServices.DispId(12)> _
    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <System.Runtime.InteropServices.DispId(19)> _
    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Hidden from COM. Because this uses Shadows rather than Overrides, a call through an
    ''' XtraObject reference runs the base Dispose without passing here.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Shadows Sub Dispose()
        MyBase.Dispose()
    End Sub

#End Region

#Region "Update Methods"

    <System.Runtime.InteropServices.DispId(3)> _
    Public Overrides Function Save(ByVal autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <System.Runtime.InteropServices.DispId(2)> _
    Public Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <System.Runtime.InteropServices.DispId(6)> _
    Public Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As Date) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <System.Runtime.InteropServices.DispId(5)> _
    Public Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

    ''' <summary>
    ''' Tell the object to load the data from the application server based on the specific id...
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True), System.Runtime.InteropServices.DispId(1)> _
     Public Overloads Function Load(ByVal id As Integer) As Integer
        ' Only this typed overload is visible to COM, so it alone holds DispId 1 for clients. The
        ' server object's load result is returned unchanged.
        Return Me.GetInternalObject().load(id)
    End Function

    ''' <summary>
    ''' Load from an array of arguments
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False), System.Runtime.InteropServices.DispId(1)> _
     Public Overrides Function Load(ByVal arguments() As Object) As Integer
        ' This is the array route for managed callers. LoadFromArray gets one Integer type
        ' argument and the typed Load above, so both paths reach the same server load.
        Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

#End Region

    Protected Overrides Function GetNewInternalObject() As Object
        ' The server-side object comes from the application's object factory, and the typed Load
        ' calls load on whatever this returns.
        Return AppObject.ObjectFactory.getquotextra()
    End Function

End Class
End Namespace
