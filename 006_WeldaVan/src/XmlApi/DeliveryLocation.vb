' Wraps a single delivery location record from the app's object factory as a DetailObject. Almost
' all members forward straight to the base class for reading and writing cells, XML, duplication,
' new records and saving; only the typed Load talks to the factory object directly. A record is
' loaded by an Integer id, either through that typed overload or through an object array handed to
' UpdateObject.LoadFromArray together with it.
Namespace XmlApi
''' <summary>
''' <para>An object that represents a Delivery Location.</para>
'''<example> An object of this class is returned by the following methods:<cr/>
'''<bl>DetailObject GetDeliveryLocation()</bl>
''' </example>
''' </summary>
Public Class DeliveryLocation
    Inherits DetailObject
    Public Sub New()
        ' Without an explicit app object, the wrapper is bound to App.SharedInstance.
        Me.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function
    Public Overrides Function GetItem(row As Integer, column As String) As String
        Return MyBase.GetItem(row, column)
    End Function
    Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime
        Return MyBase.GetItemDateTime(row, column)
    End Function
    Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function
    Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function
    Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function
    Public Overrides Function SetSourceXml(xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function
    Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function
    ''' <summary>
    ''' Overloads hides the base Dispose by signature rather than overriding it, so a call made
    ''' through a DetailObject reference binds to the base method, which this one calls anyway.
    ''' </summary>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub
    Public Overrides Function Duplicate(row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function
    Public Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function
    Public Overrides Function Save(autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function
    Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function
    Public Overrides Function SetItemDateTime(row As Integer, column As String, value As DateTime) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function
    Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

	''' <summary>
	'''<para>Loads the data in this object into a given DeliveryLocation parent object.</para>
	'''<example/>
	''' </summary>
    Overloads Function Load(id As Integer) As Integer
        ' The internal object is late-bound, so load is resolved at run time and its result is
        ' converted to Integer implicitly.
        Return Me.GetInternalObject().load(id)
    End Function

    ''' <remarks>This overload of the <see cref="Load"/> method takes the parent identifier(s) as elements in an array.
    ''' </remarks>
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        ' The type argument Of Integer fixes the delegate shape LoadFromArray expects, and that is
        ' what makes AddressOf Load bind to Load(id As Integer) rather than to this array
        ' overload.
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

	Protected Overrides Function GetNewInternalObject() As Object
			' No version check is made before this factory call, unlike DeliveryLocationList,
			' which checks in its constructor.
			Return Me.AppObject.ObjectFactory.getdeliverylocation()
    End Function
End Class

End Namespace
