Imports System.Runtime.Serialization

Namespace ProfilesSR
    ''' <summary>
    ''' Reply of GetProfileStunnelData under the name the generated client gives it: 029's contract (the linked
    ''' Profiles/ProfileStunnelData.vb), one contract read the same way.
    ''' </summary>
    <Serializable, DataContract(Name:="ProfileStunnelData", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexManagementService")>
    Public Class ProfileStunnelData
        Inherits Global.Integration.Profiles.ProfileStunnelData
    End Class
End Namespace
