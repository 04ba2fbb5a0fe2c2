' Shows a dialog where the user picks a document type and returns its code, description and email
' flag to the caller. On load it builds a base filter from the DocumentType flags and IsNewFormat,
' then loads the type list. It fills the group combo and restores the last group saved in the user
' profile. Each group change joins the base filter, a group clause and any DocTypeFilter codes,
' reapplies the result and saves the group. OK or drill-down copies the current row into the
' properties, so callers must set DocumentType, IsNewFormat and DocTypeFilter before Load runs.
Imports WeldaVan.Core
Imports WeldaVan.UI.Forms
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.DataWindow

Namespace CRM.General

Public Class DocumentTypeSelection
    Inherits BaseForm


    Private _appObject As App
    Private _internalObj As DocTypeSelectionInternal

    Public Sub New()
        ' The parameterless constructor uses the shared App instance.
        MyClass.New(App.SharedInstance)
    End Sub

    Public Sub New(AppObject As App)

        MyBase.New()
        InitializeComponent()

        Me._appObject = AppObject
        _internalObj = New DocTypeSelectionInternal(AppObject)

        pbDocumentIcon.Image = UI.Resources.PSCRM32.icons_objects_document_32_document_png
        ' These defaults apply unless the caller changes the properties after construction and
        ' before the form loads.
        IsNewFormat = False
        DocumentType = WeldaVan.Messaging.MessageType.Fax
    End Sub

#Region " Class Variables"

    ''' <summary>
    ''' Built once in Load; every later group filter is prefixed with it, so the email and template
    ''' limits always stay in force.
    ''' </summary>
    Private _baseFilter As String = ""

#End Region


#Region " Properties "

    Public Property TypeCode As String
    Public Property TypeDesc As String
    Public Property IsEmail As String
    Public Property DocTypeFilter() As String()
    Public Property IsNewFormat As Boolean

    ''' <summary>
    ''' Used to specify what doc types can be selected based whether document is Email, Fax or Physical document
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DocumentType As WeldaVan.Messaging.MessageType

#End Region

#Region " Form Events "

    Private Sub DocumentTypeSelection_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Try

            ' Narrows by email only when exactly one of Email and Fax is set. With Email Or Fax,
            ' or neither, no email clause is added and both kinds are listed.
            If DocumentType.HasFlag(WeldaVan.Messaging.MessageType.Email) And Not DocumentType.HasFlag(WeldaVan.Messaging.MessageType.Fax) Then
                _baseFilter = "email = 1"
            ElseIf DocumentType.HasFlag(WeldaVan.Messaging.MessageType.Fax) And Not DocumentType.HasFlag(WeldaVan.Messaging.MessageType.Email) Then
                _baseFilter = "email = 0"
            End If

            If IsNewFormat Then
                ' With an empty base this gives " doctype_texttemplate = 1"; after "email = 1" it
                ' gives "email = 1 and doctype_texttemplate = 1".
                _baseFilter &= If(String.IsNullOrWhiteSpace(_baseFilter), " ", " and ") & "doctype_texttemplate = 1"
            Else
                _baseFilter &= If(String.IsNullOrWhiteSpace(_baseFilter), " ", " and ") & "doctype_texttemplate = 0"
            End If

            ' The base filter is applied as soon as the data is set. The group handler later
            ' replaces it with a filter that still starts with _baseFilter.
            rvDocType.SetDataStore(_internalObj.GetReport(), True)
            rvDocType.DataWindowControl.SetFilter(_baseFilter)
            rvDocType.DataWindowControl.Filter()

            Dim dg As DataStore = _internalObj.GetDocGroupReport

            Dim filterBy As String

            Using p As New AppProfile(_appObject)
                filterBy = p.GetProfileSetting("w_response_select_doctype", "filterby", "")
            End Using

            cboGroups.Items.Clear()

            ' Rows must be retrieved before the loop reads them; DataStore rows are 1-based, hence
            ' 1 To RowCount.
            dg.Retrieve()

            cboGroups.Items.Add("All Documents")

            For i As Integer = 1 To dg.RowCount
                Dim rowDesc As String = dg.GetItem(i, "docgroupdesc")
                cboGroups.Items.Add(rowDesc)
            Next

            dg.Dispose()

            ' Setting SelectedItem raises SelectedIndexChanged, which builds and applies the full
            ' filter.
            If filterBy <> "" Then
                cboGroups.SelectedItem = filterBy
            Else
                cboGroups.SelectedItem = "All Documents"
            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

#End Region

#Region " Control Events "

    Private Sub cboGroups_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboGroups.SelectedIndexChanged

        Try

            Dim filterString As String

            Dim selection As Object = cboGroups.SelectedItem

            If selection = "All Documents" Then

                filterString = ""

                Using p As New AppProfile(_appObject)
                    p.SetProfileSetting("w_response_select_doctype", "filterby", "")
                End Using

            Else

                ' Tildes are doubled first, then quotes are tilde-escaped, so the added escapes
                ' are not doubled again. For example, O'Brien becomes docgroupdesc  = 'O~'Brien'.
                filterString = "docgroupdesc  = '" + CStr(selection).Replace("~", "~~").Replace("'", "~'") + "'"

                Using p As New AppProfile(_appObject)
                    ' Saves the group name so the next Load can restore it.
                    p.SetProfileSetting("w_response_select_doctype", "filterby", selection)
                End Using

            End If

            Dim filterstringEx As String = ""

            If DocTypeFilter IsNot Nothing Then
                ' The codes are joined with "or" and wrapped in parentheses, so they bind together
                ' before being joined to the group clause with "and".
                For Each doc As String In DocTypeFilter
                    If filterstringEx <> "" Then
                        filterstringEx &= " or "
                    End If
                    filterstringEx &= " doctypecd = '" & doc & "' "
                Next
                If filterstringEx <> "" Then
                    filterString &= If(String.IsNullOrWhiteSpace(filterString), "", " and ") & " ( " & filterstringEx & " )"
                End If
            End If

            ' Example: base "email = 1 and doctype_texttemplate = 0", group Letters and codes A
            ' and B give base and docgroupdesc = 'Letters' and ( doctypecd = 'A' or doctypecd =
            ' 'B' ).
            filterString = _baseFilter & If(String.IsNullOrWhiteSpace(filterString), "", " and " & filterString)
            rvDocType.DataWindowControl.SetFilter(filterString)
            rvDocType.DataWindowControl.Filter()

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try


    End Sub

    Private Sub btnRefresh_Click(sender As System.Object, e As System.EventArgs) Handles btnRefresh.Click

        Try

            rvDocType.DataWindowControl.Retrieve()

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click

        Try

            Dim row As Integer

            ' Reads whichever row is current; the email column is kept as a string in IsEmail.
            row = rvDocType.CurrentRow
            TypeCode = rvDocType.GetItem(row, "doctypecd")
            TypeDesc = rvDocType.GetItem(row, "typedesc")
            IsEmail = rvDocType.GetItem(row, "email")
            ' Setting DialogResult closes the modal dialog and returns OK to the caller.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub rvDocType_DrillDown(sender As System.Object, e As System.EventArgs) Handles rvDocType.DrillDown

        Try

            ' Drill-down on a row confirms the selection exactly as OK does.
            btnOK_Click(sender, e)

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub


#End Region

End Class
End Namespace
