' Contract for a DataWindow that can hand out and restore its full state. It also exposes its
' sort, update characteristics, increment and auto-populate field lists, and its syntax, with
' GetSyntax's flag asking for the original.
Namespace DataWindow
Interface IPsDataWindowFullStateable
    Function GetIncrementFields() As List(Of KeyValuePair(Of String, String))
    Function GetAutoPopulateFields() As List(Of KeyValuePair(Of String, String))
	Function GetFullState() As Sybase.DataWindow.DataWindowFullState
	Sub SetFullState(ByVal fullState As Sybase.DataWindow.DataWindowFullState)
	Function GetUpdateCharacteristics() As List(Of UpdateCharacteristics)
	Function GetSort() As System.Collections.Generic.List(Of DWSort)
	Function GetOriginalSortString() As String
	Function GetSyntax(ByVal original As Boolean) As String
End Interface
End Namespace
