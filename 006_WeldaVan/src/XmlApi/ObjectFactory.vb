' Maps an object-type keyword to a new wrapper bound to a given App, with three parallel functions
' for detail, extra-data and list wrappers. Each function first returns Nothing when the app is
' missing or the keyword is null or empty. It then trims and lowercases the keyword and picks a
' class in a Select Case, and a keyword it does not list raises NotImplementedException. Adding an
' object type means adding its case to every function that should support it, with the same
' keyword spelling in each. The class is compiled only when TARGET_DB is not POSTGRES.
#If TARGET_DB <> "POSTGRES" Then
Namespace XmlApi
Public Class ObjectFactory

    Public Shared Function GetDetailObject(ao_app As App, as_objecttype As String) As DetailObject
        ' A null app or a null or empty keyword gives Nothing, not an exception. A keyword of only
        ' spaces passes this test, trims to an empty string in the Select and throws from Case
        ' Else.
        If ao_app Is Nothing OrElse String.IsNullOrEmpty(as_objecttype) Then
            Return Nothing
        End If
        ' Matching ignores case and surrounding spaces: " Contact " becomes "contact" and yields a
        ' Contact.
        Select Case Trim(as_objecttype).ToLower
            Case "address"
                Return New Address(ao_app)
            Case "company"
                Return New Company(ao_app)
            Case "contact"
                Return New Contact(ao_app)
            Case "division"
                Return New Division(ao_app)
            Case "document"
                Return New Document(ao_app)
            Case "lead"
                Return New Lead(ao_app)
            Case "problem"
                Return New Problem(ao_app)
            Case "quote"
                Return New Quote(ao_app)
            ' Both spellings are accepted and build the same QuoteLine.
            Case "quoteline", "quotelne"
                Return New QuoteLine(ao_app)
            Case "sledger"
                Return New SalesLedger(ao_app)
            Case "pledger"
                Throw New NotImplementedException()
            Case "campaign"
                Return New Campaign(ao_app)
            ' The keyword "campaignac" selects the campaign activity wrapper, and GetXtraObject
            ' maps the same keyword to CampaignActivityXtra.
            Case "campaignac"
                Return New CampaignActivity(ao_app)
            Case "mailmerge"
                Return New MailMerge(ao_app)
            Case "prodcatg"
                Return New ProductCatg(ao_app)
            Case "proditem"
                Return New ProductItem(ao_app)
            Case "inventory"
                Return New Inventory(ao_app)
            Case "contract"
                Return New Contract(ao_app)
            Case "contractschedule"
                Return New ContractSchedule(ao_app)
            Case "job"
                Return New Job(ao_app)
            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' Uses the same keywords as GetDetailObject but returns the extra-data wrapper for each type.
    ''' </summary>
    Public Shared Function GetXtraObject(ao_app As App, as_objecttype As String) As XtraObject
        If ao_app Is Nothing OrElse String.IsNullOrEmpty(as_objecttype) Then
            Return Nothing
        End If
        Select Case Trim(as_objecttype).ToLower
            ' "address" is recognized but has no extra-data wrapper. Callers get Nothing, the same
            ' result as for a missing app, so they must check for it before use.
            Case "address"
                Return Nothing
            Case "company"
                Return New CompanyXtra(ao_app)
            Case "contact"
                Return New ContactXtra(ao_app)
            Case "division"
                Return New DivisionXtra(ao_app)
            Case "document"
                Return New DocumentXtra(ao_app)
            Case "lead"
                Return New LeadXtra(ao_app)
            Case "problem"
                Return New ProblemXtra(ao_app)
            Case "quote"
                Return New QuoteXtra(ao_app)
            Case "quoteline", "quotelne"
                Return New QuoteLineXtra(ao_app)
            Case "sledger"
                Return New SalesLedgerXtra(ao_app)
            Case "pledger"
                Throw New NotImplementedException()
            Case "campaign"
                Return New CampaignXtra(ao_app)
            Case "campaignac"
                Return New CampaignActivityXtra(ao_app)
            Case "mailmerge"
                Return New MailMergeXtra(ao_app)
            Case "prodcatg"
                Return New ProductCatgXtra(ao_app)
            Case "proditem"
                Return New ProductItemXtra(ao_app)
            Case "inventory"
                Return New InventoryXtra(ao_app)
            Case "contract"
                Return New ContractXtra(ao_app)
            Case "contractschedule"
                Return New ContractScheduleXtra(ao_app)
            Case "job"
                Return New JobXtra(ao_app)
            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' Builds list wrappers for the keywords below. There is no "address" case, so that keyword
    ''' falls through to Case Else and throws here, where GetXtraObject returns Nothing for it.
    ''' </summary>
    Public Shared Function GetListObject(ao_app As App, as_objecttype As String) As ListObject
        If ao_app Is Nothing OrElse String.IsNullOrEmpty(as_objecttype) Then
            Return Nothing
        End If
        Select Case Trim(as_objecttype).ToLower
            Case "company"
                Return New CompanyList(ao_app)
            Case "contact"
                Return New ContactList(ao_app)
            Case "division"
                Return New DivisionList(ao_app)
            Case "document"
                Return New DocumentList(ao_app)
            Case "lead"
                Return New LeadList(ao_app)
            Case "problem"
                Return New ProblemList(ao_app)
            Case "quote"
                Return New QuoteList(ao_app)
            Case "quoteline", "quotelne"
                Return New QuoteLineList(ao_app)
            Case "sledger"
                Return New SalesLedgerList(ao_app)
            Case "pledger"
                Throw New NotImplementedException()
            Case "campaign"
                Return New CampaignList(ao_app)
            Case "campaignac"
                Return New CampaignActivityList(ao_app)
            Case "mailmerge"
                Return New MailMergeList(ao_app)
            Case "prodcatg"
                Return New ProductCatgList(ao_app)
            Case "proditem"
                Return New ProductItemList(ao_app)
            Case "inventory"
                Return New InventoryList(ao_app)
            Case "contract"
                Return New ContractList(ao_app)
            Case "contractschedule"
                Return New ContractScheduleList(ao_app)
            Case "job"
                Return New JobList(ao_app)
            Case Else
                ' Any keyword not listed above throws here, including an empty string left after
                ' trimming.
                Throw New NotImplementedException
        End Select
    End Function
End Class
End Namespace
#End If
