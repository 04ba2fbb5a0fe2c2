' Exercises the notification, spell check and XML-to-CSV helpers the way their callers create
' them, running tests one at a time across the assembly because the spell check opens real
' windows. The notification test plays the web site with a loopback listener reached through the
' default web proxy, then restores the saved proxy. The spell check tests drive the modal dialog
' from a Windows Forms timer ticking inside its message loop. The CSV tests write XML into a fresh
' temporary folder and read back the CSV written beside it.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

' The spell check makes windows: Mono's Windows Forms wants one test making windows at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' 007's helpers as their callers create them: error notification, spell check, XML to CSV.
''' </summary>
Public Class EvtaRoTests

    <Fact>
    Public Sub CrmErrorIsComposedAndPostedToTheNotificationPage()
        ' The notification site is reached through this machine's web proxy setting, pointed here at
        ' a loopback listener that plays the site.
        Dim lo_site As New TcpListener(IPAddress.Loopback, 0)
        ' Port 0 lets the system pick a free port, which the proxy address below reads back from
        ' the listener's endpoint.
        lo_site.Start()
        ' The process-wide proxy is saved so the Finally block can put it back for the other
        ' tests.
        Dim lo_savedProxy = WebRequest.DefaultWebProxy
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & CType(lo_site.LocalEndpoint, IPEndPoint).Port)
        Try
            ' One connection is accepted: the request line is kept, headers are read up to the
            ' blank line looking for Content-Length, and then exactly that many characters of body
            ' are read. The read loops because Read may return fewer characters than asked.
            Dim lo_received = Threading.Tasks.Task.Run(Function()
                                                           Using lo_client = lo_site.AcceptTcpClient()
                                                               Dim lo_reader As New StreamReader(lo_client.GetStream())
                                                               Dim ls_request = lo_reader.ReadLine()
                                                               Dim li_length As Integer
                                                               Dim ls_line = lo_reader.ReadLine()
                                                               While ls_line <> ""
                                                                   ' "Content-Length:" is 15 characters, so the text
                                                                   ' after it is the length. A request without that
                                                                   ' header leaves the length at 0, and the body array
                                                                   ' below is then empty (upper bound -1).
                                                                   If ls_line.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase) Then li_length = CInt(ls_line.Substring(15).Trim())
                                                                   ls_line = lo_reader.ReadLine()
                                                               End While
                                                               Dim lc_body(li_length - 1) As Char
                                                               Dim li_read As Integer
                                                               While li_read < li_length
                                                                   li_read += lo_reader.Read(lc_body, li_read, li_length - li_read)
                                                               End While
                                                               ' A 200 reply with an empty body and Connection:
                                                               ' close lets the client finish its post without
                                                               ' waiting for more data.
                                                               Dim lo_answer = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: 0" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                                                               lo_client.GetStream().Write(lo_answer, 0, lo_answer.Length)
                                                               ' Request line and body are joined by one LF, so the
                                                               ' test can split them apart at the first LF.
                                                               Return ls_request & vbLf & New String(lc_body)
                                                           End Using
                                                       End Function)

            Dim lo_notify As New EvtaRo.Notify()
            ' The customer id, description and stack trace passed here are the values looked for
            ' in the posted XML below.
            lo_notify.DoNotifyCRMError(1042, "WeldaVan CRM", "w_contact", 7, "Division by zero", 12, "n_calc", "of_total", "7.1", "at of_total", "critical", "-1", "full")

            ' The wait is bounded at 20 seconds, so a request that never arrives fails the test;
            ' stopping the listener in Finally ends an accept still waiting.
            Assert.True(lo_received.Wait(20000))
            Dim lo_parts = lo_received.Result.Split({vbLf}, 2, StringSplitOptions.None)
            ' A request sent through a proxy carries the page's absolute URI in its request line.
            Assert.Equal("POST http://notify.crm.example/NotifyCRMError.aspx HTTP/1.1", lo_parts(0))
            Assert.StartsWith("eventdetails=", lo_parts(1))
            ' The body is one form field holding the URL-encoded error XML.
            Dim ls_xml = Web.HttpUtility.UrlDecode(lo_parts(1).Substring("eventdetails=".Length))
            Dim lo_error = XElement.Parse(ls_xml)
            Assert.Equal("1042", lo_error.Element("CustomerID").Value)
            Assert.Equal("Division by zero", lo_error.Element("Description").Value)
            Assert.Equal("at of_total", lo_error.Element("StackTrace").Value)
        Finally
            WebRequest.DefaultWebProxy = lo_savedProxy
            lo_site.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub SpellCheckCorrectsAMisspeltWordWithTheSuggestionPicked()
        ' The timer ticks every 200 ms on the UI thread while the modal check runs. It keeps
        ' running after the pick because a message box follows the change and must be closed too.
        Dim lo_user As New Timer() With {.Interval = 200}
        Dim lb_picked As Boolean
        AddHandler lo_user.Tick, Sub()
                                     ' The dialog ends the check with a message box without a title.
                                     Dim lo_done = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.Text = "" AndAlso f.GetType().Name.Contains("MessageBox"))
                                     If lo_done IsNot Nothing Then
                                         lo_done.BeginInvoke(New Action(AddressOf lo_done.Close))
                                         Return
                                     End If
                                     Dim lo_dialog = Application.OpenForms.OfType(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.Text = "Spell Check")
                                     ' lb_picked makes the suggestion be chosen and Change clicked
                                     ' only once, even while the dialog stays visible for further
                                     ' ticks.
                                     If lo_dialog Is Nothing OrElse lb_picked Then Return
                                     lb_picked = True
                                     lo_dialog.Controls.Find("lstSuggestions", True).OfType(Of ListBox).Single().SelectedItem = "weather"
                                     lo_dialog.BeginInvoke(New Action(AddressOf lo_dialog.Controls.Find("btnChange", True).OfType(Of Button).Single().PerformClick))
                                 End Sub
        lo_user.Start()
        Using lo_owner As New Form()
            lo_owner.CreateControl()
            Dim lo_spellCheck As New EvtaRo.SpellCheck()
            ' 1 reports a finished check, and GetUpdatedText gives the text with the one change
            ' applied.
            Assert.Equal(1, lo_spellCheck.CheckSpelling("What lovely wether today", False, lo_owner.Handle.ToInt64()))
            Assert.Equal("What lovely weather today", lo_spellCheck.GetUpdatedText())
        End Using
        lo_user.Dispose()
    End Sub

    <Fact>
    Public Sub ASpellCheckAfterACancelledOneIsNotCancelled()
        Dim lo_user As New Timer() With {.Interval = 200}
        AddHandler lo_user.Tick, Sub()
                                     Dim lo_dialog = Application.OpenForms.OfType(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.Text = "Spell Check")
                                     If lo_dialog Is Nothing Then Return
                                     ' The timer is stopped first so Cancel is clicked only once.
                                     lo_user.Stop()
                                     lo_dialog.BeginInvoke(New Action(AddressOf lo_dialog.Controls.Find("btnCancel", True).OfType(Of Button).Single().PerformClick))
                                 End Sub
        lo_user.Start()
        Using lo_owner As New Form()
            lo_owner.CreateControl()
            Dim lo_spellCheck As New EvtaRo.SpellCheck()
            ' A cancelled check returns -1 and sets the cancel flag on this instance.
            Assert.Equal(-1, lo_spellCheck.CheckSpelling("What lovely wether today", False, lo_owner.Handle.ToInt64()))
            Assert.True(lo_spellCheck.RequestCancelled())
            ' Spelt right: no dialog, the check passes.
            Assert.Equal(1, lo_spellCheck.CheckSpelling("What lovely weather today", False, lo_owner.Handle.ToInt64()))
            ' The next check on the same instance clears the flag, so a cancel does not carry over
            ' to a later request.
            Assert.False(lo_spellCheck.RequestCancelled())
        End Using
        lo_user.Dispose()
    End Sub

    <Fact>
    Public Sub XmlRowsBecomeACsvWithAHeader()
        ' The folder name carries a GUID written as hex digits without hyphens, keeping each run's
        ' files apart; the folder is deleted whole afterwards.
        Dim ls_folder = Path.Combine(Path.GetTempPath(), "007tests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(ls_folder)
        Try
            Dim ls_xml = Path.Combine(ls_folder, "orders.xml")
            File.WriteAllText(ls_xml, "<orders><orders_row><id>1</id><name>Ann</name></orders_row><orders_row><id>2</id><name>Bob</name></orders_row></orders>")
            ' 0 reports success. The CSV goes next to the XML under the same base name: a header
            ' of the row's element names, then one quoted line per row element.
            Assert.Equal(0, New EvtaRo.XmlToCsv().convertXMLtoCSV(ls_xml, ""))
            ' (Mono's XSLT writes the stylesheet's CR LF line ends as LF.)
            Assert.Equal({"""id"",""name""", """1"",""Ann""", """2"",""Bob"""}, File.ReadAllLines(Path.Combine(ls_folder, "orders.csv")))
        Finally
            Directory.Delete(ls_folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub QuotesInAValueAreDoubledInTheCsv()
        Dim ls_folder = Path.Combine(Path.GetTempPath(), "007tests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(ls_folder)
        Try
            Dim ls_xml = Path.Combine(ls_folder, "orders.xml")
            File.WriteAllText(ls_xml, "<orders><orders_row><name>Ann ""Nan"" Page</name></orders_row></orders>")
            Assert.Equal(0, New EvtaRo.XmlToCsv().convertXMLtoCSV(ls_xml, ""))
            ' A value holding quote characters comes out with each quote doubled and the field
            ' wrapped in quotes, e.g. a"b becomes "a""b".
            Assert.Equal({"""name""", """Ann """"Nan"""" Page"""}, File.ReadAllLines(Path.Combine(ls_folder, "orders.csv")))
        Finally
            Directory.Delete(ls_folder, True)
        End Try
    End Sub

End Class
