' Holds a contact person for JSON, joining title and name fields to an Address and a Division. Any
' property left Nothing, including the nullable integers, is omitted when serialized.
Imports Newtonsoft.Json
Namespace Models
Public Class Contact
	Public Sub New()
	End Sub

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property ContactId As Integer?

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property Individual As Integer?

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property Address As Address

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property Division As Division

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property Forename As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property Title As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property Surname As String

End Class
End Namespace
