' Exposes an InfobaseSearchControl to COM clients through a wrapper that creates the control and
' hands it out. The wrapper also forwards setup calls (initial search, icon, shown trigger) to the
' control. Both the control's close request and its Escape key are routed to one handler that
' closes the control. Most calls catch exceptions and pass them to the shared ExceptionManager.
Imports WeldaVan.UI
Imports WeldaVan.UI.CRM
Imports WeldaVan.UI.CRM.General
Imports System.Runtime.InteropServices


Namespace CrmCore.Search
''' <summary>
''' The GUIDs in ComClass repeat the constants declared below; the two must stay identical.
''' </summary>
<ComClass("4df4e292-6633-4dd7-b407-6f19ab6d6f1e", "7b5734e6-89b1-4020-8ad8-3dc7260cbecf", "08808797-5424-4ab3-aeb2-64c4139b7ff9")> _
<ComVisible(True)> _
Public Class ComInfobaseSearch

#Region "Control Constants"
    Public Const ClassId As String = "4df4e292-6633-4dd7-b407-6f19ab6d6f1e"
    Public Const InterfaceId As String = "7b5734e6-89b1-4020-8ad8-3dc7260cbecf"
    Public Const EventsId As String = "08808797-5424-4ab3-aeb2-64c4139b7ff9"
#End Region

    ''' <summary>
    '''  The searchcontrol instance
    ''' </summary>
    Friend Property SearchControl As InfobaseSearchControl

#Region "Initialize SearchControl instance"
    ''' <summary>
    '''Intialise the infobasesearchInstance
    ''' </summary>
    Public Sub New()
        ' Each wrapper owns exactly one control, created here, and GetSearchControl hands out that
        ' same instance.
        SearchControl = New WeldaVan.UI.CRM.General.InfobaseSearchControl

        ' Both events share one handler, so Escape closes the control the same way a close request
        ' does.
        AddHandler Me.SearchControl.CloseRequested, AddressOf SearchControl_CloseRequested
        AddHandler Me.SearchControl.EscapePressed, AddressOf SearchControl_CloseRequested
    End Sub

    ''' <summary>
    '''Returns the searchcontrol instance
    ''' </summary>
    Public Function GetSearchControl() As InfobaseSearchControl
        Return Me.SearchControl
    End Function

    ''' <summary>
    ''' Only stores the text and type on the control; no search is started here.
    ''' </summary>
    Public Sub SetInitialSearch(type As String, searchText As String)
        SearchControl.SearchText = searchText
        SearchControl.SearchType = type
    End Sub


    ''' <summary>
    '''Set the Infobase forms icon
    ''' </summary>
    Public Sub Initialise()
        Try
            ' Loads the 16-pixel search image from UI resources and casts it to a Bitmap.
            Dim icon = CType(WeldaVan.UI.Resources.ResourceManager.GetImage("system:Icons\General\Search\Search.png", WeldaVan.UI.Resources.ResourceManager.ImageSize.Size16), System.Drawing.Bitmap)
            ' A missing image shows a message box rather than raising an error, and the control
            ' keeps its current icon.
            If icon Is Nothing Then
                MsgBox("Cannot set form icon because resource system:Icons\General\Search\Search.png is not found")
            Else
                SearchControl.Icon = icon
            End If

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    '''For showing the inbasesearch instance
    ''' </summary>
    Public Sub TriggerShown()
        Try
            ' Forwards the shown notification to the control, which does whatever start-up work it
            ' defines for being shown.
            SearchControl.TriggerShown()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Return the infobase search window title
    ''' </summary>
    Public Function GetTitle() As String
        Try
            ' The title is a fixed string, so the Catch branch and its "No Title" fallback are
            ' never reached.
            Return "Infobase Search"
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return "No Title"
        End Try
    End Function


    ''' <summary>
    '''Close the infobasesearch form
    ''' </summary>
    Private Sub SearchControl_CloseRequested(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The sender is the control that raised the event, which is the instance created in
            ' the constructor.
            Dim control As WeldaVan.UI.CRM.General.InfobaseSearchControl = CType(sender, InfobaseSearchControl)
            control.Close()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
End Namespace
