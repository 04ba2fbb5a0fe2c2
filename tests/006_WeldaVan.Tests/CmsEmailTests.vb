' Checks that Cms.Email hands its message to an SMTP server. The test first asserts that the
' installation setting names localhost, then listens on loopback port 25 and runs ReceiveOneMail
' on a worker task while Send runs on the test thread. The receiver answers each command so the
' client can go on, collects the lines of the DATA section and returns them once QUIT arrives. The
' test then searches that text for the subject and both recipients.
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

''' <summary>
''' Cms.Email sends straight to the SMTP server named by the installation setting smtpserver, on port
''' 25; here a small SMTP receiver on this machine's loopback takes the message.
''' </summary>
Public Class CmsEmailTests

    ''' <summary>Accepts one SMTP session on port 25 and returns its DATA section.</summary>
    Friend Shared Function ReceiveOneMail(listener As TcpListener) As String
        Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream(),
              reader As New IO.StreamReader(stream), writer As New IO.StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim data As New Text.StringBuilder()
            ' An SMTP client waits for the 220 greeting before it sends anything, so the greeting
            ' is written before the first read.
            writer.WriteLine("220 localhost")
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                Dim command As String = line.ToUpperInvariant()
                ' The command is upper-cased so that EHLO, HELO, DATA and QUIT match whatever case
                ' the client uses.
                If command.StartsWith("EHLO") OrElse command.StartsWith("HELO") Then
                    writer.WriteLine("250 localhost")
                ElseIf command = "DATA" Then
                    writer.WriteLine("354 end with .")
                    Do
                        line = reader.ReadLine()
                        ' A line holding only a dot ends the DATA section; every earlier line is
                        ' kept, headers included, which is why the subject header can be found in
                        ' the result.
                        If line = "." Then Exit Do
                        data.AppendLine(line)
                    Loop
                    writer.WriteLine("250 queued")
                ElseIf command = "QUIT" Then
                    writer.WriteLine("221 bye")
                    Exit Do
                Else
                    ' Every other command, such as MAIL FROM or RCPT TO, gets 250, so each
                    ' recipient is accepted without any check.
                    writer.WriteLine("250 ok")
                End If
            Loop
            Return data.ToString()
        End Using
    End Function

    <Fact>
    Public Sub Send_DeliversTheMessageToTheConfiguredServer()
        Assert.Equal("localhost", Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "smtpserver", ""))
        Dim listener As New TcpListener(IPAddress.Loopback, 25)
        listener.Start()
        Try
            ' The receiver runs on a pool task so that the SMTP dialogue and Send can proceed at
            ' the same time; the listener was started first, so Send's connection is queued until
            ' AcceptTcpClient takes it.
            Dim received = Task.Run(Function() ReceiveOneMail(listener))
            Dim mail As New Cms.Email With {
                .ToAddresses = "a@weldavan.example;b@weldavan.example;",
                .CcAddresses = "", .BccAddresses = "", .ReplyTo = "",
                .FromAddress = "shop@weldavan.example", .FromName = "Shop",
                .MessageSubject = "Your basket", .MessageBody = "<p>Hello</p>"}
            mail.Send()

            ' Result waits for the task, which ends after QUIT or when the client closes the
            ' connection.
            Dim text As String = received.Result
            Assert.Contains("Subject: Your basket", text)
            Assert.Contains("a@weldavan.example", text)
            Assert.Contains("b@weldavan.example", text)
        Finally
            listener.Stop()
        End Try
    End Sub
End Class
