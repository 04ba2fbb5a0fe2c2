' Lets the user find a CRM division through a configured search, or create a new division for an
' existing or a new company. The constructor hosts the division search in scMain and takes the
' form's title and icon from it. The company radio buttons fill or clear ms_compno. btnCreate then
' saves a company if ms_compno is empty, saves an address and saves the division linked to both.
' It returns the new number in divno with DialogResult OK.
Imports WeldaVan.UI.CRM.Search
Imports WeldaVan.UI.CRM.Search.Configuration
Imports WeldaVan.XmlApi
Imports WeldaVan.UI
Imports WeldaVan.UI.CRM
Imports WeldaVan.UI.DataWindow
Imports WeldaVan.UI.Resources
Imports WeldaVan.Core
Public Class DivisionSearch
    ''' <summary>
    ''' Number of the existing company picked through the company search; while empty, btnCreate
    ''' first creates a new company from the name, type and owner fields.
    ''' </summary>
    Dim ms_compno As String = ""
    ' A CRM Division number to return.
    Public divno As String = ""
    Dim _search As SearchBase

    ' The icon made from the search's main image; the handle behind it is never released, so it is
    ' made once and shared by every division search form.
    Private Shared s_icon As System.Drawing.Icon

    Sub New()
        InitializeComponent()
        _search = New WeldaVan.UI.CRM.Search.Configuration.DivisionSearch()
        ' A division picked in the list (double-click or Enter) closes the dialog with OK, as in a search dialog.
        _search.DrillDownServiceType = GetType(SearchFormDrilldown)
        scMain.SetSearch(_search)

        scMain.TitleBar.SetButtonVisible("close", False)
        scMain.TitleBar.SetDefaultContextMenuEnabled(False)
        Me.Text = _search.GetTitleText()

        ' SET THE FORM ICON BASED ON THE SEARCH'S MAIN IMAGE
        If s_icon Is Nothing Then
            Dim bitmapImage As Bitmap = ResourceManager.GetImage(_search.GetMainImage(), ResourceManager.ImageSize.Small16)
            s_icon = System.Drawing.Icon.FromHandle(bitmapImage.GetHicon())
        End If
        Me.Icon = s_icon
    End Sub

    Private Sub RdoExistingCompany_CheckedChanged(sender As Object, e As EventArgs) Handles RdoExistingCompany.CheckedChanged
        Try
            ' The company type is only used when a new company is created, so it can be edited
            ' only while an existing company is not chosen.
            cboCompType.Enabled = Not RdoExistingCompany.Checked

            If (RdoExistingCompany.Checked) Then
                Dim drillDown As DrillDownService.DrillDownValue = SearchFactory.LoadSearchDialog("company")
                ' A cancelled company search returns Nothing, so the choice falls back to a new
                ' company.
                If (drillDown Is Nothing) Then
                    RdoNewCompany.Checked = True
                Else
                    ms_compno = drillDown.ObjectId
                End If
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub RdoNewCompany_CheckedChanged(sender As Object, e As EventArgs) Handles RdoNewCompany.CheckedChanged
        Try
            cboCompType.Enabled = Not RdoExistingCompany.Checked
            ' Clearing the number makes btnCreate create a new company.
            ms_compno = ""
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub btnCreate_Click(sender As Object, e As EventArgs) Handles btnCreate.Click
        Try

            If (ms_compno = "") Then
                ' No existing company selected, so create a new company record.
                Dim o_cmp As New Company
                o_cmp.NewRecord()
                o_cmp.SetItem(1, "company_compname", txtDivname.Text)
                o_cmp.SetItem(1, "company_comptypecd", CStr(cboCompType.SelectedItem))
                o_cmp.SetItem(1, "company_owner", cboAccMgr.Text)
                o_cmp.Save(True)
                ' The company number exists only after saving, so it is read back here for the
                ' division's company link.
                ms_compno = o_cmp.GetItem(1, "company_compno")
            End If

            ' create the address record
            Dim o_adr As New Address
            o_adr.NewRecord()
            ' Only a single space goes in the first address line; the record is saved so that its
            ' address number can be linked to the division.
            o_adr.SetItem(1, "address_address1", " ")
            o_adr.Save(True)

            Dim o_div As New Division
            o_div.NewRecord()
            o_div.SetItem(1, "division_addrno", o_adr.GetItem(1, "address_addrno"))
            o_div.SetItem(1, "division_compno", ms_compno)
            o_div.SetItem(1, "division_opcompany", CStr(cboOpCo.SelectedItem))
            o_div.SetItem(1, "division_divname", txtDivname.Text)
            o_div.SetItem(1, "division_account_mgr", cboAccMgr.Text)
            o_div.Save(True)

            ' Callers read divno after the dialog closes with OK.
            divno = o_div.GetItem(1, "division_divno")

            Me.DialogResult = DialogResult.OK
            Me.Close()

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub DivisionSearch_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Cleared on each load, so divno only holds a division created while this form is
            ' shown.
            divno = ""
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

End Class
