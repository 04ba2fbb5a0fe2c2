' JSON model of a product item; a property left null is left out of the serialized output rather
' than written as null.
Imports Newtonsoft.Json

Namespace Models

    Public Class ProductItem
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property ProductItemId As String
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Type As String
    End Class

End Namespace
