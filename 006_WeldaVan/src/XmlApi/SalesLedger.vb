' Exposes a sales-ledger record to COM clients as a creatable class built on DetailObject. Nearly
' every public member forwards unchanged to the base class, and the override exists to give that
' member a fixed DispId on this class's COM interface. Load, CreateFromModelAccount and
' CreateFromModelForDivision instead call methods by name on the object returned by
' GetInternalObject(). GetNewInternalObject names the application's ObjectFactory.getsledger() as
' the source of that object. Both constructors hand an App to the base class, and the
' parameterless one uses App.SharedInstance.
Imports System.Runtime.InteropServices
Imports WeldaVan.XmlApi


Namespace XmlApi

''' <summary>
''' The three GUIDs passed here are the same strings as ClassId, InterfaceId and EventsId below, in
''' that order, and the attribute and the constants must be kept identical.
''' </summary>
<ComClass("e969d89e-3b74-4a73-848e-32244b0980a1", "9509103a-954f-48c0-89ba-3780f3efd5e7", "010af3d6-f409-48ac-b1f2-e151b6d0d6d8")>
Public Class SalesLedger
    Inherits DetailObject
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "e969d89e-3b74-4a73-848e-32244b0980a1"
    Public Const InterfaceId As String = "9509103a-954f-48c0-89ba-3780f3efd5e7"
    Public Const EventsId As String = "010af3d6-f409-48ac-b1f2-e151b6d0d6d8"
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        ' Every instance created through COM is bound to the one App.SharedInstance rather than to
        ' an App the caller chooses.
        Me.New(App.SharedInstance)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SalesLedger" /> class with 
    ''' the specified app object.
    ''' </summary>
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Late-bound COM clients call members by these numbers, so each DispId must stay unique within
    ''' this interface and unchanged once clients use it; this class uses 1 to 20, leaving 18 free.
    ''' </summary>
    <DispId(3)>
    Public Overloads Function CreateFromModelAccount(ByVal opco As String, ByVal modelaccount As String) As Integer

        ' The Integer result is whatever the internal object's createfrommodelaccount returns,
        ' passed back without inspection.
        Return GetInternalObject().createfrommodelaccount(opco, modelaccount)

    End Function

    ''' <summary>
    ''' Hidden from COM, so it carries no DispId and only .NET callers can reach it.
    ''' </summary>
    <ComVisible(False)>
    Public Overloads Function CreateFromModelForDivision(ByVal opco As String, ByVal divno As Integer, ByVal vatcode As String, ByVal model As String) As Integer
        ' The minimum-version check on AppObject is made first, before the internal
        ' createfrommodelfordivision call.
        AppObject.VerifyMinimumVersion("652000216")

        Return GetInternalObject().createfrommodelfordivision(opco, divno, vatcode, model)

    End Function

    <DispId(14)>
    Public Overrides Function ClearData() As Integer
        ' Overrides like this one add only the DispId, and their behaviour comes entirely from
        ' DetailObject.
        Return MyBase.ClearData()
    End Function

    <DispId(12)>
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(16)>
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As DateTime
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(17)>
    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(15)>
    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(19)>
    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(9)>
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    <DispId(10)>
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    <DispId(11)>
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    <DispId(13)>
    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(20)>
    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

#Region " IDisposable Support "

    ''' <summary>
    ''' Hidden from COM. It is declared Overloads rather than Overrides and only calls
    ''' MyBase.Dispose().
    ''' </summary>
    <ComVisible(False)>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

#End Region

#Region " Detail Object "

    <DispId(8)>
    Public Overrides Function Duplicate(row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function

    <DispId(1)>
    Public Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function

    <DispId(5)>
    Public Overrides Function Save(autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(4)>
    Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(7)>
    Public Overrides Function SetItemDateTime(row As Integer, column As String, value As Date) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(6)>
    Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

#End Region

    ''' <summary>
    ''' Shares DispId 2 with the array overload below, but that overload is hidden from COM, so COM
    ''' clients reach only this two-string form.
    ''' </summary>
    <DispId(2)>
    Public Overloads Function Load(ByVal opco As String, ByVal sledgercode As String) As Integer

        Return GetInternalObject().load(opco, sledgercode)

    End Function

    <ComVisible(False)>
    <DispId(2)>
    Public Overrides Function Load(arguments() As Object) As Integer

        ' The type arguments (String, String) make AddressOf Load bind to the two-string overload
        ' above, so an argument array ends in the same internal load call.
        Return LoadFromArray(Of String, String)(arguments, AddressOf Load)

    End Function

    Protected Overrides Function GetNewInternalObject() As Object

        ' Typed as Object, so the object from getsledger() is used through calls resolved by name
        ' at run time, such as load and createfrommodelaccount.
        Return AppObject.ObjectFactory.getsledger()

    End Function

End Class

End Namespace
