' Declares the contract for a data window exposed to COM: applying and describing syntax strings,
' setting and listing named controls, sorting, and reading cell values by row and column name,
' with typed child access for .NET callers.
Imports System.Runtime.InteropServices

Namespace DataWindow
Public Interface IDataWindow
	Sub Modify(ByVal syntax As String)
	Sub SetControls(ByVal controls() As String)
	Function Describe(ByVal syntax As String) As String
	Function GetControls() As String()
	''' <summary>
	''' Generic members cannot be exposed through COM, so these three are hidden from it.
	''' </summary>
	<ComVisible(False)> _
	Function GetControlObject(Of T)(ByVal objectName As String) As T
	<ComVisible(False)> _
	Function GetControlObjects(ByVal flag As ControlType) As Dictionary(Of String, BaseDataWindowChild)
	<ComVisible(False)> _
	Function GetChildControls() As Dictionary(Of String, Object)
	Function GetControlType(ByVal columnName As String) As ControlType
	ReadOnly Property Table() As Table
	Sub SetSortString(ByVal sort As String)
	''' <summary>
	''' Cell values come back as strings whatever the column's type.
	''' </summary>
	Function GetItem(ByVal row As Integer, ByVal column As String) As String
End Interface
End Namespace
