Namespace CrmCore.Helper
<ComClass(CrmHelper.ClassId, CrmHelper.InterfaceId, CrmHelper.EventsId)> _
Public Class CrmHelper

    ''' <summary>
    ''' These three GUIDs feed the ComClass attribute above, fixing the class, interface and events
    ''' identities that COM clients bind to.
    ''' </summary>
    Public Const ClassId As String = "39d9cbfa-ad06-44ee-bb77-4276c69e4e54"
    Public Const InterfaceId As String = "35fd90cd-f7d5-4833-ac19-56b9d472b89c"
    Public Const EventsId As String = "53b6231c-da7e-4611-8eba-7753ed8aa14f"


    ''' <summary>
    ''' Stays Nothing until GetQuoteHelper first runs.
    ''' </summary>
    Private _quoteHelper As QuoteHelper

    ''' <summary>
    ''' COM can only create the class through a public parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Created on first call and then reused, so all callers of this instance share one
    ''' QuoteHelper.
    ''' </summary>
    Public Function GetQuoteHelper() As QuoteHelper
        If _quoteHelper Is Nothing Then
            _quoteHelper = New QuoteHelper()
        End If

        Return _quoteHelper
    End Function

    Public Sub ShowNotifyDialog(ByVal dwFullState As Byte())
        Dim dlg As WeldaVan.UI.Messaging.NotifyDialog = New WeldaVan.UI.Messaging.NotifyDialog(App.SharedInstance)
        ' The byte array is passed to the dialog as received, without being read or checked here.
        dlg.ShowDialog(dwFullState)
    End Sub

End Class
End Namespace
