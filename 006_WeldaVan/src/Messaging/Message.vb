' Base for queued outgoing messages. Callers supply recipients, a sender, a body or a standard
' document, and merge data; Send then validates them and turns each RecipientSet into one
' MessageData through the overridable SetMessageData. For contact, lead or problem recipients it
' can also save a pending document record. All messages go in one batch through an
' n_internal_messagequeue obtained from the base class, and the single merge-data list is
' serialised into every MessageData.
Imports WeldaVan.XmlApi.Common
Imports WeldaVan.XmlApi
Imports WeldaVan.XmlApi.Internal
Imports WeldaVan.Cms

Namespace Messaging

    Public MustInherit Class Message
        Inherits BaseObject
        ' Every message must have at least one recipient set

        Private ReadOnly _recipients As New List(Of RecipientSet)()
        ''' <summary>
        ''' One list shared by all recipients, serialised afresh into each recipient's MessageData
        ''' at send time.
        ''' </summary>
        Private ReadOnly _mergeData As New List(Of MergeData)()
        ''' <summary>
        ''' Defaults to Email; subclasses change it through the protected setter.
        ''' </summary>
        Private _messageType As MessageType = MessageType.Email


        Protected Sub New()
            Me.New(App.SharedInstance)
        End Sub
        Protected Sub New(appObject As App)
            MyBase.New(If(appObject, App.SharedInstance))
        End Sub

        Public FromAddress As String

        Public Property StandardDocument As String

        Public Property BodyContent As String

        ''' <summary>
        ''' Has effect only when the direct recipient has an ObjectId and is a contact, lead or
        ''' problem.
        ''' </summary>
        Public Property CreateDocument As Boolean = False

        ''' <summary>
        ''' Returns the live list, so callers add merge fields to it directly.
        ''' </summary>
        Public ReadOnly Property MergeData As List(Of MergeData)
            Get
                Return _mergeData
            End Get
        End Property

        Public Property MessageType() As MessageType
            Get
                Return _messageType
            End Get
            Protected Set(ByVal value As MessageType)
                _messageType = value
            End Set
        End Property

        ''' <summary>
        ''' The live list; Send builds one queued message per entry in list order.
        ''' </summary>
        Public ReadOnly Property Recipients As List(Of RecipientSet)
            Get
                Return _recipients
            End Get
        End Property


        ' The internal object to be used for messaging
        Protected Overrides Function GetNewInternalObject() As Object
            ' Send wraps this in Using, so each send works with a new queue object that is
            ' disposed afterwards.
            Return New n_internal_messagequeue(AppObject)
        End Function


        Public Overridable Sub AddRecipients(recipients As IEnumerable(Of RecipientSet))
            _recipients.AddRange(recipients)
        End Sub

        Public Overridable Sub AddRecipient(recipient As RecipientSet)
            _recipients.Add(recipient)
        End Sub

        Public Overridable Sub ClearRecipients()
            _recipients.Clear()
        End Sub

        Public Overridable Sub Send()
            ' Validating first means nothing is queued and no document is created when the input
            ' is incomplete.
            ValidateBeforeSend()

            Using msgQueue As n_internal_messagequeue = GetInternalObject()
                ' Documents are saved while this projection runs, before SubmitMessages, so an
                ' exception part way through leaves the saved documents but submits nothing.
                msgQueue.Messages.AddRange(Recipients.[Select](Function(r) CreateRecipientMessage(r)))
                msgQueue.SubmitMessages()
            End Using
        End Sub

        Protected Overridable Sub ValidateBeforeSend()
            ' Checks run in this order: recipients, then the sender (for email without a standard
            ' document only), then content. An SMS with only a body passes; an email with a body
            ' but no FromAddress fails.
            If Recipients.Count = 0 Then
                Throw New Exception("At least one recipient must be specified.")
            ElseIf String.IsNullOrEmpty(StandardDocument) AndAlso MessageType = MessageType.Email AndAlso String.IsNullOrEmpty(FromAddress) Then
                Throw New Exception("FromAddress cannot be null or empty.")
            ElseIf String.IsNullOrEmpty(StandardDocument) AndAlso String.IsNullOrEmpty(BodyContent) Then
                Throw New Exception("Either a standard document or body content must be specified.")
            End If
        End Sub
        Protected Overridable Function CreateDocumentObject(recipient As RecipientSet, message As MessageData) As Document
            Dim doc As New Document(AppObject)

            doc.NewRecord()
            ' The object type is compared case-insensitively and picks which foreign key column
            ' links the document.
            Select Case recipient.DirectRecipient.ObjectType.ToUpperInvariant()
                Case "CONTACT"
                    doc.SetItem(1, "document_contno", recipient.DirectRecipient.ObjectId)
                Case "LEAD"
                    doc.SetItem(1, "document_leadno", recipient.DirectRecipient.ObjectId)
                Case "PROBLEM"
                    doc.SetItem(1, "document_probno", recipient.DirectRecipient.ObjectId)
            End Select

            doc.SetItem(1, "document_description", "Pending Message: " & message.Subject)
            doc.SetItem(1, "document_storagetype", "21")

            ' An empty or Nothing StdDocument both equal vbNullString in Visual Basic, so either
            ' one gives the type code "EXTERN".
            doc.SetItem(1, "document_doctypecd", If(message.StdDocument = vbNullString, "EXTERN", message.StdDocument))

            ' Saved before returning so the caller can read the generated document number.
            doc.Save(True)

            Return doc
        End Function

        Protected Overridable Function ShouldCreateDocument(recipient As RecipientSet, message As MessageData) As Boolean
            Dim upperObjectType As String = recipient.DirectRecipient.ObjectType.ToUpperInvariant()
            ' All three conditions must hold: the CreateDocument flag, an ObjectId, and one of the
            ' three object types.
            Return CreateDocument AndAlso Not String.IsNullOrEmpty(recipient.DirectRecipient.ObjectId) AndAlso (upperObjectType = "CONTACT" OrElse upperObjectType = "LEAD" OrElse upperObjectType = "PROBLEM")
        End Function

        Protected Function CreateRecipientMessage(recipient As RecipientSet) As MessageData
            Dim msgData = New MessageData()

            ' Filled first because the document description uses the subject from the message
            ' data.
            SetMessageData(recipient, msgData)

            ' Create a draft document if we need to
            If ShouldCreateDocument(recipient, msgData) Then
                Using doc As Document = CreateDocumentObject(recipient, msgData)
                    ' The generated document number is stored on the message, and the document
                    ' object is disposed once it has been read.
                    msgData.DocumentId = CInt(doc.GetItem(1, "document_documentno"))
                End Using
            End If

            Return msgData
        End Function

        Protected Overridable Sub SetMessageData(recipient As RecipientSet, messageData As MessageData)
            messageData.Type = MessageType
            messageData.BodyContent = BodyContent
            messageData.FromAddress = FromAddress
            ' Merge fields resolve against the direct recipient's object, while ToAddresses takes
            ' its RecipientId, an email address or a phone number.
            messageData.MergeFieldObjId = recipient.DirectRecipient.ObjectId
            messageData.MergeFieldsObjType = recipient.DirectRecipient.ObjectType
            messageData.StdDocument = StandardDocument
            messageData.ToAddresses = recipient.DirectRecipient.RecipientId
            ' Serialised once per recipient, capturing the merge data as it stands when Send runs.
            messageData.MergeData = WeldaVan.Cms.Serializer.SerializeObject(Of List(Of MergeData))(MergeData)
        End Sub

    End Class

End Namespace
