''' <summary>
''' Closes itself when the CRM posts the window message that matches the record type given to
''' initialise.
''' </summary>
Public Class NewRecordPrompt

    Private m_type As String

    ''' <summary>
    ''' Call before showing. Only "contact", "lead", "problem" or "quote" are matched,
    ''' case-sensitively, so any other type leaves only the Close button. A Nothing type throws.
    ''' </summary>
    Public Sub initialise(ByVal type As String)

        m_type = type
        Dim typeText As String = type.ToString.ToLower

        lblAutoClose.Text = "This window should automatically close when a new " & typeText & " record is created."

    End Sub

    Private Sub btnClose_Click(sender As Object, _
    e As EventArgs) Handles btnClose.Click

        Me.Close()

    End Sub

    Private Sub btnCRM_Click(sender As Object, e As EventArgs) Handles btnCRM.Click

        showMIBELOR()

    End Sub

    Private Sub NewRecordPrompt_HandleCreated(sender As Object, e As EventArgs) Handles Me.HandleCreated

        'Save the form handle so that the CRM can send a message
        'when a new record is created.

        Dim handleIntPtr As Integer = CInt(Me.Handle)
        Dim eventName As String = "STCRMNewRecordHandle"
        Dim handleString As String = CStr(handleIntPtr)
        ' The handle is stored as decimal text under one fixed value name, so a second open prompt
        ' overwrites the first.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\WeldaVanCRM\Events", eventName, handleString)

    End Sub
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        MyBase.WndProc(m)

        Select Case m.Msg

            ' Each message number closes the prompt only for its own type; a message meant for
            ' another type is ignored.
            Case 1024

                'New record window listens for CRM messages
                'Close the New Contact Prompt when a new contact is created in the CRM (user already has the window focused)

                If m_type = "contact" Then

                    Me.Close()

                End If

            Case 1025

                If m_type = "lead" Then

                    Me.Close()

                End If

            Case 1026

                If m_type = "problem" Then

                    Me.Close()

                End If

            Case 1027

                If m_type = "quote" Then

                    Me.Close()

                End If

        End Select

    End Sub
    ''' <summary>
    ''' Blanked because the stored handle is invalid once destroyed. A recreated handle is written
    ''' again by HandleCreated.
    ''' </summary>
    Private Sub NewRecordPrompt_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed

        'Reset the handle registry key
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\WeldaVanCRM\Events", "STCRMNewRecordHandle", "")

    End Sub
    Private Sub NewRecordPrompt_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Label1.UseCompatibleTextRendering = False
        Me.lblAutoClose.UseCompatibleTextRendering = False

    End Sub
End Class
