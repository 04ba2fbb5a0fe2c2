' Holds a division with an id, a name and its own Address for JSON; any property left Nothing is
' omitted when serialized.
Imports Newtonsoft.Json

Namespace Models
Public Class Division

	Public Sub New()
	End Sub

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property DivisionId As Integer?

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property Name As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property Address As Address

End Class
End Namespace
