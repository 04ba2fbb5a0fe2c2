' Wraps a BatchIntegrationItem for display. Once SetIntegrationItem assigns it, the WithEvents
' field wires the item's Starting, Message and Finished events to handlers that re-raise them from
' this control through the overridable On methods. On Load the control runs FormLoadingEvent and
' sends any exception to ExceptionManager. It also keeps an output verbosity setting, Full by
' default, for callers to read and change.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports WeldaVan.UI.ErrorHandler

''' <summary>
''' The base class for integration controls and derived classes
''' </summary>
''' <remarks></remarks>
Public Class IntegrationItemControl

    Public Event Starting As EventHandler(Of CancelEventArgs)
    Public Event Finished As EventHandler
    Public Event Message As EventHandler(Of MessageEventArgs)

    ''' <summary>
    ''' Because of WithEvents, assigning a new item detaches the handlers below from the old one and
    ''' attaches them to the new one.
    ''' </summary>
    Protected WithEvents io_integrationItem As BatchIntegrationItem

    ''' <summary>
    ''' Level of info to show the user
    ''' </summary>
    Private io_outputVerbosity As OutputVerbosity = OutputVerbosity.Full

    ''' <summary>
    ''' Called when the form is loading
    ''' </summary>
    Protected Overridable Function FormLoadingEvent(sender As Object, e As EventArgs) As Long

        ' The Load handler ignores this result; subclasses override the method to do their setup.
        Return 1

    End Function

#Region "Sets and Gets"

    Public Overridable Sub SetIntegrationItem(ao_integrationItem As BatchIntegrationItem)
        io_integrationItem = ao_integrationItem
    End Sub

#End Region

#Region "On Events"

    Protected Overridable Sub OnStarting(e As CancelEventArgs)
        ' The same CancelEventArgs instance is passed on, so a listener that sets Cancel changes
        ' the object the item raised Starting with.
        RaiseEvent Starting(Me, e)
    End Sub

    Protected Overridable Sub OnFinished(e As EventArgs)
        RaiseEvent Finished(Me, e)
    End Sub

    Protected Overridable Sub OnMessage(as_message As String)
        ' Wraps plain text so that both overloads raise the single Message event.
        OnMessage(New MessageEventArgs(as_message))
    End Sub

    Protected Overridable Sub OnMessage(e As MessageEventArgs)
        RaiseEvent Message(Me, e)
    End Sub

#End Region

#Region "Handle Events From LoadBatchDataItems"

    Public Sub SetOutputVerbosity(ao_outputVerbosity As OutputVerbosity)
        io_outputVerbosity = ao_outputVerbosity
    End Sub

    Public Function GetOutputVerbosity() As OutputVerbosity
        Return io_outputVerbosity
    End Function

#End Region

#Region "Handle Events From FormLoad"

    Private Sub io_integrationItem_Finished(sender As Object, e As EventArgs) Handles io_integrationItem.Finished

        OnFinished(e)

    End Sub

    Private Sub io_integrationItem_Message(sender As Object, e As MessageEventArgs) Handles io_integrationItem.Message

        OnMessage(e)

    End Sub

    Private Sub io_integrationItem_Starting(sender As Object, e As CancelEventArgs) Handles io_integrationItem.Starting

        OnStarting(e)

    End Sub

    Private Sub IntegrationItemControl_Load(sender As Object, e As EventArgs) Handles Me.Load

        Try

            FormLoadingEvent(Me, e)

        Catch ex As Exception

            ' Errors from load setup are handled here instead of propagating out of the Load
            ' event.
            ExceptionManager.HandleError(ex)

        End Try

    End Sub

#End Region

End Class
