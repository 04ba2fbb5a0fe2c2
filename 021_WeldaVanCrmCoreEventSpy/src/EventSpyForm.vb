' Shows captured CRM events in a tree view: each event is a bold top-level node whose children are
' property names, with each property value kept in the child's Tag and shown in a text box when
' selected. The tree is filled in two ways: ReloadFromFIle rebuilds it from the persisted log
' text, and the CrmEventAdded handler appends one node per new event read from
' EventSpyHandler.EventMessage. Rebuilding and clearing both hold EventSpyHandler.syncLockObject.
' The checkbox options are stored through EventSpyHandler as "1"/"0" strings and applied as they
' change.
Imports System.IO
Imports WeldaVan.Core.Diagnostics
Imports WeldaVan.UI

Public Class EventSpyForm

    ''' <summary>
    ''' Fixed name, so each "open in browser" overwrites the same temp file.
    ''' </summary>
    Private Const FILE_XMLEVENTPROPERTY As String = "pscrmxmleventproperty.xml"

    ''' <summary>
    ''' WithEvents lets the CrmEventAdded handler below attach through its Handles clause.
    ''' </summary>
    Private WithEvents _eventSpyHandler As New EventSpyHandler

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = Config.ActiveTheme.GetFormIcon()
    End Sub

    Public Sub ReloadFromFIle()

        ' Holding the shared lock keeps the log from being reset or rewritten while the tree is
        ' rebuilt from it.
        SyncLock EventSpyHandler.syncLockObject
            tvEvents.Nodes.Clear()

            ' The log is split into events on CRLF followed by "E|". For example, "header" + CRLF
            ' + "E|Save" + CRLF + "PN|Id" + CRLF + "PV|42" yields "header" and one event chunk
            ' "Save" + CRLF + "PN|Id" + CRLF + "PV|42".
            For Each crmEventLine As String In Split(EventSpyHandler.LoadEventLogFromFile(), vbCrLf & "E|")

                ' The header line is the first chunk and is not an event, so it is skipped.
                If crmEventLine = "Prospect 365 CRM Event Spy V1.0" Then
                    Continue For
                End If

                Dim remainingData() As String
                ' Element 0 is the event name and each later element is one "name, CRLF, PV|value"
                ' pair. In the example this gives "Save" and "Id" + CRLF + "PV|42".
                Dim CrmEventProperty() As String = Split(crmEventLine, vbCrLf & "PN|")

                Dim eventName As String = CrmEventProperty(0)

                Dim eventNode As New TreeNode(eventName)
                eventNode.NodeFont = New Font("Consolas", 8.25, FontStyle.Bold)
                eventNode.ForeColor = Color.DarkBlue

                For i As Integer = 1 To CrmEventProperty.Count - 1
                    ' Splitting on CRLF followed by "PV|" separates the property name (index 0)
                    ' from its value (index 1), so "Id" + CRLF + "PV|42" becomes "Id" and "42".
                    remainingData = Split(CrmEventProperty(i), vbCrLf & "PV|")

                    Dim propertyName As String = remainingData(0)
                    Dim propertyValue As String = remainingData(1)

                    Dim propertyNode As New TreeNode(propertyName)
                    ' The value is kept in Tag rather than shown in the tree; AfterSelect copies
                    ' it to the text box.
                    propertyNode.Tag = propertyValue

                    eventNode.Nodes.Add(propertyNode)

                Next ' Next propertyData 

                tvEvents.Nodes.Add(eventNode)
            Next ' Next eventData 
        End SyncLock


    End Sub

    Private Sub _eventSpyHandler_CrmEventAdded(ByVal sender As Object, ByVal e As CrmEventEventArgs) Handles _eventSpyHandler.CrmEventAdded
        Try
            Dim eventNode As New TreeNode(e.EventID)
            eventNode.NodeFont = New Font("Consolas", 8.25, FontStyle.Bold)
            eventNode.ForeColor = Color.DarkBlue

            ' Property data is read from the handler's current message, not from the event args,
            ' and indices run from 1 to the count inclusive.
            Dim dataCount As Integer = EventSpyHandler.EventMessage.GetDataCount()
            For i As Integer = 1 To dataCount
                Dim propertyName As String = EventSpyHandler.EventMessage.GetDataName(i)
                Dim propertyValue As String = EventSpyHandler.EventMessage.GetDataValueString(propertyName)

                Dim propertyNode As New TreeNode(propertyName)
                propertyNode.Tag = propertyValue


                eventNode.Nodes.Add(propertyNode)


            Next ' Next data 

            tvEvents.Nodes.Add(eventNode)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub EventSpyForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' A setting counts as on only when it is exactly "1". Setting Checked here fires the
            ' CheckedChanged handlers, which save the value back and apply Active and TopMost.
            chkActive.Checked = EventSpyHandler.GetSetting("Active") = "1"
            chkAutoLoad.Checked = EventSpyHandler.GetSetting("AutoLoad") = "1"
            chkOnTop.Checked = EventSpyHandler.GetSetting("OnTop") = "1"
            ReloadFromFIle()

            ' Aligns the other two checkboxes to the Active checkbox's X position and keeps their
            ' Y positions.
            chkAutoLoad.Location = New Point(chkActive.Location.X, chkAutoLoad.Location.Y)
            chkOnTop.Location = New Point(chkActive.Location.X, chkOnTop.Location.Y)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub tvEvents_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvEvents.AfterSelect
        If IsNothing(e.Node()) Then
            Return
        End If
        ' Nodes with children are events, so the event name is shown; leaf nodes are properties,
        ' so the stored value is shown.
        If e.Node.Nodes.Count > 0 Then
            txtPropertyValue.Text = e.Node.Text
        Else
            txtPropertyValue.Text = e.Node.Tag
            ' The browser link is offered only for properties whose name ends in ".xml".
            llOpenInWebBrowser.Visible = e.Node.Text.EndsWith(".xml")
        End If
    End Sub

    Private Sub llOpenInWebBrowser_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llOpenInWebBrowser.LinkClicked
        Try

            ' Expands %TEMP% to the user's temp folder and writes the displayed value there.
            Dim filename As String = Path.Combine(Environment.ExpandEnvironmentVariables("%TEMP%"), FILE_XMLEVENTPROPERTY)
            File.WriteAllText(filename, txtPropertyValue.Text)

            ' Opens the file with whatever program the shell associates with .xml files.
            Process.Start(filename)

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cbRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbRefresh.Click
        Try
            ReloadFromFIle()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cbClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbClear.Click
        Try
            ' Resets the stored log and the tree under one lock, so a reload cannot run between
            ' the two steps and bring the old events back.
            SyncLock EventSpyHandler.syncLockObject
                EventSpyHandler.ResetEventLog()
                tvEvents.Nodes.Clear()
            End SyncLock
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub chkActive_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkActive.CheckedChanged
        Try
            ' IIf returns Object, which is passed as the "1" or "0" setting string.
            EventSpyHandler.SaveSetting("Active", IIf(chkActive.Checked, "1", "0"))
            EventSpyHandler.Active = chkActive.Checked
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub chkAutoLoad_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoLoad.CheckedChanged
        Try
            EventSpyHandler.SaveSetting("AutoLoad", IIf(chkAutoLoad.Checked, "1", "0"))
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub chkOnTop_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOnTop.CheckedChanged
        Try
            EventSpyHandler.SaveSetting("OnTop", IIf(chkOnTop.Checked, "1", "0"))
            ' Applies the on-top choice at once; the saved setting is reapplied on the next load.
            Me.TopMost = chkOnTop.Checked
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cbOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbOptions.Click
        Try
            ' The Using block disposes the options dialog once it closes.
            Using optionsForm As New OptionsForm
                optionsForm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
