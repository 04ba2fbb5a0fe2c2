' Lets the user pick a campaign activity and sends every contact or division number in a
' DataWindow's rows to it. SelectActivityAddContacts runs the search dialog and counts the
' activity's existing contacts. If there are any, it asks through ExistingContactDialog whether to
' delete or keep them, then runs AddContactsToActivity inside a progress form. That worker finds
' the id column in the DataWindow definition and copies the rows out in blocks through
' DataStoreToXMLChunks. Each block is stripped of characters XML forbids, reduced by a generated
' XSLT and merged into one document, which three stored procedures then process in a fixed order.
Imports System.Xml
Imports System.Xml.Xsl
Imports System.IO
Imports System.Text
Imports WeldaVan.UI.Forms

Namespace DataWindow.Actions
  Public Class AddContactsToActivityAction

    ''' <summary>
    ''' A modal three-way choice; closing the window without a button also gives
    ''' DialogResult.Cancel, which the caller treats as a cancel whatever result holds.
    ''' </summary>
    Private Class ExistingContactDialog
      Inherits BaseForm

      Public Property result As Object = "KEEP"

      Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        Text = "Campaign Activity has existing contacts"
        Width = 415
        Height = 150
        Dim lblMessage As New Label()
        lblMessage.Text = String.Format("The campaign activity you have chosen already has some contacts assigned.{0}Would you like to delete the existing contacts and start from scratch, or keep the existing contacts?", vbCrLf)
        lblMessage.Location = New Point(10, 10)
        lblMessage.Width = 380
        lblMessage.Height = 80

        Dim btnDelete As New Button()
        Dim btnKeep As New Button()
        Dim btnCancel As New Button()

        btnDelete.Width = 150
        btnKeep.Width = 150
        btnCancel.Width = 75

        btnDelete.Text = "Delete existing contacts"
        btnKeep.Text = "Keep existing contacts"
        btnCancel.Text = "Cancel"

        ' Buttons sit in one row at y=90: Keep at x=10, Delete at 165 and Cancel at 320, each 5
        ' pixels past the previous 150-wide button.
        btnKeep.Location = New Point(10, 90)
        btnDelete.Location = New Point(165, 90)
        btnCancel.Location = New Point(320, 90)

        AddHandler btnDelete.Click, Sub()
                               result = "DELETE"
                               Me.DialogResult = Windows.Forms.DialogResult.OK
                               Me.Close()
                             End Sub
        AddHandler btnKeep.Click, Sub()
                               result = "KEEP"
                               Me.DialogResult = Windows.Forms.DialogResult.OK
                               Me.Close()
                             End Sub
        AddHandler btnCancel.Click, Sub()
                               result = "CANCEL"
                               Me.DialogResult = Windows.Forms.DialogResult.Cancel
                               Me.Close()
                             End Sub
        ' Centres on the working area of the screen holding the form; e.g. a 1920x1040 area at the
        ' origin gives x = (1920-415)\2 = 752 and y = (1040-150)\2 = 445.
        AddHandler Load, Sub()
                           Dim workArea As Rectangle = Windows.Forms.Screen.FromPoint(Me.Location).WorkingArea

                           Dim x As Integer = workArea.Left + (workArea.Width - Me.Width) \ 2
                           Dim y As Integer = workArea.Top + (workArea.Height - Me.Height) \ 2

                           Me.Location = New Point(x, y)
                         End Sub

        Me.Controls.AddRange(New Control() {lblMessage, btnKeep, btnDelete, btnCancel})
      End Sub
    End Class

    ''' <summary>
    ''' All work, including the progress form's action, runs inside one Try, so exceptions go to the
    ''' shared error handler and Finally closes and disposes the progress form.
    ''' </summary>
    Public Shared Sub SelectActivityAddContacts(dw As DataWindowControl)
      Dim progressForm As New ProgressForm()
      Try
        Dim o As DrillDownService.DrillDownValue = CRM.Search.SearchFactory.LoadSearchDialog("campaignactivity")
        ' Nothing means no activity was chosen, and the method only cleans up.
        If o IsNot Nothing Then
          Dim objectId As String = o.ObjectId

          ' 1 keeps existing contacts, 0 deletes them and -1 means cancelled; with no existing
          ' contacts it stays 1 and no dialog appears.
          Dim keepExisting As Integer = 1
          Dim hasExisting As Boolean
          Using countCm As Database.ConnectionManager = App.SharedInstance.GetConnectionFactory.GetConnectionManager()
            Dim existingCount = countCm.ExecuteScalar("select count() from dba.campaignactivitycontact where campaignactivityid = ?;", objectId)
            hasExisting = existingCount > 0
          End Using
          If hasExisting Then
            Using whatToDoDialog As New ExistingContactDialog()
              If whatToDoDialog.ShowDialog() <> DialogResult.Cancel Then
                Select Case whatToDoDialog.result
                  Case "DELETE"
                    keepExisting = 0
                  Case "KEEP"
                    keepExisting = 1
                  ' Any result other than DELETE or KEEP counts as a cancel.
                  Case Else
                    keepExisting = -1
                End Select
              Else
                keepExisting = -1
              End If
            End Using
          End If

          If keepExisting >= 0 Then
            ' Activity id, keep flag and source DataWindow travel as one tuple so the progress
            ' form can pass them to the worker as a single argument.
            Dim args = Tuple.Create(Of String, Integer, DataWindowControl)(o.ObjectId, keepExisting, dw)
            progressForm.SetAction(Sub(x) AddContactsToActivity(x), "Adding Contacts to Activity", args)
            progressForm.ShowDialog(Config.ParentForm)

            If MessageBox.Show(Config.ParentForm, "Your contacts have been added to activity. Would you like to open the activity now?", "Action Completed", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
              WindowAction.LoadRecordInWeldaVanCRM("campaignactivity", args.Item1, Nothing)
            End If
          End If
        End If
      Catch ex As Exception
        WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
      Finally
        If progressForm IsNot Nothing Then
          progressForm.Close()
          progressForm.Dispose()
          progressForm = Nothing
        End If
      End Try
    End Sub

    ''' <summary>
    ''' When none of the candidate names appears in the DataWindow definition, nothing is sent and
    ''' no error is raised.
    ''' </summary>
    Private Shared Sub AddContactsToActivity(args As Tuple(Of String, Integer, DataWindowControl))
      Dim xml As String = args.Item3.XMLDefinition

      Dim contNoField As String = ""
      ' Order is priority, contact columns before division columns. Because matching is by
      ' substring, trying contact_contno first stops the shorter contno from matching inside it.
      For Each fieldName As String In {"contact_contno", "contno", "division_divno", "divno"}
        If xml.IndexOf(fieldName) > 0 Then
          contNoField = fieldName
          Exit For
        End If
      Next

      If Not String.IsNullOrEmpty(contNoField) Then
        ' The chosen column is both the for-each path and the output element, so each
        ' contact_contno value becomes <DATA><contact_contno>value</contact_contno></DATA>.
        Dim transformer As XslCompiledTransform = New XslCompiledTransform()
        Dim settings As XmlWriterSettings = New XmlWriterSettings()
        settings.OmitXmlDeclaration = True
        ' With no declaration and fragment conformance, each transformed block can be reparsed on
        ' its own by XElement.Load below.
        settings.ConformanceLevel = ConformanceLevel.Fragment

        transformer.Load(XmlReader.Create(New StringReader(String.Format("<?xml version=""1.0"" encoding=""utf-8""?>
                                    <xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""
                                        xmlns:msxsl=""urn:schemas-microsoft-com:xslt"" exclude-result-prefixes=""msxsl""
                                    >
                                      <xsl:output method=""xml"" indent=""yes""/>
                                      <xsl:template match=""/"">
                                        <ROOT>
                                          <xsl:for-each select=""//{0}"">
                                            <DATA>
                                                <{1}>
                                                  <xsl:value-of select="".""/>
                                                </{2}>
                                            </DATA>
                                          </xsl:for-each>
                                        </ROOT>
                                      </xsl:template>
                                    </xsl:stylesheet>
                                      ", contNoField, contNoField, contNoField))))

        ' Gathers the DATA elements of every block under a single ROOT to match the /ROOT/DATA
        ' path given to the stored procedure.
        Dim rootXElement As XElement = New XElement("ROOT")
        For Each xmlChunk As String In DataStoreToXMLChunks(args.Item3)
          ' Cleaning runs per block before parsing, since one forbidden character would make the
          ' reader fail for the whole block.
          xmlChunk = RemoveInvalidXmlCharacters(xmlChunk)
          Using reader As XmlReader = XmlReader.Create(New StringReader(xmlChunk))
            Dim builder As New StringBuilder
            transformer.Transform(reader, XmlWriter.Create(New StringWriter(builder), settings))

            Dim chunkElement = XElement.Load(XmlReader.Create(New StringReader(builder.ToString())))
            ' Only the block's child nodes move across, so each block's own ROOT wrapper is
            ' dropped.
            rootXElement.Add(chunkElement.Nodes)
          End Using
        Next

        ' Item1 must parse as an integer activity id; Item2 is the keep flag, 0 or 1.
        Dim result = AddRowsToCampaignActivity(CInt(args.Item1), rootXElement.ToString(), "/ROOT/DATA", args.Item2)
        ' False can come after earlier procedures have already run, hence the partial-completion
        ' warning.
        If Not CBool(result) Then
          Throw New Exception("Failed to pass contacts to Activity. This action may have partially completed. Please confirm the current activity state before trying again.")
        End If
      End If
    End Sub

    Private Shared Function RemoveInvalidXmlCharacters(xml As String) As String
      Dim result = xml
      Dim c As Char() = result.Where(Function(x) XmlConvert.IsXmlChar(x)).ToArray()
      Return New String(c)
    End Function

    ''' <summary>
    ''' Runs three procedures in turn on one connection. First it loads the XML rows with the keep
    ''' flag, then it calls campaign_filter_contacts_on_activity and finally
    ''' campaign_update_campaign_activity_contacts. Each must return at least one row for the next
    ''' to run, and the first that returns none makes the function return False.
    ''' </summary>
    Private Shared Function AddRowsToCampaignActivity(activityId As Integer, reportXML As String, xpath As String, keepFlag As Integer)
      Using cm As Database.ConnectionManager = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
        ' Values bind by position to the four ? markers in the call.
        Dim args = New Object() {activityId, reportXML, xpath, keepFlag}
        Dim rdr As IDataReader = cm.ExecuteReader("call dba.campaign_add_contacts_to_activity_xml(?,?,?,?);", args)
        Dim found As Boolean = rdr.Read()
        rdr.Close()
        If found Then
          args = New Object() {activityId}
          rdr = cm.ExecuteReader("call dba.campaign_filter_contacts_on_activity(?);", args)
          found = rdr.Read()
          rdr.Close()
          If found Then
            args = New Object() {activityId}
            rdr = cm.ExecuteReader("call dba.campaign_update_campaign_activity_contacts(?);", args)
            found = rdr.Read()
            rdr.Close()
            If found Then
              Return True
            End If
          End If
        End If
      End Using

      Return False
    End Function

    ''' <summary>
    ''' Copies inclusive ranges of blockSize+1 = 5000 rows into one reused DataStore of the same
    ''' DataWindow, emptying it before each copy, and yields its XML. Being an iterator, it copies a
    ''' block only when the caller asks for the next one.
    ''' </summary>
    Private Shared Iterator Function DataStoreToXMLChunks(dwc As DataWindowControl) As IEnumerable(Of String)
      Dim store As New WeldaVan.DataWindow.DataStore(dwc.GetDataWindowName(), App.SharedInstance)

      Dim start = 1
      Dim blockSize = 4999
      Dim currentRowCount = dwc.RowCount

      ' With 12000 rows the loop copies rows 1-5000 and 5001-10000 and leaves start at 10001. The
      ' tail then copies 10001-12000, where a blockSize of 1999 covers 2000 rows.
      While start + blockSize <= currentRowCount
        If store.RowCount > 0 Then
          store.RowsDiscard(1, store.RowCount, Sybase.DataWindow.DataBuffer.Primary)
        End If
        dwc.RowsCopy(start, start + blockSize, Sybase.DataWindow.DataBuffer.Primary, store, 1, Sybase.DataWindow.DataBuffer.Primary)
        start = start + blockSize + 1

        Yield store.XML
      End While

      ' A negative blockSize means no rows remain. Exactly 5000 rows ends with start 5001 and
      ' blockSize -1, and zero rows gives -1 at once, so nothing is yielded and the caller sends
      ' an empty ROOT.
      blockSize = currentRowCount - start
      If blockSize >= 0 Then

        If store.RowCount > 0 Then
          store.RowsDiscard(1, store.RowCount, Sybase.DataWindow.DataBuffer.Primary)
        End If

        dwc.RowsCopy(start, start + blockSize, Sybase.DataWindow.DataBuffer.Primary, store, 1, Sybase.DataWindow.DataBuffer.Primary)

        Yield store.XML
      End If
    End Function

  End Class

End Namespace
