' Names a division and holds its Address. Contact embeds it, and the same null-omitting JSON rule
' applies to DivisionId, Name and Address.
Namespace Models
    Public Class Division

        Public Sub New()

        End Sub

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property DivisionId As Integer?

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Name As String

        <Newtonsoft.Json.JsonProperty(NullValueHandling:=Newtonsoft.Json.NullValueHandling.Ignore)>
        Public Property Address As Address

    End Class
End Namespace
