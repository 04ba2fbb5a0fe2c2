Imports System.Runtime.InteropServices
Imports WeldaVan.UI.ErrorHandler

Namespace CrmCore.Sheets
<ComClass(SheetFactory.ClassId, SheetFactory.InterfaceId, SheetFactory.EventsId)> _
Public Class SheetFactory

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "9d1e9110-9f16-470e-a4c5-e33f4c0a1c69"
    Public Const InterfaceId As String = "1ac6c666-bfe8-42d3-9438-83d737b0ec98"
    Public Const EventsId As String = "e98ab02d-9091-4d1d-ac13-93022f9bb7aa"
#End Region


    ''' <summary>
    ''' Errors are handled centrally and Nothing is returned, so COM callers must check for it.
    ''' </summary>
    Public Function GetInfobase(ByVal probNo As Integer) As Search.ComInfobaseSearch
        Try
            Return New WeldaVan.CrmCore.Search.ComInfobaseSearch
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' A failure while building the control yields Nothing. parentHandle is passed to the control
    ''' unchanged.
    ''' </summary>
    Public Function GetHtmlDetail(ByVal objectType As String, ByVal objectId As String, ByVal parentHandle As Integer) As HtmlDetailControl
        Try
            Return New HtmlDetailControl(objectType, objectId, parentHandle)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
        Return Nothing
    End Function
End Class
End Namespace
