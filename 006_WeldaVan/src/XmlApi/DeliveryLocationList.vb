' Wraps a delivery location list from the app's object factory as a ListObject, with every public
' member forwarding unchanged to the base class. The query is shaped with select criteria, raw SQL
' or a filter and run with Retrieve; rows and cells are then read, or the whole list is exported
' with GetXml or SaveAs. The required-version check sits in the constructor, so it runs each time
' a list is built rather than when the factory object is created.
Namespace XmlApi
''' <summary>
'''<para>An object that represents a Delivery Location list.</para>
'''<example> An object of this class is returned by the following methods:<cr/>
'''<bl>ListObject GetDeliveryLocationList()</bl>
''' </example>
''' </summary>
Public Class DeliveryLocationList
Inherits ListObject
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        ' VB requires MyBase.New to be the first statement in a constructor, so the version check
        ' can only follow base construction.
        MyBase.New(appObject)
		'Check whether this object is available in the current build
		appObject.VerifyMinimumVersion("652601102")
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
    ''' Overloads gives a Dispose that hides the base one by signature and simply calls
    ''' MyBase.Dispose.
    ''' </summary>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub
    ''' <summary>
    ''' matchtype is an Integer passed through untouched, so its meaning is fixed by the base class.
    ''' </summary>
    Public Overrides Function AddSelectCriteria(field As String, value As String, matchtype As Integer) As Integer
        Return MyBase.AddSelectCriteria(field, value, matchtype)
    End Function
    Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer
        Return MyBase.AddSelectCriteriaSql(sql)
    End Function
    Public Overrides Function ClearSelectCriteria() As Integer
        Return MyBase.ClearSelectCriteria()
    End Function
    Public Overrides Function GetSqlSelect() As String
        Return MyBase.GetSqlSelect()
    End Function
    Public Overrides Function Retrieve() As Integer
        Return MyBase.Retrieve()
    End Function
    Public Overrides Function GetFilter() As String
        Return MyBase.GetFilter()
    End Function
    Public Overrides Function SetFilter(filter As String) As Integer
        Return MyBase.SetFilter(filter)
    End Function
    Public Overrides Function SetSqlSelect(sql As String) As Integer
        Return MyBase.SetSqlSelect(sql)
    End Function

	Protected Overrides Function GetNewInternalObject() As Object
			' Both constructors pass through New(appObject), so by the time this runs the version
			' check has already been made for this instance.
			Return Me.AppObject.ObjectFactory.getdeliverylocationlist()
    End Function
End Class
End Namespace
