' Base class for imports that take their rows from a separated-values reader. LoadSource gets a
' reader from the subclass and walks its rows until the reader ends or a stop is requested. For
' each row the subclass accepts, it inserts a source-report row, lets ImportRow fill it, and
' raises progress events. CleanUp disposes the reader even when a row fails.
Imports WeldaVan.Core

''' <summary>
''' Imports stuff!
''' </summary>
Public MustInherit Class SeperatedValuesImportItem

    Inherits ImportItem

#Region "Variables"
    ''' <summary>
    ''' Set only while LoadSource runs; CleanUp disposes and clears it, so SourceReader returns
    ''' Nothing outside a load.
    ''' </summary>
    Private io_svr As SeparatedValuesReader
#End Region

#Region "Public Properties"

    Protected MustOverride Function GetNewSeperatedValuesReader() As SeparatedValuesReader
#End Region

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)

        Me.ImportProperties = ImportProperties.StandardAll
    End Sub

#Region "Private Properties"
    Protected ReadOnly Property SourceReader() As SeparatedValuesReader
        Get
            Return io_svr
        End Get
    End Property

#End Region

    Protected MustOverride Sub ImportRow(ByVal ai_sourceRow As Integer)

    Protected Overridable Function IsSourceRowValid() As Boolean
        Return True
    End Function

    Protected Overridable Function GetMaxRow() As Integer
        Return -1
    End Function

    Public Overrides Function LoadSource() As Long

        Me.GetMaxRow()

        Me.io_svr = Me.GetNewSeperatedValuesReader()
        Try
            Dim li_sourceRow As Integer
            Dim li_nextRecordToTick As Integer = 1
            While (Not Me.StopRequested AndAlso Me.io_svr.Read)
                ' Checked against the row the reader has just moved to, so a subclass can skip it
                ' before any report row is created.
                If Me.IsSourceRowValid Then
                    li_sourceRow = Me.SourceReport.InsertRow()
                    Me.OnSourceRetrieved("Loading " & li_sourceRow & "...")
                    Me.ImportRow(li_sourceRow)
                    Me.OnSourceRowRetrieved(li_sourceRow)
                    li_nextRecordToTick = li_nextRecordToTick + 1
                End If
            End While

            ' Passes the last inserted report row number, or 0 when no row was accepted.
            Me.OnSourceEndRetrieved(li_sourceRow)
        Finally
            Me.CleanUp()
        End Try

        Return 1
    End Function

    ''' <summary>
    ''' Reached from LoadSource's Finally block only after the reader was created, so io_svr is set
    ''' on that path.
    ''' </summary>
    Protected Overridable Sub CleanUp()
        Me.io_svr.Dispose()
        Me.io_svr = Nothing
    End Sub

End Class
