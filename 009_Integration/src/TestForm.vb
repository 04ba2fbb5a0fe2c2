' Holds manual checks behind two buttons and a column-list helper. The first button loads the
' "d_detail_quotehdr" data store with argument 1508, then shows one column of its first row and
' the store's XML. The second shows the display name of each installed service whose name matches
' a prefix. GetProdItemColumns builds a select list of product columns padded with typed null
' columns.
Imports WeldaVan.Integration
Imports System.Xml
Imports System.ServiceProcess

Public Class TestForm

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ao_datastore As WeldaVan.DataWindow.DataStore
        Dim result As Long
        ao_datastore = New WeldaVan.DataWindow.DataStore("d_detail_quotehdr")
        result = ao_datastore.Retrieve(1508)

        MsgBox(ao_datastore.GetItem(1, "quotehdr_opco_code"))

        MsgBox(ao_datastore.XML)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' GetServices lists the local machine's services, excluding device drivers.
        Dim lo_services() As ServiceController = ServiceController.GetServices

        For Each ao_serv As ServiceController In lo_services
            ' The pattern matches any service name that begins with "WeldaVan Integration", for
            ' example "WeldaVan Integration 2".
            If ao_serv.ServiceName Like "WeldaVan Integration*" Then
                MsgBox(ao_serv.DisplayName)
            End If
        Next

    End Sub

    Private Shared Function GetProdItemColumns() As List(Of String)
        Dim ao_columns As List(Of String) = New List(Of String)

        ao_columns.AddRange(New String() {"prodref", "proddesc", "prodcateg", "prodsell", _
                    "prodcost", "manufacturer", "manufacturerref", "webproddesc"})

        ' Each cast(null as ...) expression gives a column of a fixed SQL type under the alias
        ' shown, always null, so the result has these columns even though no table supplies them.
        ao_columns.Add("(cast(null as varchar(25))) as proditemsupplier_supref")
        ao_columns.Add("(cast(null as integer)) as proditemsupplier_supcost")
        ao_columns.Add("(cast(null as integer)) as proditem_xtra_rber_tyre_section")
        ao_columns.Add("(cast(null as integer)) as proditem_xtra_rber_tyre_profile")
        ao_columns.Add("(cast(null as integer)) as proditem_xtra_rber_tyre_rim")
        ao_columns.Add("(cast(null as integer)) as proditem_xtra_rber_tyre_speed")
        ao_columns.Add("(cast(null as integer)) as proditem_xtra_rber_tyre_loadindex")
        ao_columns.Add("(cast(null as integer)) as proditem_xtra_rber_tyre_graphic")
        ao_columns.Add("(cast(null as integer)) as proditem_xtra_rber_tyre_treadpattern")

        ao_columns.Add("(cast(null as varchar(20))) as warehousecode")
        ao_columns.Add("(cast(null as varchar(80))) as warehousename")

        Return ao_columns
    End Function
End Class
