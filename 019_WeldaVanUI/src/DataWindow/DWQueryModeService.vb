' Switches a DataWindowControl into and out of query mode and adjusts each column's appearance,
' protection and tab order to match. of_setquerycols builds one record per column and flags the
' columns that should accept criteria. On the first call it also stores each column's protect
' value. of_setenabled relies on those records: enabling saves non-default strikethrough and color
' settings into a reset string, forces them to query-mode values, turns QueryMode on and protects
' unflagged columns. Disabling replays that reset string, turns QueryMode off and restores the
' stored protect values, so of_setquerycols and then an enable should come before any disable.
Imports WeldaVan.DataWindow

Namespace DataWindow
Friend Class DWQueryModeService
    Private io_dataWindow As DataWindowControl
    ''' <summary>
    ''' Space-separated Modify command built during an enable, holding the original strikethrough
    ''' and color of tracked columns whose values differed from 0 and 8; it is replayed on disable.
    ''' </summary>
    Private is_resetcolumnproperties As String
    ''' <summary>
    ''' When True, enabling also sets QueryClear so criteria typed earlier are dropped.
    ''' </summary>
    Private ib_resetcriteria As Boolean = True
    Private ib_retrieveondisabled As Boolean = True
    ''' <summary>
    ''' Filled by of_setquerycols: b_state marks a column as queryable, and s_protect holds the
    ''' protect value read when the record was created.
    ''' </summary>
    Private istr_querymodeinfo As New List(Of os_querymodeinfo)
    Private istr_querymodeinfo_empty As New List(Of os_querymodeinfo)

    Public Class os_querymodeinfo
        Public s_col As String
        Public b_state As Boolean
        Public s_protect As String
    End Class

    Public Sub New(ByVal ao_dataWindow As DataWindowControl)
        io_dataWindow = ao_dataWindow
    End Sub

    ''' <summary>
    ''' The getter reads the control directly, while the setter goes through of_setenabled so the
    ''' property, protection and tab-order changes happen together.
    ''' </summary>
    Public Property QueryMode() As Boolean
        Get
            Return io_dataWindow.QueryMode
        End Get
        Set(value As Boolean)
            of_setenabled(value)
        End Set
    End Property

    Public Function of_getresetcriteria() As Boolean
        Return ib_resetcriteria
    End Function

    Public Function of_getretrieveondisabled() As Boolean
        Return ib_retrieveondisabled
    End Function

    Public Sub of_setresetcriteria(ByVal ab_reset As Boolean)
        ib_resetcriteria = ab_reset
    End Sub

    Public Sub of_setretrieveondisabled(ByVal ab_retrieve As Boolean)
        ib_retrieveondisabled = ab_retrieve
    End Sub

    ''' <summary>
    ''' Readies columns for typing criteria: each one is unprotected, its criteria dialog is turned
    ''' off, dropdowns are made editable and edit fields get horizontal scrolling. It returns 1 in
    ''' every case.
    ''' </summary>
    Public Function InitialiseQueryMode() As Long
        Dim l_seq, l_start As Integer

        l_seq = 1

        For Each Col As KeyValuePair(Of String, BaseDataWindowChild) In io_dataWindow.GetControlObjects(ControlType.Column Or ControlType.ComputedColumn)
            If TypeOf Col.Value Is DWColumn Then
                Dim DWCol = DirectCast(Col.Value, DWColumn)
                DWCol.SetProtect(False)
                DWCol.TabSequence = l_seq * 10
                DWCol.Criteria.Dialog = False

                Select Case DWCol.GetEditStyle
                    Case EditStyle.DDDW
                        DirectCast(DWCol, DWColumnDDDW).AllowEdit = True
                    Case EditStyle.DDLB
                        DirectCast(DWCol, DWColumnDDLB).AllowEdit = True
                    Case EditStyle.EDIT
                        DirectCast(DWCol, DWColumnEdit).AutoHScroll = True
                End Select

            ElseIf TypeOf Col.Value Is DWComputedColumn Then
                'Do nothing

            End If

            l_seq += 1
        Next

        l_start = 0

        ' Tab order is renumbered by horizontal position with computed columns included. For
        ' example, columns at X 300, 50 and 120 get 30, 10 and 20.
        For Each Col As KeyValuePair(Of String, BaseDataWindowChild) In (From Col1 In io_dataWindow.GetControlObjects(ControlType.Column Or ControlType.ComputedColumn) Order By Col1.Value.Location.X)
            l_start += 10
            io_dataWindow.Modify(Col.Key & ".TabSequence=" & l_start)
        Next

        Return 1
    End Function

    Public Function of_getenabled() As Boolean
        Dim s_desc As String

        s_desc = io_dataWindow.Describe("DataWindow.QueryMode")

        ' Describe returns text, so the flag is a case-insensitive comparison with "yes".
        Return (LCase(s_desc) = "yes")

    End Function
    ''' <summary>
    ''' Redraw stays off while both passes run, so the many Modify calls show up as one change.
    ''' </summary>
    Public Sub of_setenabled(ByVal ab_switch As Boolean)
        Const lb_enable As Boolean = True
        Const lb_disable As Boolean = False
        Dim l_count, l_index, l_tabct As Integer
        Dim s_cmd, s_state As String
        Dim s_syntax As String

        io_dataWindow.SetRedrawOff()
        l_count = istr_querymodeinfo.Count

        Select Case ab_switch
            Case lb_disable
                ' Restores the strikethrough and color values captured by the last enable.
                io_dataWindow.Modify(is_resetcolumnproperties)

                l_tabct = 0
                ' Order By Location & Visible
                For Each col As KeyValuePair(Of String, BaseDataWindowChild) In (From Col1 In io_dataWindow.GetControlObjects(ControlType.Column Or ControlType.ComputedColumn) Order By Col1.Value.Location.X Where Col1.Value.Visible = True)
                    l_tabct += 10
                    ' The visible columns get a left-to-right tab order once query
                    ' mode ends.
                    io_dataWindow.Modify(col.Key + ".TabSequence=" & l_tabct)
                Next

            Case lb_enable

                is_resetcolumnproperties = ""
                ' A value is recorded as name=value before being overwritten only when it differs
                ' from the query-mode default. For example, a color of 255 appends "col.color=255
                ' " and then sets the color to 8.
                For l_index = 0 To l_count - 1

                    s_state = istr_querymodeinfo(l_index).s_col & ".font.Strikethrough"
                    s_cmd = io_dataWindow.Describe(s_state)
                    If LCase(s_cmd) <> "0" Then
                        is_resetcolumnproperties += istr_querymodeinfo(l_index).s_col + ".font.Strikethrough=" + s_cmd + " "

                        io_dataWindow.Modify(istr_querymodeinfo(l_index).s_col + ".font.Strikethrough=0")
                    End If

                    s_state = istr_querymodeinfo(l_index).s_col & ".color	"
                    s_cmd = io_dataWindow.Describe(s_state)
                    If LCase(s_cmd) <> "8" Then
                        is_resetcolumnproperties += istr_querymodeinfo(l_index).s_col + ".color=" + s_cmd + " "

                        io_dataWindow.Modify(istr_querymodeinfo(l_index).s_col + ".color=8")

                    End If
                Next

                l_tabct = 0
                ' Order By Location & Visible
                For Each col As KeyValuePair(Of String, BaseDataWindowChild) In (From Col1 In io_dataWindow.GetControlObjects(ControlType.Column Or ControlType.ComputedColumn) Order By Col1.Value.Location.X Where Col1.Value.Visible = True)
                    l_tabct += 10
                    io_dataWindow.Modify(col.Key + ".TabSequence=" & l_tabct)
                Next

        End Select

        If io_dataWindow Is Nothing Then Return

        l_count = istr_querymodeinfo.Count

        Select Case ab_switch
            Case lb_disable
                io_dataWindow.Modify("DataWindow.QueryMode = ""no""")
                ' Each tracked column gets back the protect value stored by of_setquerycols,
                ' undoing the forced 0/1 from enable.
                For l_index = 0 To l_count - 1
                    s_syntax += istr_querymodeinfo(l_index).s_col & ".Protect = " & istr_querymodeinfo(l_index).s_protect & " "
                Next
                io_dataWindow.Modify(s_syntax)

                If ib_retrieveondisabled Then
                End If
            Case lb_enable
                If ib_resetcriteria Then
                    io_dataWindow.Modify("DataWindow.QueryClear = ""yes""")
                End If

                ' QueryClear is issued before QueryMode is switched on, so criteria entry starts
                ' out empty.
                io_dataWindow.Modify("DataWindow.QueryMode = ""yes""")

                ' Flagged columns get Protect=0 and all others get Protect=1, so only names passed
                ' to of_setquerycols accept criteria.
                For l_index = 0 To l_count - 1
                    If Not istr_querymodeinfo(l_index).b_state Then
                        s_syntax += istr_querymodeinfo(l_index).s_col & ".Protect = 1 "
                    Else
                        s_syntax += istr_querymodeinfo(l_index).s_col & ".Protect = 0 "
                    End If
                Next
                io_dataWindow.Modify(s_syntax)
        End Select
        io_dataWindow.SetRedrawOn()
    End Sub
    ''' <summary>
    ''' Returns -1 when there is no control and 1 otherwise.
    ''' </summary>
    Public Function of_setquerycols(ByVal ao_cols As List(Of String))

        Dim lo_actualcols As New List(Of String)
        Dim l_count, l_i, l_j As Int32


        If io_dataWindow Is Nothing Then
            Return -1
        End If

        ' Only plain columns get records, so computed columns are never protected or restored by
        ' of_setenabled. A DataWindow with no columns leaves the list empty, and the next call
        ' scans again.
        If istr_querymodeinfo.Count = 0 Then

            ' first call let's create a new list and save the 
            ' current state of the querymode flags
            Dim objInfo As New os_querymodeinfo

            For Each col As KeyValuePair(Of String, BaseDataWindowChild) In io_dataWindow.GetControlObjects(ControlType.Column)

            objInfo = New os_querymodeinfo()

            objInfo.s_col = col.Key
            objInfo.b_state = False
            objInfo.s_protect = io_dataWindow.Describe(col.Key + ".protect")
            istr_querymodeinfo.Add(objInfo)

            Next
        Else
            ' after that just reset all the querymode flags
            Dim objInfo As os_querymodeinfo

            ' Later calls only clear the flags. Protect values from the first call are kept, and
            ' columns added afterwards stay untracked.
            For Each objInfo In istr_querymodeinfo
                objInfo.b_state = False
            Next

        End If


        ' now just flag all those cols in the passed string
        ' as being in querymode
        l_count = ao_cols.Count

        ' Names are matched case-insensitively. Unknown names are ignored and duplicates just set
        ' the flag again. An empty list leaves every column unflagged, so all of them become
        ' protected on enable.
        For l_i = 1 To l_count

            Dim l_numinfoitems As Integer = istr_querymodeinfo.Count

            For l_j = 1 To l_numinfoitems
                If LCase(istr_querymodeinfo(l_j - 1).s_col) = LCase(ao_cols(l_i - 1)) Then
                    istr_querymodeinfo(l_j - 1).b_state = True
                End If
            Next l_j

        Next l_i

        Return 1


    End Function

End Class
End Namespace
