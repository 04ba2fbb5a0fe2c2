' Builds printable delivery text for one address by filling per-company template strings with the
' public address, contact, division and location fields. GetFormattedLines and
' GetFormattedDeliveryNotes read a template from the system options, keyed by OperatingCompany,
' and pass it to GetFormattedLinesByOption. That method substitutes the bracketed tags, splits the
' result into lines, picks alternatives and tidies commas. GetFormattedDeliveryName applies the
' same tag and alternative rules to a single-line template. OperatingCompany must be set before
' any of these calls, because it selects which template is read.
Imports System.Runtime.InteropServices
Imports WeldaVan.UI.ErrorHandler

Namespace CrmCore.AddressUtilities
''' <summary>
''' Class that encapulates all the elements that we would expect our address object to have
''' </summary>
<ComClass("0177e73a-e596-4c4f-ab5d-bc7a9caaab44", "28a6426f-d2ee-4a71-8614-1314621c6399", "35a61618-23e6-492e-8c8d-b119f56e83d9")>
Public Class CrmAddress
    ''' <summary>
    ''' The three constants repeat the GUIDs given to the ComClass attribute, which COM uses to
    ''' identify the class, its interface and its events.
    ''' </summary>
    Public Const ClassId As String = "0177e73a-e596-4c4f-ab5d-bc7a9caaab44"

    Public Const InterfaceId As String = "28a6426f-d2ee-4a71-8614-1314621c6399"

    Public Const EventsId As String = "35a61618-23e6-492e-8c8d-b119f56e83d9"
    ''' <summary>
    ''' The fields are public so that COM callers and CrmAddressHelper can fill them directly;
    ''' OperatingCompany is the key for every template lookup in this class.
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
    ''' <summary>
    ''' Returns the delivery address as an array of strings
    ''' </summary>
    Public Function GetFormattedLines() As String()
        Try
            ' A failure while reading the option is reported and turned into an empty array rather
            ' than thrown, matching the fallback inside GetFormattedLinesByOption.
            Return GetFormattedLinesByOption(App.SharedInstance.GetPsSystem().GetSystemOption("Deliver to", OperatingCompany))
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            Return New String() {}
        End Try

    End Function
    ''' <summary>
    ''' Returns the delivery notes as an array of strings
    ''' </summary>
    Public Function GetFormattedDeliveryNotes() As String()
        Try

            Return GetFormattedLinesByOption(App.SharedInstance.GetPsSystem().GetSystemOption("Delivery Notes", OperatingCompany))
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            Return New String() {}
        End Try

    End Function
    ''' <summary>
    ''' Returns the delivery name as a string
    ''' </summary>
    Public Function GetFormattedDeliveryName() As String
        Dim deliveryName As String = App.SharedInstance.GetPsSystem().GetSystemOption("post delivery name", OperatingCompany)
        ' Only the contact, division and location tags apply here; address-line tags are left in
        ' the text unchanged.
        deliveryName = Trim(Replace(deliveryName, "[CN]", ContactName))
        deliveryName = Trim(Replace(deliveryName, "[DN]", DivisionName))
        deliveryName = Trim(Replace(deliveryName, "[LN]", LocationName))
        deliveryName = Trim(Replace(deliveryName, "[LD]", LocationDescription))

        ' [#XOR] separates alternatives, and the first non-blank one wins: "[LN][#XOR][DN]" with
        ' an empty LocationName and DivisionName "Sales" gives "Sales". If every alternative is
        ' blank the name is empty. Errors from the option lookup are not caught here.
        Dim LS_DeliveryName() As String = Split(deliveryName, "[#XOR]")
        deliveryName = ""
        For LI_Counter As Integer = LBound(LS_DeliveryName) To UBound(LS_DeliveryName)
            If Trim(LS_DeliveryName(LI_Counter)) <> "" Then
                deliveryName = Trim(LS_DeliveryName(LI_Counter))
                Exit For
            End If
        Next
        Return deliveryName

    End Function
    ''' <summary>
    ''' Tags are substituted over the whole template before it is split on [#NL], so each segment
    ''' becomes one output entry, in order. Any exception is reported and an empty array returned.
    ''' </summary>
    Public Function GetFormattedLinesByOption(ByVal as_option As String) As String()
        Try


            Dim LS_Option As String = as_option
            Dim deliveryAddress As New List(Of String)
            Dim Opti As String = LS_Option

            Opti = Trim(Replace(Opti, "[A1]", AddressLine1))
            Opti = Trim(Replace(Opti, "[A2]", AddressLine2))
            Opti = Trim(Replace(Opti, "[A3]", AddressLine3))
            Opti = Trim(Replace(Opti, "[A4]", AddressLine4))
            Opti = Trim(Replace(Opti, "[A5]", AddressLine5))
            Opti = Trim(Replace(Opti, "[CN]", ContactName))
            Opti = Trim(Replace(Opti, "[DN]", DivisionName))
            Opti = Trim(Replace(Opti, "[LN]", LocationName))
            Opti = Trim(Replace(Opti, "[LD]", LocationDescription))

            deliveryAddress.AddRange(Split(Opti, "[#NL]"))
            For LI_Counter As Integer = 0 To deliveryAddress.Count - 1
                ' Within each line, the first non-blank [#XOR] alternative is kept, as in
                ' GetFormattedDeliveryName.
                Dim LS_Current As String = Trim(deliveryAddress(LI_Counter))
                Dim xors() As String = Split(LS_Current, "[#XOR]")
                LS_Current = ""
                For i As Integer = LBound(xors) To UBound(xors)
                    If Trim(xors(i)) <> "" Then
                        LS_Current = Trim(xors(i))
                        Exit For
                    End If
                Next
                ' Commas left behind by blank fields are tidied: ",Leeds,,UK," loses its leading
                ' comma, then its trailing comma, then its doubled comma, giving "Leeds,UK".
                While Left(LS_Current, 1) = ","
                    LS_Current = LS_Current.Substring(1)
                End While
                While Right(LS_Current, 1) = ","
                    LS_Current = LS_Current.Substring(0, LS_Current.Length - 1)
                End While
                While LS_Current.Contains(",,")
                    LS_Current = Replace(LS_Current, ",,", ",")
                End While
                ' A line that held only the [CAL] tag becomes empty, so it is dropped below or
                ' prints as blank.
                While LS_Current = "[CAL]"
                    LS_Current = ""
                End While
                deliveryAddress(LI_Counter) = Trim(LS_Current)
            Next

            ' The [CAL] test and the address-tag checks below read the original template, not the
            ' substituted text, so only tags written in the template count.
            If LS_Option.Contains("[CAL]") Then
                Dim lastFullLine As Integer
                ' lastFullLine is one more than the highest address tag in the template, so the
                ' loop appends only the lines the template did not place. A template using up to
                ' [A3] gives 4 and appends AddressLine4 and AddressLine5. [A5] gives 6 and appends
                ' nothing. No address tag gives 1 and appends all five.
                If LS_Option.Contains("[A5]") Then
                    lastFullLine = 6
                ElseIf LS_Option.Contains("[A4]") Then
                    lastFullLine = 5
                ElseIf LS_Option.Contains("[A3]") Then
                    lastFullLine = 4
                ElseIf LS_Option.Contains("[A2]") Then
                    lastFullLine = 3
                ElseIf LS_Option.Contains("[A1]") Then
                    lastFullLine = 2

                Else
                    lastFullLine = 1

                End If
                For cl As Integer = lastFullLine To 5
                    Select Case cl
                        Case 1
                            deliveryAddress.Add(Trim(AddressLine1))
                        Case 2
                            deliveryAddress.Add(Trim(AddressLine2))
                        Case 3
                            deliveryAddress.Add(Trim(AddressLine3))
                        Case 4
                            deliveryAddress.Add(Trim(AddressLine4))
                        Case 5
                            deliveryAddress.Add(Trim(AddressLine5))
                    End Select
                Next
                'Final space eater
                For i As Integer = deliveryAddress.Count - 1 To 0 Step -1
                    Dim ts As String = deliveryAddress(i)
                    If ts = "" Then
                        deliveryAddress.RemoveAt(i)
                    End If
                Next
                ' Pads with empty strings to at least six entries: three non-blank lines gain
                ' three blanks, and six or more are left as they are. Without [CAL], blank lines
                ' are kept and no padding happens.
                For cl2 As Integer = deliveryAddress.Count To 5
                    deliveryAddress.Add("")
                Next

            End If
            Return deliveryAddress.ToArray
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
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
        Return Country
    End Function

    ''' <summary>
    ''' Gives a multi-line dump of every field except Country, one labelled value per line.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "Contact Name: " & ContactName & vbCrLf &
            "Division Name: " & DivisionName & vbCrLf &
            "Address 1: " & AddressLine1 & vbCrLf &
            "Address 2: " & AddressLine2 & vbCrLf &
            "Address 3: " & AddressLine3 & vbCrLf &
            "Address 4: " & AddressLine4 & vbCrLf &
            "Address 5: " & AddressLine5 & vbCrLf &
            "Postcode: " & Postcode & vbCrLf &
            "Location Name: " & LocationName & vbCrLf &
            "Location Description: " & LocationDescription & vbCrLf &
            "Operating Company: " & OperatingCompany

    End Function
End Class
End Namespace
