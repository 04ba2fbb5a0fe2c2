' Hosts the WOW Analytics web app in a browser control and links its leads to CRM divisions by
' storing each lead's permalink on a division. Loading initialises the shared app object through
' the login provider and then navigates to the site. Each timer tick scans the page for buttons
' carrying a data-permalink attribute and collects them in permalinklist. When new permalinks
' appear, it rebuilds loggedlinks from the division table and then calls an injected script to
' mark every linked button. Navigations carrying crm=true are intercepted instead of followed, and
' either open the already linked division or let the user choose a division to link.
Imports WeldaVan.UI.Login
Imports WeldaVan.UI
Imports WeldaVan
Imports WeldaVan.XmlApi
Imports System.Security.Cryptography

Public Class WOWIntegration

    Private Const PARTNER_CODE = "YOUR_PARTNER_CODE"
    Private Const PARTNER_KEY = "YOUR_PARTNER_KEY"

    Private io_app As App = WeldaVan.App.SharedInstance
    Private io_appprofile As AppProfile = New AppProfile
    Private io_divlist As DivisionList = New DivisionList()
    Private io_windowaction As WindowAction = New WindowAction()
    Private io_division As Division = New Division()

    ''' <summary>
    ''' Keys are every data-permalink value seen on any page so far, and values are the matching
    ''' data-leadname; entries are added but never removed.
    ''' </summary>
    Private permalinklist As Hashtable = New Hashtable()
    ''' <summary>
    ''' Maps a permalink to the division number whose wowpermalink holds it, and is refilled as a
    ''' whole by updateLoggedPermalinks.
    ''' </summary>
    Private loggedlinks As Hashtable = New Hashtable()
    ''' <summary>
    ''' True while loggedlinks has been cleared but not yet refilled, so the next timer pass
    ''' rebuilds it.
    ''' </summary>
    Private loggedlinksstale As Boolean = False
    Private _provider As LoginProvider = New WeldaVan.UI.Login.LoginProvider

    Private Sub WOWIntegration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ci_clientinfo As ClientInfo = Nothing

        'initialise app object
        Dim intloginreturn As Integer = _provider.InitialiseAppObject(io_app,
                                                                            "YOUR_APP_ID",
                                                                            "YOUR_APP_SECRET",
                                                                            ci_clientinfo,
                                                                            False,
                                                                            Nothing,
                                                                            Nothing,
                                                                            True)

        ' A return below 1 counts as a failed login, and End stops the process at once without
        ' raising the form's closing events.
        If intloginreturn < 1 Then
            MessageBox.Show("Failed to login to WeldaVan WOW Analytics Integration", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End If

        'hide splash screen
        _provider.HideSplash()

        ' Make UI functionality if windows is a child
        WeldaVan.UI.Config.SetParentForm(Me)

        'navigate to WOW
        wb_wowbrowser.Navigate("https://app.wowanalytics.co.uk/")

    End Sub

    Private Function Encrypt(ByVal input As String, ByVal password As String) As String
        Dim pdb = New Rfc2898DeriveBytes(password, New Byte() {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0})
        Dim ms = New IO.MemoryStream()
        Dim aes = New AesManaged
        aes.Key = pdb.GetBytes(aes.KeySize / 8)
        aes.IV = pdb.GetBytes(aes.BlockSize / 8)

        Dim cs = New CryptoStream(ms, aes.CreateEncryptor(), CryptoStreamMode.Write)
        Dim rgbinput As Byte() = System.Text.Encoding.UTF8.GetBytes(input)

        cs.Write(rgbinput, 0, rgbinput.Length)
        cs.Close()

        Return Convert.ToBase64String(ms.ToArray())
    End Function

    ''' <summary>
    ''' Each finished navigation brings a new document, so the setCRMTick script has to be injected
    ''' again.
    ''' </summary>
    Private Sub wb_wowbrowser_Navigated(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs) Handles wb_wowbrowser.Navigated
        addJSFunction()
    End Sub

    Private Sub wb_wowbrowser_Navigating(sender As Object, e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles wb_wowbrowser.Navigating

        ' A URL containing crm=true is a link request from the page, and cancelling it keeps the
        ' browser on the current page.
        If e.Url.PathAndQuery.Contains("crm=true") Then
            e.Cancel = True

            Dim lastVisited As String = System.Web.HttpUtility.ParseQueryString(e.Url.Query).Get("permalink")
            Dim leadname As String = System.Web.HttpUtility.ParseQueryString(e.Url.Query).Get("leadName")

            ' If the permalink is already stored on a division, that division's window opens
            ' through a posted window action.
            If loggedlinks.ContainsKey(lastVisited) Then
                io_windowaction.SetAction("openwindow")
                io_windowaction.SetParameter("objecttype", "division")
                io_windowaction.SetParameter("objectid", loggedlinks(lastVisited))
                io_windowaction.PostAction()
                io_windowaction.ShowApplication()
            Else

                ' If it is not stored, the division search opens with the lead name filled in and
                ' its three drop-downs loaded from the database.
                Dim myDivSearch As New DivisionSearch()
                myDivSearch.txtDivname.Text = leadname

                Dim comptypesql As New SqlSyntaxList()
                comptypesql.GenerateFromSyntax("select comptype.comptypecd from dba.comptype where obsolete = 0")
                myDivSearch.cboCompType.Items.Clear()
                Dim tmpcount As Integer = comptypesql.Retrieve()
                ' Rows from SqlSyntaxList are numbered from 1, and columns are named table_column;
                ' when the query returns no rows, no item is selected.
                For i As Integer = 1 To tmpcount
                    myDivSearch.cboCompType.Items.Add(comptypesql.GetItem(i, "comptype_comptypecd"))
                    myDivSearch.cboCompType.SelectedIndex = 0
                Next

                Dim opcosql As New SqlSyntaxList()
                opcosql.GenerateFromSyntax("select homecurrency.opco_code from dba.homecurrency where obsolete = 0")
                myDivSearch.cboOpCo.Items.Clear()
                tmpcount = opcosql.Retrieve()
                For i As Integer = 1 To tmpcount
                    myDivSearch.cboOpCo.Items.Add(opcosql.GetItem(i, "homecurrency_opco_code"))
                    myDivSearch.cboOpCo.SelectedIndex = 0
                Next

                Dim accountmgsql As New SqlSyntaxList()
                accountmgsql.GenerateFromSyntax("select ""user"".usercode from dba.""user"" where acctmgr = 1 order by sequence")
                myDivSearch.cboAccMgr.Items.Clear()
                tmpcount = accountmgsql.Retrieve()
                For i As Integer = 1 To tmpcount
                    myDivSearch.cboAccMgr.Items.Add(accountmgsql.GetItem(i, "user_usercode"))
                    myDivSearch.cboAccMgr.SelectedIndex = 0
                Next
                ' The search form's divno is used when it is set, and the selected row's ObjectId
                ' is used otherwise; a value of "-1" links nothing.
                If myDivSearch.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Dim divno As String = ""
                    If myDivSearch.divno = "" Then
                        divno = myDivSearch.scMain.GetSelectedValue.ObjectId
                    Else
                        divno = myDivSearch.divno
                    End If


                    If divno <> "-1" Then
                        ' Writing the permalink to row 1 of the loaded division and saving it is
                        ' the step that makes the lead count as logged.
                        io_division.Load(CLng(divno))
                        io_division.SetItem(1, "division_wowpermalink", lastVisited)
                        io_division.Save(True)

                        'update internal list
                        updateLoggedPermalinks()

                        ' The prompt appears unless its checkbox previously saved "True"; if
                        ' nothing was ever saved, the default "False" applies.
                        If GetSetting("WOWAnalytics", "Settings", "skiplinkprompt", "False") <> "True" Then
                            OpenInCRMPrompt.ShowDialog()
                        End If
                    End If
                End If
                myDivSearch = Nothing
            End If
        End If
    End Sub

    Public Sub addJSFunction()
        ' The injected setCRMTick function finds buttons whose data-permalink matches its argument
        ' and sets the class of their first i element to icon-ok, ignoring errors on each element.
        ' Every call appends another script element that defines the same function again.
        Dim head As HtmlElement = wb_wowbrowser.Document.GetElementsByTagName("head")(0)
        Dim scriptEl As HtmlElement = wb_wowbrowser.Document.CreateElement("script")
        scriptEl.SetAttribute("text", "function setCRMTick(permalink) { var elems = document.getElementsByTagName('button'), i;  for (i in elems) {  try {      if(elems[i].getAttribute(""data-permalink"") == permalink) { elems[i].getElementsByTagName('i')[0].className = ""icon-ok""; }  } catch(ex) {}  };  }")
        head.AppendChild(scriptEl)
    End Sub

    Public Sub setCRMImage(ByVal permalink As String)
        addJSFunction()
        ' Injecting first ensures the function exists on whichever document is loaded when it is
        ' invoked.
        wb_wowbrowser.Document.InvokeScript("setCRMTick", New String() {permalink})
    End Sub

    ''' <summary>
    ''' Runs every 500 ms from the timer. It queries the database only when new permalinks appear
    ''' or the last query did not finish, but reapplies ticks on every pass. Every exception is
    ''' ignored, so the timer keeps running.
    ''' </summary>
    Public Sub maintainTickImages()

        Try

            ' Document is Nothing until the first navigation, and in that case the pass does
            ' nothing.
            Dim doc As HtmlDocument = wb_wowbrowser.Document
            Dim needtoupdate = False
            If Not doc Is Nothing Then


                For Each elem As HtmlElement In doc.GetElementsByTagName("button")
                    If elem.GetAttribute("data-permalink") <> "" Then
                        ' Only a permalink not seen before sets needtoupdate, so pages that are
                        ' unchanged cause no database query.
                        If Not permalinklist.ContainsKey(elem.GetAttribute("data-permalink")) Then
                            permalinklist.Add(elem.GetAttribute("data-permalink"), elem.GetAttribute("data-leadname"))
                            needtoupdate = True
                        End If
                    End If
                Next

                ' Update logged links
                If needtoupdate OrElse loggedlinksstale Then
                    updateLoggedPermalinks()
                End If

                ' Ticks are reapplied on every pass because the page can recreate its buttons
                ' without the tick class.
                For Each item As Object In permalinklist
                    Dim determined_entry As DictionaryEntry
                    If item Is Nothing Then
                        determined_entry = Nothing
                    Else
                        determined_entry = CType(item, DictionaryEntry)
                    End If

                    If loggedlinks.ContainsKey(determined_entry.Key) Then
                        setCRMImage(determined_entry.Key)
                    End If
                Next
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds loggedlinks by querying divisions whose wowpermalink is in permalinklist. Keys are
    ''' quoted with single quotes doubled, so the keys a and o'b give 'a','o''b'. The flag is set
    ''' before loggedlinks is cleared and reset only at the end, so an exception leaves it True and
    ''' the next pass retries.
    ''' </summary>
    Private Sub updateLoggedPermalinks()
        loggedlinksstale = True
        loggedlinks.Clear()
        Dim stringToFind As String = ""

        For Each item As Object In permalinklist
            Dim determined_entry As DictionaryEntry
            If item Is Nothing Then
                determined_entry = Nothing
            Else
                determined_entry = CType(item, DictionaryEntry)
            End If

            If stringToFind <> "" Then
                stringToFind &= ","
            End If
            stringToFind &= "'" & Replace(CStr(determined_entry.Key), "'", "''") & "'"
        Next


        ' When permalinklist is empty, no query runs and loggedlinks stays empty.
        If stringToFind <> "" Then
            Dim sqlsearchstring = " division.wowpermalink in (" & stringToFind & ")"


            io_divlist.ClearData()
            io_divlist.ClearSelectCriteria()
            io_divlist.AddSelectCriteriaSql(sqlsearchstring)
            Dim lngcount As Long = io_divlist.Retrieve

            Debug.WriteLine(Now() & " - Division list retrieved for " & stringToFind)

            For lngOuterCounter As Long = 1 To lngcount
                Dim permlink As String = io_divlist.GetItem(lngOuterCounter, "division_wowpermalink")
                ' If several divisions share a permalink, the first row returned wins.
                If loggedlinks.ContainsKey(permlink) = False Then
                    loggedlinks.Add(permlink, io_divlist.GetItem(lngOuterCounter, "division_divno"))
                End If
            Next
        End If
        loggedlinksstale = False
    End Sub


    Private Sub tmrUpdateTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrUpdateTimer.Tick
        maintainTickImages()
    End Sub

    ''' <summary>
    ''' End terminates the whole process rather than just closing the form.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        End
    End Sub

    Private Sub WOWIntegration_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Any failure while closing the splash screen is ignored so that the form can still close.
        Try
            _provider.CloseSplash()
        Catch ex As Exception

        End Try

    End Sub
End Class
