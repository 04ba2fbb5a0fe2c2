' A base user control for wizard pages. The owning WizardForm calls its Friend hooks, and each
' hook raises an event with cancellable arguments and converts the handlers' answer into a result.
' Next and Back return a page name, or "-1" when cancelled. The other hooks return True when the
' wizard may proceed.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Forms
Public Class WizardPage

    Public Event NextClicked(ByVal sender As Object, ByVal e As ChangePageEventArgs)
    Public Event BackClicked(ByVal sender As Object, ByVal e As ChangePageEventArgs)
    Public Event CancelClicked(ByVal sender As Object, ByVal e As CancelEventArgs)
    Public Event FinishClicked(ByVal sender As Object, ByVal e As CancelEventArgs)
    Public Event PageSelected(ByVal sender As Object, ByVal e As CancelEventArgs)

    Protected ReadOnly Property WizardForm() As WizardForm
        Get
            ' CType throws if the parent form is not a WizardForm. It gives Nothing when the page
            ' has no parent form.
            Return CType(Me.ParentForm, WizardForm)
        End Get
    End Property

    Protected Friend Overridable Function OnKillActive() As Boolean
        ' Leaving the page is allowed only when Validate reports success for this control.
        Return Me.validate()
    End Function

    Protected Friend Overridable Function OnSetActive() As Boolean
        Dim e As New System.ComponentModel.CancelEventArgs()
        e.Cancel = False
        RaiseEvent PageSelected(Me, e)
        ' Cancel starts False, so the page is shown unless some PageSelected handler sets Cancel.
        Return Not e.Cancel
    End Function

    Protected Friend Overridable Function OnWizardBack() As String
        ' Handlers may set NextPage to choose the target. Cancelling returns "-1" instead, so
        ' callers must not use "-1" as a page name.
        Dim e As New ChangePageEventArgs("")
        RaiseEvent BackClicked(Me, e)
        If e.Cancel Then
            Return "-1"
        Else
            Return e.NextPage
        End If
    End Function

    Protected Friend Overridable Function OnWizardFinish() As Boolean
        Dim e As New System.ComponentModel.CancelEventArgs()
        RaiseEvent FinishClicked(Me, e)
        ' True lets the wizard finish. Any FinishClicked handler can veto by setting Cancel.
        Return Not e.Cancel
    End Function

    Protected Friend Overridable Function OnWizardCancel() As Boolean
        Dim e As New System.ComponentModel.CancelEventArgs()
        RaiseEvent CancelClicked(Me, e)
        Return Not e.Cancel
    End Function

    Protected Friend Overridable Function OnWizardNext() As String
        ' This follows the same rules as OnWizardBack: the handler's NextPage is returned, or "-1"
        ' on cancel.
        Dim e As New ChangePageEventArgs("")
        RaiseEvent NextClicked(Me, e)
        If e.Cancel Then
            Return "-1"
        Else
            Return e.NextPage
        End If
    End Function

End Class
End Namespace
