' Search configuration for quotes. Each override returns a fixed value, and GetNewListObject
' instantiates a fresh XmlApi.QuoteList bound to Me.AppObject. The shared ObjectType field carries
' the "quote" key.
Namespace CRM.Search.Configuration
Public Class QuoteSearch
    Inherits SearchBase

    ''' <summary>
    ''' GetObjectType returns this same field, so the two never differ.
    ''' </summary>
    Public Shared ReadOnly ObjectType As String = "quote"

    Public Sub New()
        MyBase.new(App.sharedInstance)
    End Sub

    Public Overrides Function GetCrmClientSelectName() As String
        Return "w_response_select_quote"
    End Function

    Public Overrides Function GetCrmClientSheetName() As String
        Return "w_sheet_list_quote"
    End Function

    Public Overrides Function GetMainImage() As String
        Return "system:Icons\Objects\Quote\Quote.png"
    End Function

    Public Overrides Function GetNewListObject() As ListObject
        Return New XmlApi.QuoteList(Me.AppObject)
    End Function

    Public Overrides Function GetObjectType() As String
        Return ObjectType
    End Function

    Public Overrides Function GetTitleText() As String
        Return "Quote Search"
    End Function

End Class
End Namespace
