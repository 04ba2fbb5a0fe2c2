' Holds one address record as a JSON-mapped data object with no logic of its own. Every property
' is nullable or a reference type and carries NullValueHandling.Ignore. Newtonsoft.Json therefore
' writes only the fields that were set, and leaves a property as it is when incoming JSON gives it
' null. The object can hold another Address in its Address property, and Contact and Division
' embed it in the same way.
Namespace Models
    ''' <summary>
    ''' Represents an address.
    ''' </summary>
    Public Class Address

        ''' <summary>
        ''' Empty public parameterless constructor. Newtonsoft.Json can use it to create an instance
        ''' before filling properties from JSON, and callers get every property as Nothing.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Integer? rather than Integer, so an address with no id yet serializes without an
        ''' AddressId key instead of sending 0.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property AddressId As Integer?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property AddressLine1 As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property AddressLine2 As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property AddressLine3 As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property AddressLine4 As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property AddressLine5 As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Country As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Postcode As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property PostCodeType As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property RegionNumber As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Description As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Outcode As String

        ''' <summary>
        ''' The audit dates are Date? for the same reason: an unset Created, LastUpdated or
        ''' LastUpdatedTimestamp is left out of the output rather than written as the minimum Date
        ''' value.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Created As Date?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property CreatedByUserId As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property LastUpdated As Date?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property LastUpdatedByUserId As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property LastUpdatedTimestamp As Date?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property PostcodeRegion As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property AddressBlock As String

        ''' <summary>
        ''' Nested address of the same type. Nesting can repeat to any depth, and Nothing ends the
        ''' chain and is left out of the JSON.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Address As Address

    End Class
End Namespace
