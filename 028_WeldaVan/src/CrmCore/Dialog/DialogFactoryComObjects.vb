' Wraps two modal dialogs from the UI library as COM-visible classes. DocTypeSelect shows the
' document type selection dialog and caches the chosen code, description and email flag in its
' fields. A COM caller gets the code back from ShowDocTypeSelect, then reads the other two values
' through the getters, so those getters only reflect a choice after a ShowDocTypeSelect call.
' InfobaseSearch just opens the infobase search dialog with the caller's arguments and returns
' nothing.
Imports WeldaVan.CrmCore.AddressUtilities
Imports WeldaVan.UI
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Namespace CrmCore.Dialog
<ComClass(DocTypeSelect.ClassId, DocTypeSelect.InterfaceId, DocTypeSelect.EventsId), ComVisible(True)> _
Public Class DocTypeSelect

#Region "Com GUIDs Members"
    Public Const ClassId As String = "80c1211d-88c6-4666-a9c9-6181d62d69b9"
    Public Const InterfaceId As String = "e1208abd-3fa6-4048-a2ed-377eb3c75da5"
    Public Const EventsId As String = "70f4ce80-48d7-4e59-9226-e42d4f154b57"
#End Region

    ''' <summary>
    ''' These fields stay Nothing until ShowDocTypeSelect first runs, so GetTypeDesc and GetIsEmail
    ''' return Nothing before then.
    ''' </summary>
    Dim _typedesc As String
    Dim _isemail As String
    Dim _typecode As String

    ''' <summary>
    ''' Shows the dialog
    ''' </summary>
    ''' <returns>Selected document Type code</returns>
    Public Function ShowDocTypeSelect() As String

        Try

            Dim docTypeDialog As New WeldaVan.UI.CRM.General.DocumentTypeSelection

            If docTypeDialog.ShowDialog() = DialogResult.OK Then

                Me._typecode = docTypeDialog.TypeCode
                Me._typedesc = docTypeDialog.TypeDesc
                Me._isemail = docTypeDialog.IsEmail

            Else

                ' On cancel all three values are reset, with the email flag set to "0", so a
                ' reused instance does not report the previous selection.
                Me._typecode = ""
                Me._typedesc = ""
                Me._isemail = "0"

            End If

            Return Me._typecode

        Catch ex As Exception
            ' If the dialog throws, an empty string is returned and the fields keep whatever the
            ' previous call stored.
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Get the Document Type description
    ''' </summary>
    Public Function GetTypeDesc() As String

        Return Me._typedesc

    End Function

    ''' <summary>
    ''' Get the Is Email flag for correct Document Type
    ''' </summary>
    Public Function GetIsEmail() As String

        Return Me._isemail

    End Function

End Class


<ComClass(InfobaseSearch.ClassId, InfobaseSearch.InterfaceId, InfobaseSearch.EventsId), ComVisible(True)> _
Public Class InfobaseSearch

#Region "Com GUIDs Members"
    Public Const ClassId As String = "084f1836-f5f2-4968-a283-859fa3334cf0"
    Public Const InterfaceId As String = "afb50b4b-88cd-4c22-818c-2fec43fb2b10"
    Public Const EventsId As String = "8108d8c1-9731-4b03-b354-455208898a3b"
#End Region

    ''' <summary>
    ''' Shows the Infobase search dialog
    ''' </summary>
    ''' <param name="probNo">Problem number</param>
    ''' <param name="searchText">Search text</param>
    ''' <param name="searchType">Search type</param>
    Public Sub ShowInfobaseSearch(probNo As Integer, searchText As String, searchType As String)

        Dim infobaseSearchForm As New WeldaVan.UI.CRM.General.InfobaseSearchDialog(probNo, searchText, searchType)

        ' ShowDialog blocks until the user closes the form; its result is ignored and nothing is
        ' passed back to the caller.
        infobaseSearchForm.ShowDialog()

    End Sub

End Class
End Namespace
