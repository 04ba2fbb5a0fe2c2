' Carries a contact person as JSON data, linking name fields to an embedded Address and Division.
' NullValueHandling.Ignore keeps unset properties out of serialized JSON.
Namespace Models
    Public Class Contact

        Public Sub New()

        End Sub

        ''' <summary>
        ''' ContactId and Individual are Integer?, so a zero is sent only when it was assigned, not
        ''' when the value was never set.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property ContactId As Integer?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Individual As Integer?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Address As Address

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Division As Division

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Forename As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Title As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Surname As String

    End Class
End Namespace
