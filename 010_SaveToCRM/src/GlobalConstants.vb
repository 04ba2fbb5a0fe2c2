''' <summary>
''' The kinds of Outlook item the add-in tells apart. GetItemType answers Mail for a mail item, and the handlers ask for
''' MailItem: both name the same kind.
''' </summary>
Public Enum OutlookItemType
    Unknown = 0
    Mail = 1
    MailItem = Mail
    Appointment = 2
    Contact = 3
    Document = 4
    Journal = 5
    MeetingItem = 6
    NoteItem = 7
    PostItem = 8
    RemoteItem = 9
    ReportItem = 10
    Task = 11
End Enum

''' <summary>The direction of a mail, in the order of RecordSelect's direction list (saved as position + 1).</summary>
Public Enum EmailDirection
    Incoming = 0
    Outgoing = 1
    Internal = 2
    Unknown = 3
End Enum

Public Class GlobalConstants
    ''' <summary>When the attachments window opens by itself (stored as its number; unset means REMOVED).</summary>
    Public Enum ATTACH_POP_SETTING
        ALWAYS = 0
        REMOVED = 1
        NEVER = 2
    End Enum
End Class
