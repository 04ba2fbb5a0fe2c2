' Wraps the company record as a COM-creatable class on DetailObject. A constructor binds the
' instance to an App, and GetNewInternalObject takes the underlying company object from that App's
' factory. The public members forward unchanged to DetailObject, except Load by id, which calls
' the underlying object itself. Beyond what the Xtra wrappers expose, this class adds NewRecord
' and Duplicate, filling dispatch IDs 4 and 7.
Imports System.Runtime.InteropServices
Namespace XmlApi

    ''' <summary>
    ''' Each inherited member is redeclared as an override because the ComClass-generated interface
    ''' lists only members declared here. The DispId on each member sets its dispatch number for
    ''' late-bound callers.
    ''' </summary>
    <ComClass(Company.ClassId, Company.InterfaceId, Company.EventsId)>
    Public Class Company
        Inherits WeldaVan.DetailObject

#Region "COM Registration"

        ' These GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "8adb5c6a-96d6-4d5a-b7e1-1a468ac15125"
        Public Const InterfaceId As String = "7b99a913-b963-4977-82ce-25f15379283d"
        Public Const EventsId As String = "79d46743-b462-4f74-a469-1ca77cde62b0"

#End Region

#Region "Constructors"

        ''' <summary>
        ''' COM activation uses the parameterless form, so COM-created companies always run against
        ''' App.SharedInstance.
        ''' </summary>
        Public Sub New()
            Me.New(App.SharedInstance)
        End Sub

        Public Sub New(ByVal appObject As App)
            MyBase.New(appObject)
        End Sub

#End Region

#Region "UpdateObject Wrapper Functions"

        <DispId(13)>
        Public Overrides Function ClearData() As Integer
            Return MyBase.ClearData()
        End Function

        <DispId(11)>
        Public Overrides Function GetItem(row As Integer, column As String) As String
            Return MyBase.GetItem(row, column)
        End Function

        <DispId(15)>
        Public Overrides Function GetItemDateTime(row As Integer, column As String) As Date
            Return MyBase.GetItemDateTime(row, column)
        End Function

        <DispId(16)>
        Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
            Return MyBase.GetItemFormatted(row, column)
        End Function

        <DispId(14)>
        Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
            Return MyBase.GetItemNumber(row, column)
        End Function

        <DispId(18)>
        Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
            Return MyBase.GetItemUrlEnc(row, column)
        End Function

        <DispId(8)>
        Public Overrides Function GetXml() As String
            Return MyBase.GetXml()
        End Function

        <DispId(9)>
        Public Overrides Function GetXmlDtd() As String
            Return MyBase.GetXmlDtd()
        End Function

        <DispId(10)>
        Public Overrides Function RowCount() As Integer
            Return MyBase.RowCount()
        End Function

        <DispId(12)>
        Public Overrides Function SetSourceXml(xml As String) As Integer
            Return MyBase.SetSourceXml(xml)
        End Function

        <DispId(19)>
        Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
            Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
        End Function

        ''' <summary>
        ''' Kept off the COM interface. As a Shadows member it is skipped when Dispose is called
        ''' through a DetailObject reference, which runs the base version instead.
        ''' </summary>
        <ComVisible(False)>
        Public Shadows Sub Dispose()
            MyBase.Dispose()
        End Sub

#End Region

#Region "DetailObject Wrapper Functions"

        ''' <summary>
        ''' Row creation adds no checks of its own: the row argument and the Integer result pass
        ''' straight through, so range handling for row is whatever DetailObject does.
        ''' </summary>
        <DispId(7)>
        Public Overrides Function Duplicate(row As Integer) As Integer
            Return MyBase.Duplicate(row)
        End Function

        <DispId(4)>
        Public Overrides Function NewRecord() As Integer
            Return MyBase.NewRecord()
        End Function

        <DispId(3)>
        Public Overrides Function Save(autocommit As Boolean) As Integer
            Return MyBase.Save(autocommit)
        End Function

        <DispId(2)>
        Public Overrides Function SetItem(row As Integer, Column As String, Value As String) As Integer
            Return MyBase.SetItem(row, Column, Value)
        End Function

        <DispId(6)>
        Public Overrides Function SetItemDateTime(row As Integer, column As String, value As Date) As Integer
            Return MyBase.SetItemDateTime(row, column, value)
        End Function

        <DispId(5)>
        Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
            Return MyBase.SetItemNumber(row, column, value)
        End Function
#End Region
#Region "Managed Code Load Function"

        ''' <summary>
        ''' Late bound: load is looked up on the Object from GetInternalObject only when this runs,
        ''' and the id reaches it without validation. The result is converted to Integer.
        ''' </summary>
        <DispId(1)>
        Public Overloads Function Load(id As Integer) As Integer
            Return GetInternalObject().load(id)
        End Function

        ''' <summary>
        ''' Hidden from COM by ComVisible(False) despite sharing DispId 1, which leaves Load(id) as
        ''' the only Load COM sees. LoadFromArray(Of Integer) handles the argument array.
        ''' </summary>
        <ComVisible(False), DispId(1)>
        Public Overrides Function Load(arguments() As Object) As Integer
            Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
        End Function

#End Region

#Region "Internal Factory Creation Function"
        ''' <summary>
        ''' Factory hook: getcompany is resolved late bound on the factory of the App given at
        ''' construction.
        ''' </summary>
        Protected Overrides Function GetNewInternalObject() As Object
            Return AppObject.ObjectFactory.getcompany
        End Function
#End Region

    End Class
End Namespace
