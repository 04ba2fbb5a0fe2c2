Namespace CRM.General
Public Class InfobaseSearchDialog

    ''' <summary>
    ''' The properties are set here, before the control's Load runs, because Load reads them.
    ''' </summary>
    Public Sub New(probNo As Integer, searchText As String, searchType As String)
        Me.New()

        Me.InfobaseSearchControl.SearchText = searchText
        Me.InfobaseSearchControl.SearchType = searchType
        Me.InfobaseSearchControl.ProbNo = probNo

        AddHandler Me.InfobaseSearchControl.CloseRequested, AddressOf InfobaseSearchControl_CloseRequested
        AddHandler Me.InfobaseSearchControl.EscapePressed, AddressOf InfobaseSearchControl_CloseRequested


    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub InfobaseSearchControl_CloseRequested(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Save runs on every close, including Escape. It does nothing unless a problem number above
    ''' zero was given.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        'save if we look up the search from a problem
        Me.InfobaseSearchControl.Save()

    End Sub
End Class
End Namespace
