' Holds an optional territory string for JSON, left out of serialized output when null.
Imports Newtonsoft.Json

Namespace Models

    Public Class ZalneTroQuoteXtra


#Region "Properites"
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Territory() As String


#End Region

    End Class

End Namespace
