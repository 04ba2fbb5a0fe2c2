Imports WeldaVan.UI
Imports WeldaVan.UI.CRM.Search
Imports WeldaVan.UI.DataWindow
Imports Sybase.DataWindow

Public Class DeliveryAddressForm
    ''' <summary>
    ''' Key for the header retrieve in LoadAddress; it stays 0 unless SetQuoteNo is called first.
    ''' </summary>
    Private _quoteNo As Integer
    Private _crmAddressHelper As New CrmAddressHelper
    ''' <summary>
    ''' Declared WithEvents so _dwControl_ItemChanged fires; it is only assigned once LoadAddress
    ''' has bound the data store.
    ''' </summary>
    Private WithEvents _dwControl As WeldaVan.UI.DataWindow.DataWindowControl
    ''' <summary>
    ''' Display name of the home country, compared with deliverycountry in CountryChanged; it stays
    ''' "" when no dropdown row matches the home code.
    ''' </summary>
    Private _homeCountry As String
    Private _app As New WeldaVan.App

    Sub New()
        InitializeComponent()
    End Sub

    Sub SetQuoteNo(quoteno As Integer)
        _quoteNo = quoteno
    End Sub

    ''' <summary>
    ''' Reads the home country code and opco from row 1, so it must run after the data store is
    ''' bound.
    ''' </summary>
    Private Sub LoadCountries()
        Dim as_opco As String = GetHomeCountryCode()
        Dim dwc_child As DataWindowChild = rvMain.DataWindowControl.GetChild("deliverycountry")

        Dim trans As WeldaVan.Database.Transaction

        trans = _app.GetConnectionFactory.GetConnectionManager.GetAvailableTransactionAndSetInUse()

        dwc_child.SetTransaction(trans)

        Dim rows As Integer = dwc_child.Retrieve(GetOpco())

        ' Marks the transaction as no longer in use once the dropdown rows have been fetched.
        trans.InUse = False

        _homeCountry = ""

        ' Data window rows start at 1 and the first matching code wins; with no match every
        ' non-empty country counts as foreign.
        For i As Integer = 1 To dwc_child.RowCount
            If dwc_child.GetItemString(i, "vatcountry_countrycode") = as_opco Then
                _homeCountry = dwc_child.GetItemString(i, "vatcountry_country")
                Exit For
            End If
        Next
    End Sub

    Private Sub LoadAddress()
        Dim ds_address As New WeldaVan.DataWindow.DataStore("d_detail_quotehdr_address")
        Dim al_rows As Long

        al_rows = ds_address.Retrieve(_quoteNo)
        ' Zero rows or a negative error result both land here; Abort is set and the rest of the
        ' load is skipped, so nothing is bound.
        If al_rows < 1 Then
            MsgBox("Unable to load the quote: " & _quoteNo, MsgBoxStyle.OkOnly, Config.ApplicationTitle)
            DialogResult = DialogResult.Abort
            Exit Sub
        End If


        rvMain.AllowFullRowSelect = False
        ' Must come before LoadCountries and IsAddressBlank, which both read row 1 through rvMain.
        rvMain.SetDataStore(ds_address, True)


        rvMain.DataWindowControl.ShowEditColumns()

        _dwControl = rvMain.DataWindowControl

        LoadCountries()

        If IsAddressBlank() Then
            'Populate with default address
            LoadDefaultAddress()
        End If

        CountryChanged(False)

    End Sub

    ''' <summary>
    ''' Only the five address lines and two note fields count, so a row holding just a name,
    ''' postcode or country is still treated as blank and gets defaults.
    ''' </summary>
    Private Function IsAddressBlank() As Boolean
        Dim line1, line2, line3, line4, line5, notes1, notes2 As String

        line1 = Trim(rvMain.GetItem(1, "deliveryaddress1"))
        line2 = Trim(rvMain.GetItem(1, "deliveryaddress2"))
        line3 = Trim(rvMain.GetItem(1, "deliveryaddress3"))
        line4 = Trim(rvMain.GetItem(1, "deliveryaddress4"))
        line5 = Trim(rvMain.GetItem(1, "deliveryaddress5"))
        notes1 = Trim(rvMain.GetItem(1, "deliverynotes1"))
        notes2 = Trim(rvMain.GetItem(1, "deliverynotes2"))
        If line1 = "" AndAlso line2 = "" AndAlso line3 = "" AndAlso line4 = "" AndAlso line5 = "" AndAlso notes1 = "" AndAlso notes2 = "" Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Sub UpdateAddress()
        Dim row As Integer

        ' Pushes any edit still in the active cell into the row before saving.
        rvMain.AcceptText()

        row = rvMain.GetDataStore.Save()
        ' On failure the result is shown and the dialog stays open, so the user can retry or
        ' cancel.
        If row < 1 Then
            MsgBox("Unable to save the address: " & row, MsgBoxStyle.OkOnly, Config.ApplicationTitle)
        Else
            DialogResult = DialogResult.OK
        End If

    End Sub

    Private Sub cbOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbOK.Click
        Try
            UpdateAddress()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cbCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCancel.Click
        Try

            DialogResult = DialogResult.Cancel

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub DeliveryAddressForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            LoadAddress()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub mi_ThisDivision_Click(sender As Object, e As EventArgs) Handles mi_ThisDivision.Click
        Try
            PopulateDivisionAddress(GetDivno, GetContno)
            CountryChanged(True)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub mi_AnotherDivision_Click(sender As Object, e As EventArgs) Handles mi_AnotherDivision.Click
        Try
            Dim selectedValue As DrillDownService.DrillDownValue

            selectedValue = SearchFactory.LoadSearchDialog("division")

            ' Returns without change when the search is cancelled or yields a different object
            ' type.
            If selectedValue Is Nothing OrElse LCase(selectedValue.ObjectType) <> "division" Then Exit Sub

            ' Uses the chosen division but keeps the quote's own contact number.
            PopulateDivisionAddress(selectedValue.ObjectId, GetContno)
            CountryChanged(True)

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub mi_ThisContact_Click(sender As Object, e As EventArgs) Handles mi_ThisContact.Click
        Try
            PopulateContactAddress(GetContno)
            CountryChanged(True)

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub mi_AnotherContact_Click(sender As Object, e As EventArgs) Handles mi_AnotherContact.Click
        Try
            Dim selectedValue As DrillDownService.DrillDownValue

            selectedValue = SearchFactory.LoadSearchDialog("contact")

            If selectedValue Is Nothing OrElse LCase(selectedValue.ObjectType) <> "contact" Then Exit Sub

            PopulateContactAddress(selectedValue.ObjectId)
            CountryChanged(True)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cmdDeliverTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbDeliverTo.Click
        Try
            Dim where As System.Drawing.Point

            where = New System.Drawing.Point
            ' Opens the menu just right of the button with its bottom edge level with the button's
            ' bottom: a button at screen Y 500, 30 high, with a 120-high menu, gives Y 410, so the
            ' menu ends at 530.
            where.X = PointToScreen(Me.cbDeliverTo.Location).X + Me.cbDeliverTo.Width + 8
            where.Y = PointToScreen(Me.cbDeliverTo.Location).Y - Me.cm_DeliveryOptions.Height + Me.cbDeliverTo.Height

            Me.cm_DeliveryOptions.Show(where)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Function GetHomeCountryCode() As String
        Return rvMain.GetItem(1, "home_countrycode")
    End Function

    Public Function GetDefaultLocationId() As String
        Return rvMain.GetItem(1, "default_locationid")
    End Function

    Public Function GetContno() As Long
        Return CLng(rvMain.GetItem(1, "quotehdr_contno"))
    End Function

    Private Function GetOpco() As String
        Return rvMain.GetItem(1, "quotehdr_opco_code")
    End Function

    ''' <summary>
    ''' Reads "auto populate delivery details" for the quote's opco: 0 leaves the fields empty, 1 is
    ''' the division, 2 the contact and 3 the default location. Non-numeric or out-of-range values
    ''' become 1, so "7" or "abc" fill from the division.
    ''' </summary>
    Private Sub LoadDefaultAddress()
        Dim ls_default_delivery_address As String
        Dim li_default_delivery_address As Integer

        ls_default_delivery_address = _app.GetPsSystem.GetSystemOption("auto populate delivery details", GetOpco)

        li_default_delivery_address = -1
        If IsNumeric(ls_default_delivery_address) Then
            li_default_delivery_address = CInt(ls_default_delivery_address)
        End If

        If li_default_delivery_address < 0 Or li_default_delivery_address > 3 Then
            li_default_delivery_address = 1
        End If

        ' Option 3 with no default location also falls back to the division address.
        If li_default_delivery_address = 3 And GetDefaultLocationId = "" Then
            li_default_delivery_address = 1
        End If

        Select Case li_default_delivery_address
            Case 0
                ' Do nothing
            Case 1
                PopulateDivisionAddress(GetDivno, GetContno)
            Case 2
                PopulateContactAddress(GetContno)
            Case 3
                PopulateLocationAddress(GetDefaultLocationId, GetContno)
        End Select
    End Sub

    Private Function GetDivno() As Integer
        Return CInt(rvMain.GetItem(1, "contact_divno"))
    End Function

    Private Sub PopulateContactAddress(ByRef al_contno As Integer)
        Dim lo_crmAddress As New Evtaro.CrmAddress
        lo_crmAddress = _crmAddressHelper.GetContactAddress(al_contno)
        PopulateAddress(lo_crmAddress)
        PopulateDeliveryNotes(lo_crmAddress)
    End Sub

    Public Sub PopulateLocationAddress(ByRef ai_locationId As Integer, al_contno As Long)
        Dim lo_crmAddress As New Evtaro.CrmAddress
        lo_crmAddress = _crmAddressHelper.GetDeliveryLocationAddress(ai_locationId, al_contno)
        PopulateAddress(lo_crmAddress)
        PopulateDeliveryNotes(lo_crmAddress)
    End Sub

    Private Sub PopulateDivisionAddress(ByRef al_divno As Integer, al_contno As Long)
        Dim lo_crmAddress As New Evtaro.CrmAddress
        lo_crmAddress = _crmAddressHelper.GetDivisionAddressByDivision(al_divno, al_contno)
        PopulateAddress(lo_crmAddress)
        PopulateDeliveryNotes(lo_crmAddress)
    End Sub

    ''' <summary>
    ''' Writes the delivery name only when "post delivery name" is set. Lines go into
    ''' deliveryaddress1 upward, and any remaining slots up to 5 are blanked: three lines fill 1 to
    ''' 3 and clear 4 and 5, while an empty array (UBound -1) clears all five.
    ''' </summary>
    Private Sub PopulateAddress(ao_crmAddress As CrmAddress)
        Dim ls_forename As String
        Dim ls_postDeliveryName As String
        Dim las_lines() As String
        Dim li_ndx As Integer

        ls_forename = ao_crmAddress.GetFormattedDeliveryName()

        ls_postDeliveryName = _app.GetPsSystem.GetSystemOption("post delivery name", GetOpco)

        If ls_postDeliveryName <> "" Then rvMain.SetItem(1, "deliveryname", ls_forename)

        las_lines = ao_crmAddress.GetFormattedLines()

        'Overwrite Address Lines
        For li_ndx = LBound(las_lines) To UBound(las_lines)
            rvMain.SetItem(1, "deliveryaddress" + CStr(li_ndx + 1), las_lines(li_ndx))
        Next

        For li_ndx = (UBound(las_lines) + 1) To 4
            rvMain.SetItem(1, "deliveryaddress" + CStr(li_ndx + 1), "")
        Next

        'Overwrite Country and Postcode
        rvMain.SetItem(1, "deliverycountry", ao_crmAddress.GetCountry())
        ' Country and postcode are overwritten on every populate, even when empty.
        rvMain.SetItem(1, "deliverypostcode", ao_crmAddress.GetPostCode())
    End Sub

    ''' <summary>
    ''' Takes at most the first two notes and blanks any missing one: an empty array has UBound -1,
    ''' so both are cleared, and one note clears deliverynotes2.
    ''' </summary>
    Private Sub PopulateDeliveryNotes(ao_crmAddress As CrmAddress)
        Dim lu_delivery_notes As Integer
        Dim ls_delivery_notes() As String

        ls_delivery_notes = ao_crmAddress.GetFormattedDeliveryNotes()

        lu_delivery_notes = UBound(ls_delivery_notes)

        If lu_delivery_notes >= 0 Then
            rvMain.SetItem(1, "deliverynotes1", ls_delivery_notes(0))
        Else
            rvMain.SetItem(1, "deliverynotes1", "")
        End If

        If lu_delivery_notes >= 1 Then
            rvMain.SetItem(1, "deliverynotes2", ls_delivery_notes(1))
        Else
            rvMain.SetItem(1, "deliverynotes2", "")
        End If
    End Sub

    Private Sub _dwControl_ItemChanged(sender As Object, e As ItemChangedEventArgs) Handles _dwControl.ItemChanged
        Try
            ' Only a country change matters here; AcceptText commits the new value so
            ' CountryChanged reads it rather than the old one.
            If e.ColumnName = "deliverycountry" Then
                rvMain.AcceptText()
                Dim al_row As String = e.Data

                CountryChanged(True)
            End If

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub CountryChanged(recalculateTax As Boolean)
        Dim number_lines_displayed As Integer
        Dim visibility As String
        Dim ls_postDeliveryName As String
        Dim currentCountry As String


        number_lines_displayed = 5

        'test to see if we are displaying the person's name
        ls_postDeliveryName = _app.GetPsSystem.GetSystemOption("post delivery name", GetOpco)

        If ls_postDeliveryName <> "" Then
            number_lines_displayed -= 1
        End If

        currentCountry = rvMain.GetItem(1, "deliverycountry")

        If currentCountry <> _homeCountry Then
            number_lines_displayed -= 1
        End If

        For li_ndx As Integer = 4 To 4 + 1
            If li_ndx <= number_lines_displayed Then
                visibility = "1"
            Else
                visibility = "0"
                'Reset entries on blank lines
                rvMain.SetItem(1, "deliveryaddress" + CStr(li_ndx), "")
            End If
            ' Hides both the field and its matching "_t" label.
            rvMain.DataWindowControl.Modify("deliveryaddress" + CStr(li_ndx) + ".visible=" & visibility)
            rvMain.DataWindowControl.Modify("deliveryaddress" + CStr(li_ndx) + "_t.visible=" & visibility)
        Next li_ndx

    End Sub

End Class
