' Search configuration for the sales ledger, keyed "sledger". The window names carry the
' "_offline" suffix, GetNewListObject builds a fresh XmlApi.SalesLedgerList for Me.AppObject each
' call, and ShowOperatingCompany is overridden to return True.
Namespace CRM.Search.Configuration
Public Class SalesLedgerSearch
    Inherits SearchBase

    Public Shared ReadOnly ObjectType As String = "sledger"

    Public Sub New()
        MyBase.new(App.sharedInstance)
    End Sub

    Public Overrides Function GetCrmClientSelectName() As String
        Return "w_response_select_sledger_offline"
    End Function

    Public Overrides Function GetCrmClientSheetName() As String
        Return "w_sheet_list_sledger_offline"
    End Function

    Public Overrides Function GetMainImage() As String
        Return "system:Icons\Objects\Sledger\Sledger.png"
    End Function

    Public Overrides Function GetNewListObject() As ListObject
        Return New XmlApi.SalesLedgerList(Me.AppObject)
    End Function

    Public Overrides Function GetObjectType() As String
        Return ObjectType
    End Function

    Public Overrides Function GetTitleText() As String
        Return "Sales Ledger Search"
    End Function

    ''' <summary>
    ''' Returns True; searches that do not override this member keep SearchBase's answer.
    ''' </summary>
    Public Overrides Function ShowOperatingCompany() As Boolean
        Return True
    End Function

End Class
End Namespace
