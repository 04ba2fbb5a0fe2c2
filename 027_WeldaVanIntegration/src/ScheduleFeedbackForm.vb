' Shows the messages logged for one run of a schedule, filtered by kind. SetRunID must be called
' before the form loads, because the Load handler uses the stored IDs to retrieve the message rows
' once. It sorts each row into text buffers, one per known type plus a consolidated one. The view
' combo box only swaps which prebuilt buffer the text box shows.
Imports WeldaVan.UI.ErrorHandler

Public Class ScheduleFeedbackForm

#Region " Private Member Variables "

    ''' <summary>
    ''' Both are set only by SetRunID and stay 0 if it is not called before Load, so the retrieval
    ''' would then filter on zero.
    ''' </summary>
    Private il_runId As Long
    Private il_scheduleId As Long

    Private ll_errorCount As Long
    Private ll_messageCount As Long
    Private ll_statusCount As Long
    ''' <summary>
    ''' Each typed builder holds only its own type's blocks, while the consolidated builder gets
    ''' every row, unknown types included, in retrieval order.
    ''' </summary>
    Private io_errorStringBuilder As New System.Text.StringBuilder()
    Private io_messageStringBuilder As New System.Text.StringBuilder()
    Private io_statusStringBuilder As New System.Text.StringBuilder()
    Private io_consolidatedStringBuilder As New System.Text.StringBuilder()

#End Region


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub SetRunID(ByVal al_scheduleId As Long, al_runId As Long)
        il_runId = al_runId
        il_scheduleId = al_scheduleId
    End Sub


    Private Sub ScheduleFeedbackForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Dim ll_totalDW As Long
            Dim ll_countDW As Long
            Dim ls_message As String
            Dim ls_type As String
            Dim ls_header As String
            Dim li_count As Integer

            Using lo_dw As New DataWindow.DataStore("d_list_integration_message")
                ' The IDs are concatenated into the criteria text, so schedule 12 and run 3 give
                ' "scheduleid = 12 and runid = 3".
                lo_dw.AddSelectCriteria("scheduleid = " & il_scheduleId & " and runid = " & il_runId)
                ll_totalDW = lo_dw.Retrieve()

                ' Data store rows are numbered from 1, so the loop runs from 1 to the returned
                ' count, and zero rows leave every buffer empty.
                For ll_countDW = 1 To ll_totalDW
                    'Add messages to appropriate StringBuilders
                    ls_message = lo_dw.GetItem(ll_countDW, "int_message_messagetext")
                    ls_type = lo_dw.GetItem(ll_countDW, "int_message_messagetype")

                    Select Case ls_type
                        Case "E"
                            ' Error text is cut just before a "Solution ID:" marker, so "Bad row
                            ' Solution ID: 7" becomes "Bad row ". No marker, or a marker at
                            ' position 0, leaves the text whole.
                            li_count = ls_message.IndexOf("Solution ID:")
                            If li_count > 0 Then
                                ls_message = ls_message.Substring(0, li_count)
                            End If

                            ls_header = "********** Error **********" & vbNewLine & ls_message & vbNewLine & vbNewLine
                            io_consolidatedStringBuilder.Append(ls_header)
                            io_errorStringBuilder.Append(ls_header)
                            ll_errorCount += 1

                        Case "I"
                            ls_header = "**********Information **********" & vbNewLine & ls_message & vbNewLine & vbNewLine

                            io_consolidatedStringBuilder.Append(ls_header)
                            io_messageStringBuilder.Append(ls_header)
                            ll_messageCount += 1

                        Case "S"
                            ls_header = "********** Status Change **********" & vbNewLine & ls_message & vbNewLine & vbNewLine

                            io_consolidatedStringBuilder.Append(ls_header)
                            io_statusStringBuilder.Append(ls_header)
                            ll_statusCount += 1

                        ' Rows with any other type code appear only in the All view.
                        Case Else
                            ls_header = "********** Unknown Type **********" & vbNewLine & ls_message & vbNewLine & vbNewLine

                            io_consolidatedStringBuilder.Append(ls_header)

                    End Select

                Next

                'Initialize the ComboBox selection to the first item in the list ("All Messages")
                cmbView.SelectedIndex = 0
            End Using


        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub cmbView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbView.SelectedIndexChanged
        Try
            ' Index order matches the combo box items: 0 is all, 1 errors, 2 information and 3
            ' status. Selecting index 0 in Load raises this handler and first fills the text box.
            Select Case cmbView.SelectedIndex
                Case 0  'View All
                    txtMain.Text = io_consolidatedStringBuilder.ToString

                Case 1  'View errors
                    txtMain.Text = io_errorStringBuilder.ToString

                Case 2  'View info
                    txtMain.Text = io_messageStringBuilder.ToString

                Case 3  'View Status Updates
                    txtMain.Text = io_statusStringBuilder.ToString

            End Select

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub cbClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

End Class
