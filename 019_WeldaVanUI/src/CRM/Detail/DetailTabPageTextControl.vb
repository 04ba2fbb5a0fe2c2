' Text page that sets txtMain's read-only state on initialisation and fills it from its
' TextDetailTabItem on load.
Namespace CRM.Detail
Public Class DetailTabPageTextControl
    Inherits DetailTabPageControl

    Public Overloads Function GetDetailObject() As TextDetailTabItem

        Return CType(MyBase.GetDetailObject, TextDetailTabItem)

    End Function
    Public Overrides Function InitialiseTab() As Long

        txtMain.ReadOnly = GetDetailObject.IsReadOnly
        Return MyBase.InitialiseTab
    End Function

    ''' <summary>
    ''' Does not record ab_delayRefresh, so even a delayed call fills the text once the page is
    ''' initialised.
    ''' </summary>
    Public Overrides Function LoadTab(e As System.ComponentModel.CancelEventArgs, ab_delayRefresh As Boolean) As Long

        If HasLoaded And Not RequiresRefresh Then
            txtMain.Text = GetDetailObject.GetTextContent()
        End If

        Return 1
    End Function
End Class
End Namespace
