' Holds the raw parts of one address and turns them into printable lines using templates. The
' templates are read as system options for the address's operating company. They use tokens [A1]
' to [A5], [CN], [DN], [LN] and [LD], which are replaced by field values. [#NL] splits the text
' into lines, [#XOR] picks the first non-blank alternative and [CAL] appends the remaining address
' lines. Callers fill the public fields first; both line-based getters then delegate to
' GetFormattedLinesByOption.
Imports WeldaVan

<ComClass(CrmAddress.ClassId, CrmAddress.InterfaceId, CrmAddress.EventsId)> _
Public Class CrmAddress
    Inherits BaseObject

#Region "COM GUIDs"
    ''' <summary>
    ''' These fixed GUIDs identify the COM class, its interface and its events to COM clients, so
    ''' changing them breaks existing registrations.
    ''' </summary>
    Public Const ClassId As String = "0d8df14d-64fd-4740-841a-54817e9502c6"
    Public Const InterfaceId As String = "b60152c6-dd2d-4f7a-b169-e7c30622696a"
    Public Const EventsId As String = "ec9a29b7-31ef-4714-bd7e-f5e0fd60670c"
#End Region

    ''' <summary>
    ''' The fields are filled by CrmAddressHelper or the caller. OperatingCompany is the key passed
    ''' to every system option lookup below.
    ''' </summary>
    Public OperatingCompany As String
    Public DivisionName As String
    Public ContactName As String
    Public LocationName As String
    Public LocationDescription As String
    Public AddressLine1 As String
    Public AddressLine2 As String
    Public AddressLine3 As String
    Public AddressLine4 As String
    Public AddressLine5 As String
    Public Country As String
    Public Postcode As String

    Public Sub New()
        ' Each instance creates its own App for the base class, and the formatting methods reach
        ' system options through AppObject.
        MyBase.New(New App())
    End Sub


    Public Function GetFormattedLines() As String()

        Try
            ' Formats with the operating company's "Deliver to" template. Any failure, including
            ' in the option lookup, is reported through the exception manager and yields an empty
            ' array instead of throwing.
            Return GetFormattedLinesByOption(AppObject.GetPsSystem().GetSystemOption("Deliver to", OperatingCompany))

        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return New String() {}

        End Try

    End Function


    Public Function GetFormattedDeliveryNotes() As String()

        Try
            ' Same formatting as GetFormattedLines, but driven by the "Delivery Notes" template.
            Return GetFormattedLinesByOption(AppObject.GetPsSystem().GetSystemOption("Delivery Notes", OperatingCompany))

        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return New String() {}

        End Try

    End Function

    ''' <summary>
    ''' Has no error handling, so a failed option lookup reaches the caller. Only name tokens are
    ''' replaced, and [#NL] is not split.
    ''' </summary>
    Public Function GetFormattedDeliveryName() As String

        Dim as_option As String

        as_option = AppObject.GetPsSystem().GetSystemOption("post delivery name", OperatingCompany)

        Dim psDelCaption As String

        psDelCaption = as_option

        psDelCaption = Trim(Replace(psDelCaption, "[CN]", ContactName))
        psDelCaption = Trim(Replace(psDelCaption, "[DN]", DivisionName))
        psDelCaption = Trim(Replace(psDelCaption, "[LN]", LocationName))
        psDelCaption = Trim(Replace(psDelCaption, "[LD]", LocationDescription))


        Dim s_array() As String

        ' For example, "[DN][#XOR][CN]" with an empty division name becomes "[#XOR]" followed by
        ' the contact name, so the contact name is chosen. If every piece is blank the result is
        ' an empty string.
        s_array = Split(psDelCaption, "[#XOR]")
        psDelCaption = ""

        Dim i As Integer

        For i = LBound(s_array) To UBound(s_array)
            If Trim(s_array(i)) <> "" Then
                psDelCaption = Trim(s_array(i))
                Exit For
            End If
        Next

        GetFormattedDeliveryName = psDelCaption

    End Function

    Public Function GetFormattedLinesByOption(ByVal as_option As String) As String()

        Try
            Dim ls_delivery As String

            ls_delivery = as_option

            Dim s_Address As New List(Of String)

            ' Each replacement is trimmed, so an empty value at either end of the template leaves
            ' no stray spaces.
            ls_delivery = Trim(Replace(ls_delivery, "[A1]", AddressLine1))
            ls_delivery = Trim(Replace(ls_delivery, "[A2]", AddressLine2))
            ls_delivery = Trim(Replace(ls_delivery, "[A3]", AddressLine3))
            ls_delivery = Trim(Replace(ls_delivery, "[A4]", AddressLine4))
            ls_delivery = Trim(Replace(ls_delivery, "[A5]", AddressLine5))

            ls_delivery = Trim(Replace(ls_delivery, "[CN]", ContactName))
            ls_delivery = Trim(Replace(ls_delivery, "[DN]", DivisionName))
            ls_delivery = Trim(Replace(ls_delivery, "[LN]", LocationName))
            ls_delivery = Trim(Replace(ls_delivery, "[LD]", LocationDescription))

            s_Address.AddRange(Split(ls_delivery, "[#NL]"))

            Dim as_line As String
            Dim s_array() As String
            Dim i As Integer

            For row As Integer = 0 To s_Address.Count - 1

                as_line = Trim(s_Address(row))

                ' Within one line, [#XOR] alternatives are tried left to right and the first
                ' non-blank one wins.
                s_array = Split(as_line, "[#XOR]")
                as_line = ""

                For i = LBound(s_array) To UBound(s_array)
                    If Trim(s_array(i)) <> "" Then
                        as_line = Trim(s_array(i))
                        Exit For
                    End If
                Next

                ' Removes commas left by empty fields. ",High St," becomes "High St", and "a,,,b"
                ' takes two passes of the loop below to reach "a,b".
                While Left(as_line, 1) = ","
                    as_line = as_line.Substring(1)
                End While

                While Right(as_line, 1) = ","
                    as_line = as_line.Substring(0, as_line.Length - 1)
                End While

                While as_line.Contains(",,")
                    as_line = Replace(as_line, ",,", ",")
                End While

                ' A line holding only the [CAL] marker is blanked here, and its address lines are
                ' appended after the loop.
                While as_line = "[CAL]"
                    as_line = ""
                End While

                s_Address(row) = Trim(as_line)


            Next

            If as_option.Contains("[CAL]") = True Then

                Dim line_count As Integer

                ' line_count is one past the highest address token in the template. A template
                ' naming [A2] but none higher gives 3, so AddressLine3 to AddressLine5 are
                ' appended. No address token gives 1, so all five are appended. [A5] gives 6, so
                ' nothing is added.
                If as_option.Contains("[A5]") = True Then
                    line_count = 6
                ElseIf as_option.Contains("[A4]") = True Then
                    line_count = 5
                ElseIf as_option.Contains("[A3]") = True Then
                    line_count = 4
                ElseIf as_option.Contains("[A2]") = True Then
                    line_count = 3
                ElseIf as_option.Contains("[A1]") = True Then
                    line_count = 2
                Else
                    line_count = 1
                End If

                For i = line_count To 5
                    Select Case i
                        Case 1
                            s_Address.Add(Trim(AddressLine1))
                        Case 2
                            s_Address.Add(Trim(AddressLine2))
                        Case 3
                            s_Address.Add(Trim(AddressLine3))
                        Case 4
                            s_Address.Add(Trim(AddressLine4))
                        Case 5
                            s_Address.Add(Trim(AddressLine5))
                    End Select
                Next

                ' Walks backwards so RemoveAt does not shift rows still to be checked. Blank lines
                ' are dropped only in the [CAL] case; other templates keep theirs.
                For row As Integer = s_Address.Count - 1 To 0 Step -1
                    If s_Address(row) = "" Then
                        s_Address.RemoveAt(row)
                    End If
                Next

                ' Pads the result to six entries, so four lines gain two empty strings. A list
                ' already at six or more is left as it is.
                For row As Integer = s_Address.Count To 5
                    s_Address.Add("")
                Next

            End If

            Return s_Address.ToArray()

        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return New String() {}
        End Try

    End Function

    Public Function GetDivisionName() As String
        Return DivisionName

    End Function

    Public Function GetContactName() As String
        Return ContactName
    End Function

    Public Function GetPostCode() As String
        Return Postcode
    End Function

    Public Function GetCountry() As String
        If Country Is Nothing Then
            Return ""
        End If
        Return Country

    End Function

    Public Overrides Function ToString() As String

        Dim _details = "Contact Name: " + ContactName + vbNewLine
        _details += "Division Name: " + DivisionName + vbNewLine
        _details += "Address 1: " + AddressLine1 + vbNewLine
        _details += "Address 2: " + AddressLine2 + vbNewLine
        _details += "Address 3: " + AddressLine3 + vbNewLine
        _details += "Address 4: " + AddressLine4 + vbNewLine
        _details += "Address 5: " + AddressLine5 + vbNewLine
        _details += "Postcode: " + Postcode + vbNewLine
        _details += "Location Name: " + LocationName + vbNewLine
        _details += "Location Description: " + LocationDescription + vbNewLine
        _details += "Operating Company: " + OperatingCompany

        Return _details
    End Function

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function


End Class
