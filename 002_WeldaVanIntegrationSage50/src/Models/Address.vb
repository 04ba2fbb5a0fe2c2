' Holds an address as a plain data object for JSON through Newtonsoft.Json. Every property carries
' NullValueHandling.Ignore, so any property left Nothing is left out of the serialized JSON rather
' than written as null. Contact and Division each hold one of these, and an Address can hold
' another through its own Address property.
Imports Newtonsoft.Json

Namespace Models
Public Class Address

	Public Sub New()
	End Sub

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property AddressId As Integer?

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property AddressLine1 As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property AddressLine2 As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property AddressLine3 As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property AddressLine4 As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property AddressLine5 As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property Country As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property Postcode As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property PostCodeType As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property RegionNumber As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property Description As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property Outcode As String

	''' <summary>
	''' Created, LastUpdated and LastUpdatedTimestamp are Date? rather than Date so that an unset
	''' value stays Nothing and is omitted; a plain Date would always serialize its default value.
	''' </summary>
	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property Created As Date?

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property CreatedByUserId As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property LastUpdated As Date?

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property LastUpdatedByUserId As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property LastUpdatedTimestamp As Date?

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property PostcodeRegion As String

	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property AddressBlock As String

	''' <summary>
	''' A nested instance of the same type; when it is Nothing it is omitted, so the nesting stops
	''' at whichever level leaves it unset.
	''' </summary>
	<JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
	Public Property Address As Address

End Class
End Namespace
