' Sends one HTML email over SMTP, reading the server host, username and password from the local
' machine registry each time Send runs. Callers set the address, sender, subject and body
' properties first. Send then splits each address list on semicolons and sends the message through
' a plain connection on port 25.
Imports System.Net.Mail

Namespace Cms
    Public Class Email
        Public Property ToAddresses As String
        Public Property BccAddresses As String
        Public Property CcAddresses As String
        Public Property FromAddress As String
        Public Property FromName As String
        Public Property MessageBody As String
        Public Property MessageSubject As String
        Public Property ReplyTo As String

        Public Sub Send()
            ' for a direct connection to the SMTP server
            Dim _smtpserver As String = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "smtpserver", "")
            Dim _username As String = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "username", "")
            Dim _password As String = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "password", "")

            'Validate if registry values not null

            If String.IsNullOrEmpty(_smtpserver) OrElse _username Is Nothing OrElse _password Is Nothing Then
                ' Registry.GetValue returns Nothing when the key is absent and the "" default when
                ' a value is missing. Only the server is tested for emptiness, so an empty
                ' username or password is still accepted.
                Throw New Exception("SMTP details not set up")
            Else
                'Set up email server
                Using oSmtpServer As New SmtpClient()
                oSmtpServer.EnableSsl = False
                oSmtpServer.Host = _smtpserver
                oSmtpServer.Port = 25
                oSmtpServer.UseDefaultCredentials = False
                oSmtpServer.Credentials = New Net.NetworkCredential(_username, _password)
                oSmtpServer.DeliveryMethod = SmtpDeliveryMethod.Network

                'sendemail
                Using oMsg As New MailMessage()
                    For Each val As String In ToAddresses.Split(";"c)
                        If Not val = "" Then oMsg.[To].Add(val)
                    Next

                    For Each val As String In CcAddresses.Split(";"c)
                        If Not val = "" Then oMsg.CC.Add(val)
                    Next

                    For Each val As String In BccAddresses.Split(";"c)
                        If Not val = "" Then oMsg.Bcc.Add(val)
                    Next

                    For Each val As String In ReplyTo.Split(";"c)
                        If Not val = "" Then oMsg.ReplyToList.Add(val)
                    Next

                    oMsg.From = New MailAddress(FromAddress, FromName)
                    oMsg.IsBodyHtml = True
                    oMsg.Body = MessageBody
                    oMsg.Subject = MessageSubject

                    ' The nested Using blocks dispose the message and the client after sending,
                    ' even if Send throws.
                    oSmtpServer.Send(oMsg)
                End Using
                End Using
            End If
        End Sub
    End Class
End Namespace
