''' <summary>
''' Holds a profile's ID and name. The name-only constructor draws a new primary key from
''' "profilingprofile.proid". CommitChanges saves the name, first inserting the row when none exists
''' for the ID.
''' </summary>
Public Class Profile
    Private ii_id As Integer
    Private is_name As String

    Public Sub New(ByVal as_name As String)
        ii_id = WeldaVan.App.SharedInstance.GetPsSystem.GetNextPrimary("profilingprofile.proid")
        is_name = as_name
    End Sub
    Public Sub New(ByVal ai_id As Integer, ByVal as_name As String)
        ii_id = ai_id
        is_name = as_name
    End Sub
    Public Sub CommitChanges()
        runReport()
    End Sub

    ReadOnly Property ID() As Integer
        Get
            Return ii_id
        End Get
    End Property
    Property Name() As String
        Get
            Return is_name
        End Get
        Set(ByVal as_name As String)
            is_name = as_name
        End Set
    End Property

    Private Sub runReport()
        Dim ls_args(0) As String
        Using lo_ds As New WeldaVan.DataWindow.DataStore("profiling_update_profile", IMPLEMENTATION_LIBRARY, WeldaVan.App.SharedInstance)
            ls_args(0) = ID
            Dim llo_rows As Long = lo_ds.Retrieve(ls_args)
            ' An empty retrieve means the profile is new, so a row is inserted and given this ID
            ' before the name is set on row 1.
            If lo_ds.RowCount < 1 Then
                'No row return, need to insert:
                llo_rows = lo_ds.InsertRow
                lo_ds.SetItem(1, "proid", ID)
            End If
            llo_rows = lo_ds.SetItem(1, "name", Name)
            ' The Save result is discarded, and CommitChanges returns nothing.
            lo_ds.Save()
        End Using
    End Sub

End Class
