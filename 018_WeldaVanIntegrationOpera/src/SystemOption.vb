' Deserialization target mapping a JSON field named "value" onto the Value property.
Imports Newtonsoft.Json

Public Class SystemOption
    <JsonProperty("value")> Property Value As String

End Class
