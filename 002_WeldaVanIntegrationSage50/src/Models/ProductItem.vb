' Holds a single department value, left out of JSON when Nothing.
Imports Newtonsoft.Json

Namespace Models
    Public Class ProductItem
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Department As String
    End Class
End Namespace
