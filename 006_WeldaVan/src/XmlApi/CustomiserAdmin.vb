' Exposes customiser set-up administration to COM clients as a class whose public members all
' forward unchanged to the AdminObject base, so it adds COM identity and fixed dispatch IDs but no
' behaviour of its own. Records are selected with criteria, raw SQL or a filter and fetched with
' Retrieve, then read or edited cell by cell by row and column, added with NewRecord and written
' back with Save or SaveAs. The underlying object comes from the app's object factory.
Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' <para>An object that allows you to administer Customiser set-up records.</para>
''' <example><cr/><para>You access this object by calling the following method of the Admin object:<cr/>
'''<bl><b>Admin GetAdmin(Pass the type of the requisite object, as defined in the RWAdminTypes enumeration.</b></bl></para>
''' </example>
''' </summary>
<ComClass(CustomiserAdmin.ClassId, CustomiserAdmin.InterfaceId, CustomiserAdmin.EventsId)>
Public Class CustomiserAdmin
Inherits AdminObject

    ''' <summary>
    ''' ComClass uses these three GUIDs for the class, its default interface and its events
    ''' interface, and registered COM clients depend on the values staying fixed.
    ''' </summary>
    Public Const ClassId As String = "382d077f-f7bb-450f-af32-8bf4f220900d"
    Public Const InterfaceId As String = "3146465e-aca8-459e-a916-6cc005ea7950"
    Public Const EventsId As String = "a357554a-b417-4e38-bdfe-10ffe93f32d7"

    Public Sub New()
        ' COM creation needs a public parameterless constructor; this one binds the wrapper to
        ' App.SharedInstance.
        Me.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Each override here only calls MyBase; redeclaring it lets the DispId attribute pin its COM
    ''' dispatch ID, which late-bound clients may call by, so each ID must stay unique and
    ''' unchanged.
    ''' </summary>
    <DispId(19)>
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function
    <DispId(17)>
    Public Overrides Function GetItem(row As Integer, column As String) As String
        Return MyBase.GetItem(row, column)
    End Function
    <DispId(21)>
    Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime
        Return MyBase.GetItemDateTime(row, column)
    End Function
    <DispId(22)>
    Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function
    <DispId(20)>
    Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function
    <DispId(24)>
    Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function
    <DispId(14)>
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function
    <DispId(15)>
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function
    <DispId(16)>
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function
    ''' <summary>
    ''' SetSourceXml hands XML text to the base object and returns the base's Integer result as is.
    ''' </summary>
    <DispId(18)>
    Public Overrides Function SetSourceXml(xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function
    <DispId(25)>
    Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function
    ''' <summary>
    ''' ComVisible(False) keeps Dispose off the COM interface; Overloads hides the base method by
    ''' signature, and the call is passed straight to MyBase.Dispose.
    ''' </summary>
    <ComVisible(False)>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub
    <DispId(10)>
    Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function
    <DispId(13)>
    Public Overrides Function SetItemDateTime(row As Integer, column As String, value As DateTime) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function
    <DispId(12)>
    Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function
    ''' <summary>
    ''' Retrieve carries DispId 1 and the selection members carry 3 to 9, so the IDs follow no
    ''' declaration order and must be read from each attribute.
    ''' </summary>
    <DispId(1)>
    Public Overrides Function Retrieve() As Integer
        Return MyBase.Retrieve()
    End Function
    <DispId(2)>
    Public Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function
    <DispId(11)>
    Public Overrides Function Save(autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function
    ''' <summary>
    ''' matchtype travels as a plain Integer, so its meaning is set entirely by the base class.
    ''' </summary>
    <DispId(3)>
    Public Overrides Function AddSelectCriteria(field As String, value As String, matchtype As Integer) As Integer
        Return MyBase.AddSelectCriteria(field, value, matchtype)
    End Function
    <DispId(4)>
    Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer
        Return MyBase.AddSelectCriteriaSql(sql)
    End Function
    <DispId(5)>
    Public Overrides Function ClearSelectCriteria() As Integer
        Return MyBase.ClearSelectCriteria()
    End Function
    <DispId(6)>
    Public Overrides Function GetFilter() As String
        Return MyBase.GetFilter()
    End Function
    <DispId(8)>
    Public Overrides Function SetFilter(filter As String) As Integer
        Return MyBase.SetFilter(filter)
    End Function
    <DispId(9)>
    Public Overrides Function SetSqlSelect(sql As String) As Integer
        Return MyBase.SetSqlSelect(sql)
    End Function
    <DispId(7)>
    Public Overrides Function GetSqlSelect() As String
        Return MyBase.GetSqlSelect()
    End Function

    ''' <summary>
    ''' The factory is asked for the admin object directly, with no minimum-version check
    ''' beforehand.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
			Return Me.AppObject.ObjectFactory.getcustomiseradmin()
    End Function
End Class
End Namespace
