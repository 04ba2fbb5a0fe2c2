' Exposes campaign activity contact records to COM and scripting clients through DetailObject, and
' differs from the single-key wrappers only in its two-part key. The data methods forward straight
' to the base class and are re-declared so they carry fixed DispIds on this class's COM interface.
' GetNewInternalObject obtains the record object from the App's object factory, and Load passes
' the campaign activity key and then the contact key to it, in that order. The array overload,
' hidden from COM, unpacks two values and feeds them to that same two-key Load.
Imports System.Runtime.InteropServices

Namespace XmlApi
<ComClass(CampaignActivityContact.ClassId, CampaignActivityContact.InterfaceId, CampaignActivityContact.EventsId)> _
Public Class CampaignActivityContact
    Inherits DetailObject

#Region "COM GUIDs"
    ''' <summary>
    ''' The ComClass attribute registers the class, its interface and its events under these GUIDs,
    ''' and COM clients that bound to them need them unchanged.
    ''' </summary>
    Public Const ClassId As String = "bdc12c1f-53af-48c3-ae21-c61874171478"
    Public Const InterfaceId As String = "ac91f779-09ed-4db9-b7da-750bdf25f160"
    Public Const EventsId As String = "a9cf6043-f83f-4e6f-9e8f-aa22ecee0525"
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Default constructor that uses App.SharedInstance
    ''' </summary>
    ''' <remarks>Only valid if App.Initialize() is called prior to instantiation of this class.</remarks>
    Sub New()
        ' Chains to the App-taking constructor, so both constructors end in DetailObject's
        ' constructor.
        Me.New(App.SharedInstance)
    End Sub
    ''' <summary>
    ''' Constructor that uses an App instance as a parameter
    ''' </summary>
    ''' <param name="appObject">Instance to the WeldaVan.XmlApi App object</param>
    Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub
#End Region

#Region "COM Exposed Methods"
    ''' <summary>
    ''' COM callers reach these methods by dispatch ID, so each number must remain unique within the
    ''' class and stable; the bodies only forward to DetailObject.
    ''' </summary>
    <DispId(13)> _
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(11)> _
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(15)> _
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(16)> _
    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(14)> _
    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(18)> _
    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(8)> _
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    <DispId(9)> _
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    <DispId(10)> _
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    <DispId(12)> _
    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(19)> _
    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Kept out of COM and declared Overloads, so .NET code using this type still calls the base
    ''' Dispose.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    <DispId(7)> _
    Public Overrides Function Duplicate(ByVal row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function

    <DispId(4)> _
    Public Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function

    ''' <summary>
    ''' The autocommit flag is passed through untouched, so its effect and the returned status are
    ''' decided in DetailObject.
    ''' </summary>
    <DispId(3)> _
    Public Overrides Function Save(ByVal autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(2)> _
    Public Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(6)> _
    Public Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As Date) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(5)> _
    Public Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Load a CampaignActivityContact object from the database
    ''' </summary>
    ''' <param name="campaignActivityId">The typed key of the CampaignActivityContact</param>
    ''' <param name="contactId">The typed key of the CampaignActivityContact</param>
    <DispId(1)> _
    Public Overloads Function Load(ByVal campaignactivityid As Integer, ByVal contactid As Integer) As Integer
        ' The two keys go to the internal object in the order campaign activity, then contact;
        ' swapping them would load a different record or none.
        Return GetInternalObject.Load(campaignactivityid, contactid)
    End Function


    ''' <summary>
    ''' Load from an array
    ''' </summary>
    ''' <param name="arguments"></param>
    ''' <returns></returns>
    ''' <remarks>Used by scripting languages</remarks>
    <ComVisible(False), DispId(1)> _
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        ' The two Integer type arguments make AddressOf Load bind to the two-key Load, so the
        ' array must hold the campaign activity key before the contact key, and this overload
        ' cannot recurse into itself.
        Return LoadFromArray(Of Integer, Integer)(arguments, AddressOf Load)
    End Function


#End Region

#Region "Internal Methods"
    Protected Overrides Function GetNewInternalObject() As Object
        ' Supplies DetailObject with a campaign activity contact record object from the App's
        ' factory, which fixes the entity this wrapper handles.
        Return AppObject.ObjectFactory.getcampaignactivitycontact()
    End Function

#End Region


End Class

End Namespace
