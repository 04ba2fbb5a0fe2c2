' Wraps a single OData result and maps the "@odata.context" JSON key to Context.
Imports Newtonsoft.Json

Namespace Models
Public Class ODataResponseValue(Of T)
    <JsonProperty("@odata.context")>
    Public Property Context As String
    Public Property Value As T
End Class
End Namespace
