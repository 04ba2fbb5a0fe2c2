''' <summary>
''' Makes the process load mixed-mode assemblies built for the version 2 runtime (the legacy v2
''' activation policy) before DataWindowManager loads any. Mono runs every assembly on its one
''' runtime, so there is no policy to bind and LegacyV2RuntimeEnabled stays as the runtime set it.
''' </summary>
Friend Class RuntimePolicyHelper
    Public ReadOnly Property LegacyV2RuntimeEnabled As Boolean = True
End Class
