' Exposes the rows of the reports-menu DataStore, fetched once from the cache manager, as an
' IEnumerable for data binding. Enumerating yields one ReportsMenuRow per row. Each holds the
' store and a 1-based row number and reads its ID, display text and parent ID from named columns
' on demand. Count and the enumerator read RowCount live from that shared store, so rows added to
' it later are seen on the next pass.
Namespace CrmCore.UI
Friend Class TreeViewDataBindingList
    Implements IEnumerable

    Private _report As DataWindow.DataStore

    Public Sub New()
        ' Each instance fetches the report once and shares it with every enumerator it creates.
        _report = Globals.CacheManager.GetReportsMenuReport(False)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _report.RowCount
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return New TreeViewDataBindingEnumerator(_report)
    End Function

    Public Class TreeViewDataBindingEnumerator
        Implements IEnumerator

        Private _report As DataWindow.DataStore
        ''' <summary>
        ''' Rows are 1-based; 0 means "before the first row", the state after construction or Reset.
        ''' </summary>
        Private _currentRow As Integer = 0

        Public Sub New(ByVal ao_report As DataWindow.DataStore)

            _report = ao_report

        End Sub

        Public ReadOnly Property Current As Object Implements System.Collections.IEnumerator.Current
            Get

                System.Diagnostics.Debug.WriteLine("Current: " & _currentRow)
                ' Before the first MoveNext the row is 0, so Current gives Nothing instead of a
                ' wrapper.
                If _currentRow < 1 Or _currentRow > _report.RowCount Then
                    Return Nothing
                Else
                    ' A fresh wrapper is built on each read, so two reads of the same row give
                    ' distinct objects over the same data.
                    Return New ReportsMenuRow(_report, _currentRow)
                End If

            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext

            System.Diagnostics.Debug.WriteLine("Move Next: " & _currentRow)
            ' For example, with RowCount 3 this returns True three times (moving to rows 1, 2 and 3), then
            ' False. With RowCount 0 it returns False at once.
            If _currentRow < _report.RowCount Then
                _currentRow += 1
                Return True
            Else
                Return False
            End If

        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            System.Diagnostics.Debug.WriteLine("Reset")
            _currentRow = 0
        End Sub

    End Class

    ''' <summary>
    ''' Holds a reference to the store rather than copying values, so each property reads the
    ''' current cell when accessed.
    ''' </summary>
    Public Class ReportsMenuRow
        Public Sub New(ByVal ao_report As DataWindow.DataStore, ByVal ai_row As Integer)
            Me.Report = ao_report
            Me.Row = ai_row
        End Sub

        Public Property Report As DataWindow.DataStore
        Public Property Row As Integer

        Public ReadOnly Property ID As String
            Get
                ' GetItem's result becomes a String through implicit conversion.
                Return Me.Report.GetItem(Row, "system_reportsmenu_reportid")
            End Get
        End Property

        Public ReadOnly Property ImageIndex As Integer
            Get
                ' Every row reports the same image index, whatever its data.
                Return 1
            End Get
        End Property

        Public ReadOnly Property Text As String
            Get
                Return Me.Report.GetItem(Row, "system_reportsmenu_displayname")
            End Get
        End Property

        Public ReadOnly Property ParentId As String
            Get
                Return Me.Report.GetItem(Row, "system_reportsmenu_parentitem")
            End Get
        End Property
    End Class


End Class
End Namespace
