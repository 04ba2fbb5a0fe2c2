'
' PhoneNumber helper class
'
<System.Runtime.InteropServices.ProgId("PhoneNumber_NET.PhoneNumber")> _
Public Class PhoneNumber
	''' <summary>
	''' Only "contact" and "division" select a database lookup in toString_Renamed and getNumber,
	''' and the comparison ignores letter case through LCase, so "Contact" and "CONTACT" behave the
	''' same.
	''' </summary>
	Private ms_objectType As String
	''' <summary>
	''' An empty value means the number is not linked to any record. toString_Renamed passes it
	''' through Val, while getNumber passes it through CInt.
	''' </summary>
	Private ms_objectID As String
	''' <summary>
	''' An empty value means the primary contact number or a division switchboard. A non-empty value
	''' picks the Add-Phone row with that description for a contact.
	''' </summary>
	Private ms_addphoneDesc As String
	''' <summary>
	''' Used as the result whenever ObjectID is empty.
	''' </summary>
	Private ms_number As String
    ''' <summary>
    ''' The kind of the most recent call, turned into display text by getRecentNumberTypeString.
    ''' </summary>
    Public Enum NumberType As Integer
        ntOutgoing = 0
        ntIncoming = 1
        ntMissed = 2
    End Enum
    ''' <summary>
    ''' Neither this field nor the date below is copied by copyToNewNumber or compared by isEqual.
    ''' </summary>
    Private mnt_recentNumberType As NumberType
    Private md_dateAndTime As DateTime

	''' <summary>
	''' Empty strings make the Len checks treat a new object as an unlinked, unknown number. The
	''' enum field starts at 0, which is ntOutgoing.
	''' </summary>
	Public Sub New()
		ms_objectType = ""
		ms_objectID = ""
		ms_addphoneDesc = ""
		ms_number = ""
	End Sub

	'
	' Copies the values of the current Contact to a new number object
	'
	Public Sub copyToNewNumber(ByRef ao_newNumber As PhoneNumber)
		' The caller's object is filled in place and must not be Nothing. Only the four identity
		' fields are copied, so the copy counts as equal under isEqual.
		ao_newNumber.ObjectID = ObjectID
		ao_newNumber.ObjectType = ObjectType
		ao_newNumber.AddPhoneDesc = AddPhoneDesc
		ao_newNumber.Number = Number
    End Sub

    '
    ' Determines if the given contact is equal to the current contact
    '
    Public Function isEqual(ByRef ao_number As PhoneNumber) As Boolean
        ' A Nothing argument gives False instead of raising an error.
        If ao_number Is Nothing Then
            isEqual = False
        ElseIf ms_objectID <> ao_number.ObjectID Or _
                ms_objectType <> ao_number.ObjectType Or _
                ms_addphoneDesc <> ao_number.AddPhoneDesc Then
            ' Or evaluates all three comparisons, and a mismatch in any of them makes the numbers
            ' unequal.
            isEqual = False
        ElseIf ms_number <> ao_number.Number Then
            isEqual = False
        Else
            ' The call type and date are ignored, so a missed call and an incoming call from the
            ' same contact count as equal.
            isEqual = True
        End If
    End Function

    '
    ' Returns the display name for this phone number
    '
    Public Function toString_Renamed() As String
        Dim lo_syntax As New WeldaVan.XmlApi.SqlSyntaxList
        Dim ls_displayName As String = ""

        ' An unlinked number shows the raw digits, or "<Unknown>" when there are none.
        If Len(ms_objectID) = 0 Then
            ' not linked to an object, return the phone number
            If Len(ms_number) > 0 Then
                ' phone number available, return it
                toString_Renamed = ms_number
            Else
                ' it's an unknown number
                toString_Renamed = "<Unknown>"
            End If
        Else
            ' linked to an object

            ' Know that if the phone number does not have an assoc. Add-Phone description then it is a primary telephone number or a switchboard primary number
            Select Case LCase(ms_objectType)
                Case "contact"
                    If Len(ms_addphoneDesc) = 0 Then
                        ' Val keeps only the leading numeric part of the ID, so "12abc" queries
                        ' contact 12 and "abc" queries contact 0. Only row 1 of the result is
                        ' read.
                        lo_syntax.GenerateFromSyntax("SELECT dba.division.divname, dba.contact.title, dba.contact.forename,  dba.contact.surname, dba.contact.primephone FROM dba.division, dba.contact WHERE dba.division.divno = dba.contact.divno AND dba.contact.contno = " + CStr(Val(ms_objectID)))
                        lo_syntax.Retrieve()
                        ' The name is built as "Division - Surname, Forename", so Sales, Smith and
                        ' Jo give "Sales - Smith, Jo". An empty division drops the prefix and an
                        ' empty forename drops the comma.
                        If Len(lo_syntax.GetItem(1, "division_divname")) > 0 Then ls_displayName = lo_syntax.GetItem(1, "division_divname") + " - "
                        ls_displayName = ls_displayName + lo_syntax.GetItem(1, "contact_surname")
                        If Len(lo_syntax.GetItem(1, "contact_forename")) > 0 Then ls_displayName = ls_displayName + ", " + lo_syntax.GetItem(1, "contact_forename")

                        toString_Renamed = ls_displayName
                    Else
                        ' The Add-Phone row is matched on both the contact number and the
                        ' description, and EscapeSQLChars doubles any quote in the description
                        ' before it goes into the query.
                        lo_syntax.GenerateFromSyntax("SELECT  dba.division.divname, dba.contact.title, dba.contact.forename,  dba.contact.surname, dba.AddPhone.phonedesc, dba.AddPhone.phone FROM dba.contact, dba.AddPhone, dba.division WHERE dba.contact.divno = dba.division.divno AND dba.contact.contno = dba.AddPhone.contno AND dba.contact.contno = " + CStr(Val(ms_objectID)) + " AND dba.AddPhone.phonedesc = '" + EscapeSQLChars(ms_addphoneDesc) + "'")
                        lo_syntax.Retrieve()
                        If Len(lo_syntax.GetItem(1, "division_divname")) > 0 Then ls_displayName = lo_syntax.GetItem(1, "division_divname") + " - "
                        ls_displayName = ls_displayName + lo_syntax.GetItem(1, "contact_surname")
                        If Len(lo_syntax.GetItem(1, "contact_forename")) > 0 Then ls_displayName = ls_displayName + ", " + lo_syntax.GetItem(1, "contact_forename")
                        ' The description is appended in brackets, for example "Sales - Smith, Jo
                        ' (Mobile)".
                        ls_displayName = ls_displayName + " (" + lo_syntax.GetItem(1, "addphone_phonedesc") + ")"

                        toString_Renamed = ls_displayName
                    End If
                Case "division"
                    lo_syntax.GenerateFromSyntax("SELECT dba.division.divname, dba.division.phone FROM dba.division WHERE dba.division.divno = " + CStr(Val(ms_objectID)))
                    lo_syntax.Retrieve()

                    ' A division named Acme displays as "Acme - Switchboard".
                    toString_Renamed = lo_syntax.GetItem(1, "division_divname") + " - Switchboard"
            End Select

        End If
    End Function

    '
    ' Returns a string indicating the type of the most recent call, i.e. Outgoing, Incoming or Missed
    '
    Public Function getRecentNumberTypeString() As String
        Select Case mnt_recentNumberType
            Case NumberType.ntOutgoing
                getRecentNumberTypeString = "Outgoing"
            Case NumberType.ntIncoming
                getRecentNumberTypeString = "Incoming"
            Case NumberType.ntMissed
                getRecentNumberTypeString = "Missed"
            ' NumberType is an Integer enum, so a value such as 5 cast into it lands here.
            Case Else
                getRecentNumberTypeString = "Unknown Type"
        End Select
    End Function

	'
	' Returns the number to dial for the current number object.
	'
	Public Function getNumber() As String
		Dim llo_contact As New WeldaVan.XmlApi.Contact
		Dim llo_addPhone As New WeldaVan.XmlApi.AddPhone
		Dim llo_division As New WeldaVan.XmlApi.Division

		' An unlinked number returns the stored digits unchanged, which may be empty.
		If Len(ms_objectID) = 0 Then
			' there is no object ID, just return the number
			getNumber = ms_number
		Else
			Select Case LCase(ms_objectType)
				Case "contact"
					If Len(ms_addphoneDesc) = 0 Then
						' primphone default
						llo_contact.Load(CInt(ms_objectID))
						getNumber = llo_contact.GetItem(1, "contact_primephone")
					Else
                        MsgBox("This method of using Add-Phone is not currently available.")
					End If
				Case "division"
					llo_division.Load(CInt(ms_objectID))
					' A division returns its switchboard phone field from row 1.
					getNumber = llo_division.GetItem(1, "division_phone")
			End Select
		End If
	End Function

	Public Property Number() As String
		Get
			Return ms_number
		End Get
		Set(ByVal Value As String)
			ms_number = Value
		End Set
	End Property

	Public Property ObjectID() As String
		Get
			Return ms_objectID
		End Get
		Set(ByVal Value As String)
			ms_objectID = Value
		End Set
	End Property

	Public Property ObjectType() As String
		Get
			Return ms_objectType
		End Get
		Set(ByVal Value As String)
			ms_objectType = Value
		End Set
	End Property

	Public Property AddPhoneDesc() As String
		Get
			Return ms_addphoneDesc
		End Get
		Set(ByVal Value As String)
			ms_addphoneDesc = Value
		End Set
	End Property

    Public Property RecentNumberType() As NumberType
        Get
            Return mnt_recentNumberType
        End Get
        Set(ByVal Value As NumberType)
            mnt_recentNumberType = Value
        End Set
    End Property

    ''' <summary>
    ''' MissedCallHelper prints this value as the time of the last missed call.
    ''' </summary>
    Public Property DateAndTime_Renamed() As DateTime
        Get
            Return md_dateAndTime
        End Get
        Set(ByVal Value As DateTime)
            md_dateAndTime = Value
        End Set
    End Property
End Class
