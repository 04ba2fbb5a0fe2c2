Imports Newtonsoft.Json

Namespace Models
'This class represents a ODataResponse from Api.
Public Class ODataResponse(Of T)
    <JsonProperty("@odata.context")>
    Public Property Context As String

    ''' <summary>
    ''' Under OData paging this is absent on the last page, so it is then Nothing.
    ''' </summary>
    <JsonProperty("@odata.nextLink")>
    Public Property NextLink As String

    Public Property Value As T()
End Class

End Namespace
