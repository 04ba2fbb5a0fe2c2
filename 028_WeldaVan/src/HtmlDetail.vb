' Adapts an HtmlDetailControl to the CRM detail base class, reading the detail name, object id,
' ancestor keys and property values from that control. Button presses are reduced to an action
' name that TriggerAction routes to the control's frame, raising the begin or end modify
' notifications around edits. Any failure is written to the "detail" log and passed to
' ExceptionManager instead of propagating to the caller.
Imports WeldaVan.UI.CRM.Detail
Imports WeldaVan.UI.ErrorHandler

<System.Runtime.InteropServices.ComVisible(False)> _
Public Class HtmlDetail
    Inherits CrmDetail(Of HtmlDetailControl)
    Private _DataSource As HtmlDetailControl

    Public Overrides ReadOnly Property DataSourceName As String
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public Overrides ReadOnly Property DetailName As String
        Get
            Return DataSource.ObjectType
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectId As String
        Get
            Return DataSource.ObjectId
        End Get
    End Property

    Protected Overrides ReadOnly Property DataSource As HtmlDetailControl
        Get
            Return Me._DataSource
        End Get
    End Property

    Public Sub RequestClose()
        DataSource.Frame.Close()
    End Sub

    Public Sub TriggerAction(actionName As String)
        Try
            ' Frame calls use ?. so a missing frame skips the call, while the OnBeginModify and
            ' OnEndModify notifications still run.
            Select Case actionName
                Case "modify"
                    OnBeginModify()
                    DataSource.Frame?.Modify()
                Case "accept"
                    ' Both accept and reject end the modify state before the frame commits or
                    ' discards.
                    OnEndModify()
                    DataSource.Frame?.Accept()
                Case "reject"
                    OnEndModify()
                    DataSource.Frame?.Reject()
                Case "delete"
                    DataSource.Frame?.Delete()
                Case "refresh"
                    DataSource.Frame?.Refresh()
                Case "changeparent"
                    Throw New NotImplementedException($"Implement action {actionName}")
                Case Else
                    Throw New NotImplementedException($"Implement action {actionName}")
            End Select
        Catch ex As Exception
            AppObject.GetLogger().WriteLine($"Failed to perform action '{actionName}': " & ex.ToString(), "detail")
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Public Overrides Sub PerformAction(buttonName As String)
        Try
            ' Example: an Action of "w:ue_clickaccept" yields "ue_clickaccept", then
            ' "clickaccept", then "accept". An Action without a colon makes index 1 fail, and that
            ' exception is caught below.
            Dim action = Buttons(buttonName).Action.Split(":"c)(1)
            If action.StartsWith("ue_") Then
                action = action.Substring(3)
            End If
            If action.StartsWith("click") Then
                action = action.Substring(5)
            End If
            TriggerAction(action)
        Catch ex As Exception
            AppObject.GetLogger().WriteLine($"Failed to perform action on button '{buttonName}': " & ex.ToString(), "detail")
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Public Sub New(dataSource As HtmlDetailControl)
        Me._DataSource = dataSource
    End Sub

    Friend Sub DataLoaded()
        ' Called once the control's data has loaded, so that ObjectId listeners can read the new
        ' value.
        OnObjectIdChanged()
    End Sub

    Public Overrides Function GetAncestorKeysAsync() As Task(Of Dictionary(Of String, String))
        ' Returns the control's task directly instead of awaiting it.
        Return DataSource.GetAncestorKeys()
    End Function

    Protected Overrides Async Function GetPropertyAsync(dataSource As HtmlDetailControl, name As String) As Task(Of Object)
        Return Await dataSource.GetProperty(name)
    End Function
End Class
