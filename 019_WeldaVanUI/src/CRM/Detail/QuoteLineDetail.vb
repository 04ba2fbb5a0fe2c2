' Sets up the quote line detail on the "quotelne" section with an XmlApi.QuoteLine object. It
' links no parents and assigns no keys, and creating a new line only loads the detail under object
' id "-1".
Namespace CRM.Detail
Public Class QuoteLineDetail
    Inherits BaseDetail

    ''' <summary>
    ''' Initializes the detailobject and its delegates
    ''' </summary>
    Public Sub New()
        MyBase.New("quotelne")
    End Sub

    Protected Overrides Function GetDependantSections() As IEnumerable(Of String)
        Return New String(-1) {}
    End Function

    Protected Overrides Function GetNewDetailObject() As DetailObject
        Return New XmlApi.QuoteLine(AppObject)
    End Function

    Protected Overrides Sub SetParentRecordIds(parentAncestorDataStore As XmlApi.Ancestor)
    End Sub

    Protected Overrides Sub SetPrimaryKeys()
    End Sub

    Public Overrides Sub CreateNew(parentAncestorDataStore As XmlApi.Ancestor)
        ' The ancestor store is ignored; a KeyNotFoundException is dropped silently, and other
        ' errors go to the exception manager.
        Try
            SetObjectId(CStr(-1), False)
            LoadDetail()
        Catch ex1 As KeyNotFoundException
        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

End Class
End Namespace
