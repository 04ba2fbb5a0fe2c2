' Tests that Send writes one pending row to dba.system_messagequeue for each recipient, and that
' it refuses a message that has no recipient or no content. Each MessagingTests instance makes a
' fresh random subject. Dispose deletes rows carrying it in the subject or the body, since the SMS
' test puts it in the body. HostedMessagingTests switches the installation to the hosted scenario
' and checks the whole path end to end. Send asks the local sender server to process the queue.
' The sender mails the row to a TCP listener on loopback port 25 and marks it sent.
Imports WeldaVan.Database
Imports System.Net
Imports System.Net.Sockets
Imports WeldaVan.Configuration
Imports WeldaVan.Messaging
Imports WeldaVan.MessageSenderService
Imports Xunit

''' <summary>
''' Messages: MessageFactory builds an e-mail or SMS, Send queues one row per recipient in
''' dba.system_messagequeue (keys from getnextprimary) for the message sender service.
''' </summary>
Public Class MessagingTests
    Implements IDisposable

    ''' <summary>
    ''' The logged-in shared session; the manager below comes from it and runs all checks and
    ''' clean-up.
    ''' </summary>
    Private ReadOnly _app As App = XmlApiSession.Initialised()
    Private ReadOnly _manager As ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()
    ''' <summary>
    ''' A unique subject per instance keeps these rows apart from other runs' rows and is the only
    ''' key Dispose deletes by.
    ''' </summary>
    Private ReadOnly _subject As String = "test " & Guid.NewGuid().ToString("N")

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.system_messagequeue where subject = ? or bodycontent = ?", _subject, _subject)
    End Sub

    Friend Shared Function Recipient(type As MessageType, address As String) As RecipientSet
        Dim recipients As RecipientSet = MessageFactory.CreateRecipientSet(type, address)
        ' Every recipient the tests build is marked as a contact before it is added to a message.
        recipients.DirectRecipient.ObjectType = "CONTACT"
        Return recipients
    End Function

    <Fact>
    Public Sub Send_QueuesOnePendingRowPerRecipient()
        Dim mail = DirectCast(MessageFactory.CreateMessage(_app, MessageType.Email), EmailMessage)
        mail.FromAddress = "crm@weldavan.example"
        mail.Subject = _subject
        mail.BodyContent = "Hello"
        mail.AddRecipient(Recipient(MessageType.Email, "a@weldavan.example"))
        mail.AddRecipient(Recipient(MessageType.Email, "b@weldavan.example"))
        mail.Send()

        ' Sorting by address makes the rows come back in the order the loop expects, a before b.
        Using reader = _manager.ExecuteReader("select toaddresses, type, statusflag, priority, itemid from dba.system_messagequeue where subject = ? order by toaddresses", _subject)
            Dim ids As New List(Of Integer)
            For Each address In {"a@weldavan.example", "b@weldavan.example"}
                Assert.True(reader.Read())
                Assert.Equal(address, reader.GetString(0))
                Assert.Equal("email", reader.GetString(1))
                ' A new row is queued with status "P" and the Bulk priority.
                Assert.Equal("P", reader.GetString(2))
                Assert.Equal(CInt(MessagePriority.Bulk), reader.GetInt32(3))
                ids.Add(reader.GetInt32(4))
            Next
            Assert.False(reader.Read())
            ' Each recipient row gets its own item id.
            Assert.NotEqual(ids(0), ids(1))
        End Using
    End Sub

    <Fact>
    Public Sub Send_RefusesAMessageWithoutRecipientsOrContent()
        Dim sms = MessageFactory.CreateMessage(_app, MessageType.SMS)
        ' The recipient check comes before the content check, so the first Send fails on
        ' recipients even though the body is empty as well.
        Assert.Equal("At least one recipient must be specified.", Assert.Throws(Of Exception)(Sub() sms.Send()).Message)
        sms.AddRecipient(Recipient(MessageType.SMS, "+44700000000"))
        Assert.Equal("Either a standard document or body content must be specified.", Assert.Throws(Of Exception)(Sub() sms.Send()).Message)

        sms.BodyContent = _subject
        sms.Send()
        ' The SMS row is found by its body, since this message has no subject.
        Assert.Equal("sms", _manager.ExecuteScalar("select type from dba.system_messagequeue where bodycontent = ?", _subject))
    End Sub
End Class

''' <summary>
''' In the hosted cloud scenario Send also asks the queuing manager's message sender
''' (http://queuingmanager.&lt;EnvironmentDomain&gt;/...) to process the queue; here the domain setting
''' points at this machine, where the sender stand-in mails the row to a loopback SMTP receiver.
''' Runs alone: the scenario is a process-wide setting.
''' </summary>
<CollectionDefinition("Runs alone", DisableParallelization:=True)>
Public Class RunsAloneCollection
End Class

''' <summary>
''' Shares the non-parallel collection with DiagnosticsTests, because the scenario and domain
''' settings apply to the whole process.
''' </summary>
<Collection("Runs alone")>
Public Class HostedMessagingTests
    Private Const WELDAVAN_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan"

    Private Shared Sub SetScenario(scenario As String, domain As String)
        ' Each pair is a registry value name and its new value; Nothing removes the value instead
        ' of writing it.
        For Each value In {("InstallationScenario", scenario), ("EnvironmentDomain", domain)}
            If value.Item2 Is Nothing Then
                Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\WeldaVan", True).DeleteValue(value.Item1, False)
            Else
                Microsoft.Win32.Registry.SetValue(WELDAVAN_KEY, value.Item1, value.Item2)
            End If
        Next
        ' InstallationShared reads both once per process; make it read them again.
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
        ' These private shared fields keep the first reading of the settings; resetting them by
        ' name through reflection makes the next use read the registry again, and renaming them
        ' would break this.
        GetType(InstallationShared).GetField("_installationScenario", flags).SetValue(Nothing, InstallationScenario.NotSet)
        GetType(InstallationShared).GetField("_365Domain", flags).SetValue(Nothing, Nothing)
    End Sub

    <Fact>
    Public Sub Send_InTheHostedCloud_PokesTheSenderWhichMailsTheQueuedRow()
        Dim app As App = XmlApiSession.Initialised()
        Dim manager = app.GetConnectionFactory().GetConnectionManager()
        Dim subject As String = "hosted " & Guid.NewGuid().ToString("N")
        ' The listener on loopback port 25 receives the mail the sender sends.
        Dim smtp As New TcpListener(IPAddress.Loopback, 25)
        ' The sender server is reached on the queuing-manager address on port 8736 and works on
        ' the same database as the tests.
        Using sender As New MessageSenderServer("http://queuingmanager.localhost:8736/Services/", ProfileService.ConnectionString)
            sender.Start()
            smtp.Start()
            ' The scenario is switched only once both listeners are running, so the poke that Send
            ' makes has somewhere to go.
            SetScenario("BraberexHostedCloud", "localhost:8736")
            Try
                ' Receiving starts before Send, so the mail cannot arrive before anyone is
                ' listening.
                Dim received = Task.Run(Function() CmsEmailTests.ReceiveOneMail(smtp))
                Dim mail = DirectCast(MessageFactory.CreateMessage(app, MessageType.Email), EmailMessage)
                mail.FromAddress = "crm@weldavan.example"
                mail.Subject = subject
                mail.BodyContent = "Hello"
                mail.AddRecipient(MessagingTests.Recipient(MessageType.Email, "a@weldavan.example"))
                mail.Send()

                ' Thirty seconds allows for the poke, the queue processing and the SMTP exchange;
                ' a timeout fails the test instead of hanging.
                Assert.True(received.Wait(TimeSpan.FromSeconds(30)))
                Assert.Contains("Subject: " & subject, received.Result)
                ' After mailing, the sender changes the row from "P" to "S".
                Assert.Equal("S", manager.ExecuteScalar("select statusflag from dba.system_messagequeue where subject = ?", subject))
            Finally
                ' The settings are put back first, so even a failed assertion leaves later tests
                ' in the default scenario.
                SetScenario(Nothing, Nothing)
                smtp.Stop()
                manager.ExecuteNonQuery("delete from dba.system_messagequeue where subject = ?", subject)
            End Try
        End Using
    End Sub
End Class
