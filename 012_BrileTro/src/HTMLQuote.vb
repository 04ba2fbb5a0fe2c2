' Opens a quote page of the CRM web app through the system's URL handler. An existing quote is
' opened when objectid is given; otherwise the create-quote page for a parent object opens. The
' host comes from the installation's 365 domain, and failures are only logged.
Imports WeldaVan.UI
Imports WeldaVan.App
Imports WeldaVan.Configuration
Imports WeldaVan.UI.Forms

<ComClass(HTMLQuote.ClassId, HTMLQuote.InterfaceId, HTMLQuote.EventsId)>
Public Class HTMLQuote

#Region "COM GUIDs"
    Public Const ClassId As String = "c4bba763-836f-4a8d-a285-b145f336d459"
    Public Const InterfaceId As String = "4314f038-725f-41e9-b4a0-78bc28b4d9f0"
    Public Const EventsId As String = "de095059-ed5c-4a1a-83b5-45ed67a69faa"
#End Region

    Const QUOTE_HTML_LOG As String = "crm_html_quote"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub OpenQuotePage(ByVal objectid As String, Optional ByVal parentType As String = "", Optional ByVal parentId As String = "")
        Dim url As String = "about:blank"

        Try
            Dim instanceDomain As String = SharedInstance().GetInstallation.Get365Domain()

            ' A blank or whitespace objectid means create. parentType and parentId are
            ' lower-cased, so "Company" and "AB1" give objecttype=company&objectid=ab1.
            If String.IsNullOrWhiteSpace(objectid) Then
                url = String.Format("https://crm.{0}/create/Quote?crm=true&objecttype={1}&objectid={2}", instanceDomain, parentType.ToLower(), parentId.ToLower())
            Else
                url = String.Format("https://crm.{0}/view/Quote/{1}?crm=true", instanceDomain, objectid)
            End If
            ' Process.Start can return Nothing when the URL is handed to an already running
            ' process, hence the null-conditional Dispose.
            Process.Start(url)?.Dispose()
        Catch e As Exception
            SharedInstance.GetLogger().WriteLine("Failed generate notepad URL: " + e.ToString(), QUOTE_HTML_LOG)
        End Try

    End Sub

End Class
