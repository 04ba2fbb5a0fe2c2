' Recipient kind, message channel and send priority, each with fixed numbers.
Namespace Messaging
Public Enum RecipientType
	Direct = 0
	Cc = 1
	Bcc = 2
End Enum

Public Enum MessageType
	Email = 0
	SMS = 1
	Fax = 2
End Enum

Public Enum MessagePriority
	Immediate = 1
	Bulk = 2
End Enum
End Namespace
