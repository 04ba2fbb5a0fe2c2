' Fills placeholders in a set of named text values from several sources and returns a new
' dictionary with the same keys. MergeFields runs the stages in a fixed order. First come
' {TEXT_code} snippets from the doctypetext table, then caller-supplied merge data, then fields
' from a report tied to a standard document type, and last fields of business records. Each
' stage's output is the next stage's input, so text inserted by an early stage can hold
' placeholders that a later stage fills. The last stage records which record fields are named in
' _mergeFields. PopulateObjects then loads the related records, and GetValue reads one value per
' placeholder.
Imports System.Text.RegularExpressions
Namespace XmlApi.Common
Public Class SearchAndReplace
    Inherits BaseObject
    ''' <summary>
    ''' Maps a record key such as "contact" or "contact_xtra" to the set of full field names found
    ''' as placeholders. It is an instance field that MergeFields never clears, so entries from
    ''' earlier calls on the same instance stay in use.
    ''' </summary>
    Dim _mergeFields As New Dictionary(Of String, HashSet(Of String))
    ''' <summary>
    ''' Record objects are created and loaded by PopulateObjects and read by GetValue. Each one is
    ''' disposed here and replaced on the next populate.
    ''' </summary>
    Dim _company As Company
    Dim _companyxtra As CompanyXtra
    Dim _contact As Contact
    Dim _contactxtra As ContactXtra
    Dim _division As Division
    Dim _divisionxtra As DivisionXtra
    Dim _problem As Problem
    Dim _problemxtra As ProblemXtra
    Dim _lead As Lead
    Dim _leadxtra As LeadXtra
    Dim _document As Document
    Dim _documentxtra As DocumentXtra
    Dim _quote As Quote
    Dim _quotextra As QuoteXtra
    Dim _user As User
    ''' <summary>
    ''' Disposes every record object that PopulateObjects has created before disposing the base.
    ''' Fields that were never populated are still Nothing and are skipped.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If _company IsNot Nothing Then _company.Dispose()
        If _companyxtra IsNot Nothing Then _companyxtra.Dispose()
        If _contact IsNot Nothing Then _contact.Dispose()
        If _contactxtra IsNot Nothing Then _contactxtra.Dispose()
        If _division IsNot Nothing Then _division.Dispose()
        If _divisionxtra IsNot Nothing Then _divisionxtra.Dispose()
        If _problem IsNot Nothing Then _problem.Dispose()
        If _problemxtra IsNot Nothing Then _problemxtra.Dispose()
        If _lead IsNot Nothing Then _lead.Dispose()
        If _leadxtra IsNot Nothing Then _leadxtra.Dispose()
        If _document IsNot Nothing Then _document.Dispose()
        If _documentxtra IsNot Nothing Then _documentxtra.Dispose()
        If _quote IsNot Nothing Then _quote.Dispose()
        If _quotextra IsNot Nothing Then _quotextra.Dispose()
        If _user IsNot Nothing Then _user.Dispose()
        MyBase.Dispose(disposing)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub
    ''' <summary>
    ''' Registering the same record key and field twice leaves a single entry, because of the set
    ''' and the check.
    ''' </summary>
    Private Sub RegisterMergeField(objectname As String, fullname As String)
        If Not _mergeFields.ContainsKey(objectname) Then
            _mergeFields.Add(objectname, New HashSet(Of String))
        End If
        If Not _mergeFields(objectname).Contains(fullname) Then
            _mergeFields(objectname).Add(fullname)
        End If
    End Sub
    ''' <summary>
    ''' Throws away the previous records and then loads the record named by objectType together with
    ''' the records it links to. The link is followed from the child's foreign-key column in row 1
    ''' up to the company.
    ''' </summary>
    Private Sub PopulateObjects(objectType As String, objectId As String, userId As String)
        If _company IsNot Nothing Then _company.Dispose()
        If _companyxtra IsNot Nothing Then _companyxtra.Dispose()
        If _contact IsNot Nothing Then _contact.Dispose()
        If _contactxtra IsNot Nothing Then _contactxtra.Dispose()
        If _division IsNot Nothing Then _division.Dispose()
        If _divisionxtra IsNot Nothing Then _divisionxtra.Dispose()
        If _problem IsNot Nothing Then _problem.Dispose()
        If _problemxtra IsNot Nothing Then _problemxtra.Dispose()
        If _lead IsNot Nothing Then _lead.Dispose()
        If _leadxtra IsNot Nothing Then _leadxtra.Dispose()
        If _document IsNot Nothing Then _document.Dispose()
        If _documentxtra IsNot Nothing Then _documentxtra.Dispose()
        If _quote IsNot Nothing Then _quote.Dispose()
        If _quotextra IsNot Nothing Then _quotextra.Dispose()
        If _user IsNot Nothing Then _user.Dispose()
        ' Every field is given a fresh instance even when its record is never loaded, so
        ' GetValue's Nothing checks never fire after a populate.
        _company = New Company(AppObject)
        _companyxtra = New CompanyXtra(AppObject)
        _contact = New Contact(AppObject)
        _contactxtra = New ContactXtra(AppObject)
        _division = New Division(AppObject)
        _divisionxtra = New DivisionXtra(AppObject)
        _problem = New Problem(AppObject)
        _problemxtra = New ProblemXtra(AppObject)
        _lead = New Lead(AppObject)
        _leadxtra = New LeadXtra(AppObject)
        _document = New Document(AppObject)
        _documentxtra = New DocumentXtra(AppObject)
        _quote = New Quote(AppObject)
        _quotextra = New QuoteXtra(AppObject)
        _user = New User(AppObject)
        ' The user is loaded whenever an id is given, whatever the objectType.
        If Not String.IsNullOrEmpty(userId) Then
            _user.Load(userId)
        End If
        ' An objectType outside these cases loads nothing apart from the optional user.
        Select Case objectType
            Case "company"
                _company.Load(Integer.Parse(objectId))
                _companyxtra.Load(Integer.Parse(objectId))
            Case "division"
                _division.Load(Integer.Parse(objectId))
                _divisionxtra.Load(Integer.Parse(objectId))
                ' The division must be loaded before its division_compno can be read, so the
                ' company always comes after it.
                _company.Load(Integer.Parse(_division.GetItem(1, "division_compno")))
                _companyxtra.Load(Integer.Parse(_division.GetItem(1, "division_compno")))
            Case "contact"
                _contact.Load(Integer.Parse(objectId))
                _contactxtra.Load(Integer.Parse(objectId))
                ' For example, objectType "contact" with objectId "42" loads contact 42. Its
                ' contact_divno gives the division, and that division's division_compno gives the
                ' company.
                _division.Load(Integer.Parse(_contact.GetItem(1, "contact_divno")))
                _divisionxtra.Load(Integer.Parse(_contact.GetItem(1, "contact_divno")))
                _company.Load(Integer.Parse(_division.GetItem(1, "division_compno")))
                _companyxtra.Load(Integer.Parse(_division.GetItem(1, "division_compno")))
            Case "lead"
                _lead.Load(Integer.Parse(objectId))
                _leadxtra.Load(Integer.Parse(objectId))
                _contact.Load(Integer.Parse(_lead.GetItem(1, "lead_contno")))
                _contactxtra.Load(Integer.Parse(_lead.GetItem(1, "lead_contno")))
                _division.Load(Integer.Parse(_lead.GetItem(1, "lead_divno")))
                _divisionxtra.Load(Integer.Parse(_lead.GetItem(1, "lead_divno")))
                _company.Load(Integer.Parse(_division.GetItem(1, "division_compno")))
                _companyxtra.Load(Integer.Parse(_division.GetItem(1, "division_compno")))
            Case "problem"
                _problem.Load(Integer.Parse(objectId))
                _problemxtra.Load(Integer.Parse(objectId))
                ' The lead link is optional. It is tested against "" first because
                ' Integer.Parse("") throws a FormatException.
                If _problem.GetItem(1, "problem_leadno") <> "" Then
                    _lead.Load(Integer.Parse(_problem.GetItem(1, "problem_leadno")))
                    _leadxtra.Load(Integer.Parse(_problem.GetItem(1, "problem_leadno")))
                End If
                ' The contact and division links are parsed without a check, so an empty or
                ' non-numeric value throws here.
                _contact.Load(Integer.Parse(_problem.GetItem(1, "problem_contno")))
                _contactxtra.Load(Integer.Parse(_problem.GetItem(1, "problem_contno")))
                _division.Load(Integer.Parse(_problem.GetItem(1, "problem_divno")))
                _divisionxtra.Load(Integer.Parse(_problem.GetItem(1, "problem_divno")))
                _company.Load(Integer.Parse(_division.GetItem(1, "division_compno")))
                _companyxtra.Load(Integer.Parse(_division.GetItem(1, "division_compno")))
            Case "quotehdr"
                _quote.Load(Integer.Parse(objectId))
                _quotextra.Load(Integer.Parse(objectId))
                ' The problem and lead links of a quote are optional, while its contact and
                ' division are required.
                If _quote.GetItem(1, "quotehdr_probno") <> "" Then
                    _problem.Load(Integer.Parse(_quote.GetItem(1, "quotehdr_probno")))
                    _problemxtra.Load(Integer.Parse(_quote.GetItem(1, "quotehdr_probno")))
                End If
                If _quote.GetItem(1, "quotehdr_leadno") <> "" Then
                    _lead.Load(Integer.Parse(_quote.GetItem(1, "quotehdr_leadno")))
                    _leadxtra.Load(Integer.Parse(_quote.GetItem(1, "quotehdr_leadno")))
                End If
                _contact.Load(Integer.Parse(_quote.GetItem(1, "quotehdr_contno")))
                _contactxtra.Load(Integer.Parse(_quote.GetItem(1, "quotehdr_contno")))
                _division.Load(Integer.Parse(_quote.GetItem(1, "quotehdr_divno")))
                _divisionxtra.Load(Integer.Parse(_quote.GetItem(1, "quotehdr_divno")))
                _company.Load(Integer.Parse(_division.GetItem(1, "division_compno")))
                _companyxtra.Load(Integer.Parse(_division.GetItem(1, "division_compno")))
            Case "document"
                _document.Load(Integer.Parse(objectId))
                _documentxtra.Load(Integer.Parse(objectId))
                ' A document may link to a quote, a problem and a lead, each of which is optional.
                ' Its contact and division links are required.
                If _document.GetItem(1, "document_quoteno") <> "" Then
                    _quote.Load(Integer.Parse(_document.GetItem(1, "document_quoteno")))
                    _quotextra.Load(Integer.Parse(_document.GetItem(1, "document_quoteno")))
                End If
                If _document.GetItem(1, "document_probno") <> "" Then
                    _problem.Load(Integer.Parse(_document.GetItem(1, "document_probno")))
                    _problemxtra.Load(Integer.Parse(_document.GetItem(1, "document_probno")))
                End If
                If _document.GetItem(1, "document_leadno") <> "" Then
                    _lead.Load(Integer.Parse(_document.GetItem(1, "document_leadno")))
                    _leadxtra.Load(Integer.Parse(_document.GetItem(1, "document_leadno")))
                End If
                _contact.Load(Integer.Parse(_document.GetItem(1, "document_contno")))
                _contactxtra.Load(Integer.Parse(_document.GetItem(1, "document_contno")))
                _division.Load(Integer.Parse(_document.GetItem(1, "document_divno")))
                _divisionxtra.Load(Integer.Parse(_document.GetItem(1, "document_divno")))
                _company.Load(Integer.Parse(_division.GetItem(1, "division_compno")))
                _companyxtra.Load(Integer.Parse(_division.GetItem(1, "division_compno")))
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Returns the input unchanged, as the same dictionary instance, unless both objectType and
    ''' objectId are non-empty. Otherwise every stage builds a new dictionary with the same keys.
    ''' </summary>
    Public Function MergeFields(input As Dictionary(Of String, String), Optional objectType As String = Nothing, Optional objectId As String = Nothing, Optional userId As String = Nothing, Optional stdDocument As String = Nothing, Optional mergeData As List(Of WeldaVan.Messaging.MergeData) = Nothing) As Dictionary(Of String, String)
        If Not String.IsNullOrEmpty(objectId) AndAlso Not String.IsNullOrEmpty(objectType) Then
            ' Checks the "_xtra" prefix first because a name such as "company_xtra_ref" also
            ' starts with "company". That name is registered under "company_xtra", while
            ' "company_name" goes under "company". A name that matches neither prefix is ignored.
            Dim RegisterObject = New Action(Of String, String)(Sub(fieldname As String, table As String)
                                                                   If fieldname.StartsWith(table & "_xtra") Then
                                                                       RegisterMergeField(table & "_xtra", fieldname)
                                                                   ElseIf fieldname.StartsWith(table) Then
                                                                       RegisterMergeField(table, fieldname)
                                                                   End If
                                                               End Sub)

            'Check for TEXT_ section
            Dim textInput As New Dictionary(Of String, String)
            ' Only non-obsolete snippets are read, in sequence order.
            Using reader = AppObject.GetConnectionFactory.GetConnectionManager.ExecuteReader("SELECT doctypetextcd, doctypetext FROM ""DBA"".""doctypetext"" where obsolete = 0 order by ""sequence""")
                'Create a dictionary for all doctypetextcds to their respective text.
                Dim translationDict As New Dictionary(Of String, String)
                While reader.Read
                    Dim key = CType(reader("doctypetextcd"), String)
                    Dim value = CType(reader("doctypetext"), String)
                    ' Dictionary.Add throws if the query returns the same code twice.
                    translationDict.Add(key, value)
                End While
                'For each input, we replace any {TEXT_doctypetextcd} with the corresponding text's value.
                For Each entry In input
                    Dim value = entry.Value
                    For Each translationEntry In translationDict
                        ' For example, a value "Dear {TEXT_ABC}" becomes "Dear " plus the stored
                        ' text for ABC. An unknown code is left as it is.
                        value = value.Replace("{TEXT_" & translationEntry.Key & "}", translationEntry.Value)
                    Next

                    textInput.Add(entry.Key, value)
                Next
                ' This stage always runs, so input is rebuilt here even when no snippet matches.
                input = textInput
            End Using

            'Next we check for relevant inputs
            Dim mergeDataInput As New Dictionary(Of String, String)
            ' When mergeData is Nothing the stage is skipped. An empty list still copies every
            ' value unchanged.
            If mergeData IsNot Nothing Then
                'For each input and it's corresponding field merge information, we replace each {field} with the corresponding value.
                For Each keyvalueEntry In input
                    Dim value = keyvalueEntry.Value
                    If mergeData.Count > 0 Then
                        For Each mergeEntry In mergeData
                            ' Replaces the exact text "{Field}" with the entry's value, in list
                            ' order. A later entry can therefore fill a placeholder that an
                            ' earlier value introduced.
                            value = value.Replace(String.Concat("{", mergeEntry.Field, "}"), mergeEntry.Value)
                        Next
                    End If
                    mergeDataInput.Add(keyvalueEntry.Key, value)
                Next
                input = mergeDataInput
            End If

            ' \w+ matches letters, digits and underscores. "{contact_name}" yields the group
            ' "contact_name", while "{a-b}" and "{TEXT_x y}" do not match.
            Dim mergeFieldsRegex = New Regex("\{(\w+)\}", RegexOptions.Compiled)

            'Next we check for std values
            Dim stdDocumentData As New Dictionary(Of String, String)
            ' Looks up a report for the standard document type and retrieves it with objectId as
            ' its criterion. Field values are then read from row 1 of the report.
            If Not String.IsNullOrEmpty(stdDocument) AndAlso Not String.IsNullOrEmpty(objectId) Then
                Dim reportResult = AppObject.GetConnectionFactory.GetConnectionManager.ExecuteScalar("SELECT reportid FROM ""DBA"".""doctypereports"" where doctypecd = ? and obsolete = 0 and replacetype = 1", stdDocument)

                ' With no matching report, or a NULL reportid, input passes through unchanged.
                If reportResult IsNot Nothing AndAlso Not Convert.IsDBNull(reportResult) Then
                    Using reportData = New Report(AppObject)
                        reportData.SetReport(CType(reportResult, String), "")
                        reportData.SetRetrievalCriteria(objectId)
                        ' When the retrieve returns no rows, stdDocumentData is discarded and
                        ' input stays as it was.
                        If reportData.Retrieve > 0 Then
                            For Each keyvalueEntry In input
                                Dim value = keyvalueEntry.Value
                                ' Get all the matches for {word} then only get the inner word 
                                For Each mergeMatch As Match In mergeFieldsRegex.Matches(keyvalueEntry.Value)
                                    ' Get the fieldname from the match
                                    Dim fieldname As String = mergeMatch.Groups(1).Value
                                    ' The placeholders are found in the original value, but the
                                    ' replacements build up in value, so every match in the string
                                    ' is applied.
                                    Dim stdValue As String = reportData.GetItem(1, fieldname)

                                    ' An empty report value leaves the placeholder in place, so
                                    ' the record stage can still fill it.
                                    If Not String.IsNullOrEmpty(stdValue) Then
                                        value = value.Replace(String.Concat("{", fieldname, "}"), stdValue)
                                    End If
                                Next
                                ' Add the input match
                                stdDocumentData.Add(keyvalueEntry.Key, value)
                            Next
                            input = stdDocumentData
                        End If
                    End Using
                End If
            End If

            'Now identify all obvious fields to be merged from the input data.
            For Each keyvalueEntry In input
                ' Runs on the text after all earlier stages, so only placeholders that are still
                ' unfilled get registered.
                For Each mergeMatch As Match In mergeFieldsRegex.Matches(keyvalueEntry.Value)
                    Dim fieldname As String = mergeMatch.Groups(1).Value
                    'we have got the merge field, now we need to see what object it deals with, and get its value.
                    RegisterObject.Invoke(fieldname, "user")
                    RegisterObject.Invoke(fieldname, "contact")
                    RegisterObject.Invoke(fieldname, "company")
                    RegisterObject.Invoke(fieldname, "division")
                    RegisterObject.Invoke(fieldname, "lead")
                    RegisterObject.Invoke(fieldname, "problem")        'caters for incident and services
                    RegisterObject.Invoke(fieldname, "quotehdr")       'caters for both sales and purchases
                    RegisterObject.Invoke(fieldname, "document")
                Next
            Next

            'After we have identified the requisite objects needing loading, we can populate them. Once populated, we can then perform our replacements.
            'There is no need to populate objects that do not need to be loaded.
            'I cannot replace based on a single value from a single request as this would be WAY too slow.
            'I need to populate all the values i want to replace.
            'One by one. I need to take the input data and start replacing the fields with corresponding data.
            Dim output As New Dictionary(Of String, String)
            ' Loading happens only when at least one field is registered, because of _mergeFields
            ' this can include fields registered by earlier calls.
            If _mergeFields.Count > 0 Then
                PopulateObjects(objectType, objectId, userId)
                For Each keyvalueEntry In input
                    Dim newvalue = keyvalueEntry.Value
                    For Each objectEntry In _mergeFields
                        For Each fieldEntry In objectEntry.Value
                            ' Every registered field is replaced in every value, including fields
                            ' whose placeholder appears in a different entry. A field with no
                            ' occurrence simply leaves the value unchanged.
                            newvalue = newvalue.Replace(String.Concat("{", fieldEntry, "}"), GetValue(objectEntry.Key, fieldEntry))
                        Next
                    Next
                    output.Add(keyvalueEntry.Key, newvalue)
                Next
                input = output
            End If

        End If

        ' This is the result of the last stage that ran, or the original dictionary when the guard
        ' was not met.
        Return input
    End Function
    ''' <summary>
    ''' Maps a record key from _mergeFields to its object and reads the named column from row 1. It
    ''' returns "" when that object was never created.
    ''' </summary>
    Private Function GetValue(objname As String, fieldname As String) As String
        Select Case objname
            Case "company"
                If _company Is Nothing Then
                    Return ""
                Else
                    Return _company.GetItem(1, fieldname)
                End If
            Case "company_xtra"
                If _companyxtra Is Nothing Then
                    Return ""
                Else
                    Return _companyxtra.GetItem(1, fieldname)
                End If
            Case "division"
                If _division Is Nothing Then
                    Return ""
                Else
                    Return _division.GetItem(1, fieldname)
                End If
            Case "division_xtra"
                If _divisionxtra Is Nothing Then
                    Return ""
                Else
                    Return _divisionxtra.GetItem(1, fieldname)
                End If
            Case "contact"
                If _contact Is Nothing Then
                    Return ""
                Else
                    Return _contact.GetItem(1, fieldname)
                End If
            Case "contact_xtra"
                If _contactxtra Is Nothing Then
                    Return ""
                Else
                    Return _contactxtra.GetItem(1, fieldname)
                End If
            Case "lead"
                If _lead Is Nothing Then
                    Return ""
                Else
                    Return _lead.GetItem(1, fieldname)
                End If
            Case "lead_xtra"
                If _leadxtra Is Nothing Then
                    Return ""
                Else
                    Return _leadxtra.GetItem(1, fieldname)
                End If
            Case "problem"
                If _problem Is Nothing Then
                    Return ""
                Else
                    Return _problem.GetItem(1, fieldname)
                End If
            Case "problem_xtra"
                If _problemxtra Is Nothing Then
                    Return ""
                Else
                    Return _problemxtra.GetItem(1, fieldname)
                End If
            Case "quotehdr"
                If _quote Is Nothing Then
                    Return ""
                Else
                    Return _quote.GetItem(1, fieldname)
                End If
            Case "quotehdr_xtra"
                If _quotextra Is Nothing Then
                    Return ""
                Else
                    Return _quotextra.GetItem(1, fieldname)
                End If
            Case "document"
                If _document Is Nothing Then
                    Return ""
                Else
                    Return _document.GetItem(1, fieldname)
                End If
            Case "document_xtra"
                If _documentxtra Is Nothing Then
                    Return ""
                Else
                    Return _documentxtra.GetItem(1, fieldname)
                End If
            Case "user"
                If _user Is Nothing Then
                    Return ""
                Else
                    Return _user.GetItem(1, fieldname)
                End If
            ' A key with no matching record, which RegisterObject never produces, gives "".
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Returns Nothing, because all lookups go through the record objects created in
    ''' PopulateObjects.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function
End Class
End Namespace
