Imports WeldaVan.DataWindow
Imports System.Net.Mail
Imports WeldaVan.Messaging

Namespace Messaging
''' <summary>
''' Static helpers that check contacts' recipients for a message type; the private constructor stops
''' instances being created.
''' </summary>
Friend NotInheritable Class ValidateUtils

#Region "Private Sub New Method - Avaoids an initalization instance, standard class"

    Private Sub New()

    End Sub

#End Region


#Region "Private Function GetContactList Method - Retrieves a datastore and returns"

    ''' <summary>Retrieves a datastore and returns it to the call caller.</summary>
    ''' <param name="appObject">The current application instance.</param>
    ''' <param name="contactNumbers">The list of contact_contno to load.</param>
    ''' <param name="messageType">The type of notification that is being checked.</param>
    ''' <returns>A datastore containing the the required information, a minimum of contact_comno and recipient.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetContactList(appObject As App,
                                         contactNumbers As IEnumerable(Of Integer),
                                         messageType As MessageType) As DataStore


        Dim ContactList = New DataStore(appObject)
        ContactList.Create(My.Resources.DataWindow_ContactList)

        ' Arguments are passed by position: the message type as its integer value, then the
        ' contact numbers as an array.
        ContactList.SetRetrievalArgs({CInt(messageType), contactNumbers.ToArray()})
        ContactList.Retrieve()

        Return ContactList

    End Function

#End Region

#Region "Public Function GetValidateMethod Method - Retrieves the required method for a validate method"

    ''' <summary>Retrieves the specified method for a given MessageType.</summary>
    ''' <returns>A method callback.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetValidateMethod(messageType As MessageType) As System.Func(Of String, Boolean)

        ' Any other MessageType falls through to the email check below.
        Select Case messageType
            Case MessageType.Email
                Return AddressOf ValidateEmail
            Case MessageType.SMS
                Return AddressOf ValidatePhone
        End Select

        ' Just in case no type is passsed in, we should not get here
        Return AddressOf ValidateEmail

    End Function

    Private Shared Function ValidateEmail(input As String) As Boolean

        Try

            Dim address = New MailAddress(input)
            Return True

        Catch
            ' if there is an exception this is because the value is invalid
            Return False
        End Try

    End Function

    ''' <summary>
    ''' No format check is made, so any text that is not blank counts as a phone number.
    ''' </summary>
    Private Shared Function ValidatePhone(input As String) As Boolean
        ' Check for whitespace, if any value is present the number is valid
        Return Not String.IsNullOrWhiteSpace(input)

    End Function
#End Region

#Region "Public Function GetInvalidContacts - Tests contacts for validity"
    ''' <summary>
    ''' Only contacts returned by the retrieval are tested; a requested number with no row is in
    ''' neither the valid nor the invalid result.
    ''' </summary>
    Public Shared Function GetInvalidContacts(appObject As App, contactNumbers As List(Of Integer), messageType As MessageType) As List(Of Integer)


        Dim IsValidContact = GetValidateMethod(messageType)
        Dim InvalidContacts = New List(Of Integer)

        Using contactList = GetContactList(appObject, contactNumbers, messageType)

            ' Rows run from 1 to RowCount; with no rows the result is an empty list.
            For i = 1 To contactList.RowCount

                If Not IsValidContact(contactList.GetItem(i, "recipient")) Then
                    ' The decimal id is converted implicitly to Integer to fit the list.
                    InvalidContacts.Add(contactList.GetItemDecimal(i, "contact_contno"))
                End If

            Next

        End Using

        Return InvalidContacts

    End Function
#End Region

#Region "Public Function GetDeniedContacts Method - Returns a list of all contacts that have a refusal flag set"

    ''' <summary>
    ''' A contact is denied only when sendflag reads exactly "1"; any other value, including empty,
    ''' is not listed.
    ''' </summary>
    Public Shared Function GetDeniedContacts(appObject As App, contactNumbers As List(Of Integer), messageType As MessageType) As List(Of Integer)

        Dim DeniedContacts = New List(Of Integer)

        Using contactList = GetContactList(appObject, contactNumbers, messageType)

            For i = 1 To contactList.RowCount
                ' compare as string or the conversion cost goes a little openly through the roof
                If contactList.GetItem(i, "sendflag") = "1" Then
                    DeniedContacts.Add(contactList.GetItemDecimal(i, "contact_contno"))
                End If
            Next

        End Using

        Return DeniedContacts

    End Function

#End Region


End Class
End Namespace
