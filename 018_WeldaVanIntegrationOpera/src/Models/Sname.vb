' Holds one record's values as properties that Newtonsoft.Json maps to JSON members of the same
' names, since no attribute renames them. Every property carries NullValueHandling.Ignore, so
' members whose value is null are left out when the object is written.
Imports Newtonsoft.Json

Namespace Models
Public Class Sname
    ''' <summary>
    ''' A string left as Nothing is omitted from written JSON, so an unset string and an absent
    ''' member produce the same output.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_region As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_terrtry As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_custype As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_analsys As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_crlim As Decimal
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_priorty As Decimal
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_stmntac As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_invceac As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_stop As Boolean
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_acknow As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_dwar As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_desp As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_route As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_tprfl As String
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property sn_cprfl As String
    ''' <summary>
    ''' Written as a nested JSON object named AllFields, with one member per key, and left out when
    ''' the dictionary is Nothing.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AllFields As Collections.Generic.Dictionary(Of String, Object)

End Class
End Namespace
