' Exposes a list object to COM clients through two kinds of member. The level and filter-SQL
' methods pass their arguments unchanged to the object returned by GetInternalObject and return
' its answer. The shared list members (select criteria, SQL, filter, Retrieve, item reads, XML,
' SaveAs) are re-declared only to forward to ListObject under fixed DispIds. GetNewInternalObject
' asks the App's ObjectFactory for the object, so the App chosen at construction decides what
' every call works on.
Imports System.Runtime.InteropServices
Namespace XmlApi
''' <summary>
''' ComClass uses the three GUID constants below as the COM class, interface and events identifiers,
''' so changing any of them gives registered COM clients a different type.
''' </summary>
<ComClass(ProbTypeMatrixList.ClassId, ProbTypeMatrixList.InterfaceId, ProbTypeMatrixList.EventsId)> _
Public Class ProbTypeMatrixList
	Inherits ListObject
	''' <summary>
	''' These strings must stay fixed and must differ from every other class's, because COM clients
	''' bind to the class through them.
	''' </summary>
	Public Const ClassId As String = "f87e6249-b8b8-4033-bb24-637d4d7a419a"
	Public Const InterfaceId As String = "0102bd88-71a5-4d25-bf8d-12e3b5cf244b"
	Public Const EventsId As String = "36796fdf-0072-45e8-9509-5e2f5f6f3e42"

	''' <summary>
	''' COM needs a public parameterless constructor to create the object, so this one falls back to
	''' App.SharedInstance.
	''' </summary>
	Public Sub New()
		MyClass.New(App.SharedInstance)
	End Sub
	''' <summary>
	''' Lets .NET callers tie the object to a given App, whose ObjectFactory is what
	''' GetNewInternalObject uses.
	''' </summary>
	Public Sub New(ByVal appObject As App)
		MyBase.New(appObject)
	End Sub

	''' <summary>
	''' Late-bound COM callers dispatch on these numbers, so renumbering a member breaks existing
	''' callers even when its name stays the same.
	''' </summary>
	<DispId(4)> _
	Public Function BuildPamFilterSql(ByVal levelarray As String(), ByVal extranetonly As Integer) As String
		Return GetInternalObject().buildpamfiltersql(levelarray, extranetonly)
	End Function

	<DispId(1)> _
	Public Function GetNextPamLevel(ByVal levelarray As String()) As Integer
		Return GetInternalObject().getnextpamlevel(levelarray)
	End Function

	<DispId(2)> _
	Public Function GetPamFieldName(ByVal fieldno As Integer) As String
		Return GetInternalObject().getpamfieldname(fieldno)
	End Function

	<DispId(3)> _
	Public Function SetPamLevel(ByVal level As Integer) As Integer
		Return GetInternalObject().setpamlevel(level)
	End Function

	''' <summary>
	''' Each override that only calls MyBase is declared here so it appears with a DispId on this
	''' class's COM interface; all of its behaviour is ListObject's.
	''' </summary>
	<DispId(18)>
	Public Overrides Function ClearData() As Integer
		Return MyBase.ClearData
	End Function

	<DispId(16)>
	Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
		Return MyBase.GetItem(row, column)
	End Function

	<DispId(20)>
	Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
		Return MyBase.GetItemDateTime(row, column)
	End Function

	<DispId(21)>
	Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
		Return MyBase.GetItemFormatted(row, column)
	End Function

	<DispId(19)>
	Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
		Return MyBase.GetItemNumber(row, column)
	End Function

	<DispId(23)>
	Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
		Return MyBase.GetItemUrlEnc(row, column)
	End Function

	<DispId(13)>
	Public Overrides Function GetXml() As String
		Return MyBase.GetXml
	End Function

	<DispId(14)>
	Public Overrides Function GetXmlDtd() As String
		Return MyBase.GetXmlDtd
	End Function

	<DispId(15)>
	Public Overrides Function RowCount() As Integer
		Return MyBase.RowCount
	End Function

	<DispId(17)>
	Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
		Return MyBase.SetSourceXml(xml)
	End Function

	<DispId(24)>
	Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
		Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
	End Function

	''' <summary>
	''' ComVisible(False) keeps Dispose off the COM interface, while .NET callers still reach
	''' ListObject.Dispose through it.
	''' </summary>
	<ComVisible(False)>
	Public Overloads Sub Dispose()
		MyBase.Dispose()
	End Sub

	''' <summary>
	''' matchtype is passed through untouched, so its allowed values are whatever ListObject
	''' accepts.
	''' </summary>
	<DispId(6)> _
	Public Overrides Function AddSelectCriteria(ByVal field As String, ByVal value As String, ByVal matchtype As Integer) As Integer
		Return MyBase.AddSelectCriteria(field, value, matchtype)
	End Function

	<DispId(7)> _
	Public Overrides Function AddSelectCriteriaSql(ByVal sql As String) As Integer
		Return MyBase.AddSelectCriteriaSql(sql)
	End Function

	<DispId(8)> _
	Public Overrides Function ClearSelectCriteria() As Integer
		Return MyBase.ClearSelectCriteria
	End Function

	<DispId(9)>
	Public Overrides Function GetSqlSelect() As String
		Return MyBase.GetSqlSelect()
	End Function

	<DispId(5)> _
	Public Overrides Function Retrieve() As Integer
		Return MyBase.Retrieve
	End Function

	<DispId(11)> _
	Public Overrides Function GetFilter() As String
		Return MyBase.GetFilter
	End Function

	<DispId(12)> _
	Public Overrides Function SetFilter(ByVal filter As String) As Integer
		Return MyBase.SetFilter(filter)
	End Function

	<DispId(10)> _
	Public Overrides Function SetSqlSelect(ByVal sql As String) As Integer
		Return MyBase.SetSqlSelect(sql)
	End Function

	''' <summary>
	''' The only list-specific step in the class: it asks AppObject.ObjectFactory for
	''' getprobtypematrixlist and hands back the result typed as Object.
	''' </summary>
	Protected Overrides Function GetNewInternalObject() As Object
		Return Me.AppObject.ObjectFactory.getprobtypematrixlist()
	End Function

End Class
End Namespace
