Imports WeldaVan.Database
Imports WeldaVan.Messaging
Imports Xunit

''' <summary>
''' Messages: MessageFactory builds an e-mail or SMS, Send queues one row per recipient in
''' dba.system_messagequeue (keys from getnextprimary) for the message sender service.
''' </summary>
Public Class MessagingTests
    Implements IDisposable

    Private ReadOnly _app As App = XmlApiSession.Initialised()
    Private ReadOnly _manager As ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()
    Private ReadOnly _subject As String = "test " & Guid.NewGuid().ToString("N")

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.system_messagequeue where subject = ? or bodycontent = ?", _subject, _subject)
    End Sub

    Private Shared Function Recipient(type As MessageType, address As String) As RecipientSet
        Dim recipients As RecipientSet = MessageFactory.CreateRecipientSet(type, address)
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

        Using reader = _manager.ExecuteReader("select toaddresses, type, statusflag, priority, itemid from dba.system_messagequeue where subject = ? order by toaddresses", _subject)
            Dim ids As New List(Of Integer)
            For Each address In {"a@weldavan.example", "b@weldavan.example"}
                Assert.True(reader.Read())
                Assert.Equal(address, reader.GetString(0))
                Assert.Equal("email", reader.GetString(1))
                Assert.Equal("P", reader.GetString(2))
                Assert.Equal(CInt(MessagePriority.Bulk), reader.GetInt32(3))
                ids.Add(reader.GetInt32(4))
            Next
            Assert.False(reader.Read())
            Assert.NotEqual(ids(0), ids(1))
        End Using
    End Sub

    <Fact>
    Public Sub Send_RefusesAMessageWithoutRecipientsOrContent()
        Dim sms = MessageFactory.CreateMessage(_app, MessageType.SMS)
        Assert.Equal("At least one recipient must be specified.", Assert.Throws(Of Exception)(Sub() sms.Send()).Message)
        sms.AddRecipient(Recipient(MessageType.SMS, "+44700000000"))
        Assert.Equal("Either a standard document or body content must be specified.", Assert.Throws(Of Exception)(Sub() sms.Send()).Message)

        sms.BodyContent = _subject
        sms.Send()
        Assert.Equal("sms", _manager.ExecuteScalar("select type from dba.system_messagequeue where bodycontent = ?", _subject))
    End Sub
End Class
