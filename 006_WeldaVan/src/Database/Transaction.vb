' Extends the DataWindow transaction with bookkeeping for its holder: a name, an in-use flag,
' flags for a dead connection and for destruction after use, and an operating company. Each change
' is logged when an App is present. Commit and Rollback clear the in-use flag after the database
' call, while ReleaseLock commits and leaves it set.
Imports WeldaVan.Configuration

Namespace Database
<LogSection>
Public Class Transaction
    Inherits Sybase.DataWindow.Transaction

    Private ib_inUse As Boolean = False
    Private ib_connectionDied As Boolean = False
    Private ib_destoryAfterUse As Boolean = False
    Private is_name As String = ""
    Private is_opco As String
    Private _app As App

    Private Shared ReadOnly LOG_SECTION As String = FileLogger.GetLogSectionClass

    Public Sub New(appObject As App)
        MyBase.New()
        ' Every transaction starts with a GUID name. The name is still empty at this point, so
        ' this first assignment is not logged as a change.
        Me.Name = Guid.NewGuid().ToString()
        Me._app = appObject
        If Me._app IsNot Nothing Then
            Me._app.GetLogger.WriteLine("Transaction: " & Me.Name & " created", LOG_SECTION)
        End If
    End Sub

    Public Property Name As String
        Get
            Return Me.is_name
        End Get
        Set(value As String)
            If Me.is_name <> "" Then
                If Me._app IsNot Nothing Then
                    Me._app.GetLogger.WriteLine("Transaction: " & Me.Name & " - Name Changed: " & value, LOG_SECTION)
                End If
            End If
            Me.is_name = value
        End Set
    End Property

    Public Property InUse As Boolean
        Get
            Return Me.ib_inUse
        End Get
        Set(value As Boolean)
            If Me._app IsNot Nothing Then
                ' Setting False also writes the current stack trace to the log.
                Me._app.GetLogger.WriteLine("Transaction: " & Me.Name & " - InUse Set: " & value & IIf(Not value, vbCrLf & My.Application.Info.StackTrace, ""), LOG_SECTION)
            End If
            Me.ib_inUse = value
        End Set
    End Property

    Public Property ConnectionDied As Boolean
        Get
            Return Me.ib_connectionDied
        End Get
        Set(value As Boolean)
            If Me._app IsNot Nothing Then
                ' The message is written for any value, including False.
                Me._app.GetLogger.WriteLine("Transaction: " & Me.Name & " - Connection Died", LOG_SECTION)
            End If
            Me.ib_connectionDied = value
        End Set
    End Property

    Public Property DestroyAfterUse As Boolean
        Get
            Return Me.ib_destoryAfterUse
        End Get
        Set(value As Boolean)
            If Me._app IsNot Nothing Then
                Me._app.GetLogger.WriteLine("Transaction: " & Me.Name & " - Destroy After Use: " & value, LOG_SECTION)
            End If
            ' A connected transaction is rolled back before the flag changes, which also sets
            ' InUse to False. An error with code -308 from that rollback is ignored.
            If MyBase.IsConnected Then
                Try
                    Me.Rollback()
                Catch ex As Sybase.DataWindow.TransactionException When ex.SqlDbCode = -308
                Catch ex As Sybase.DataWindow.DbErrorException When ex.SqlDbCode = -308
                End Try
            End If
            Me.ib_destoryAfterUse = value
        End Set
    End Property

    Public Sub Commit()
        MyBase.Commit()
        Me.InUse = False
    End Sub

    ''' <summary>
    ''' Commits but leaves InUse as it is, so the caller keeps holding the transaction.
    ''' </summary>
    Public Sub ReleaseLock()
        MyBase.Commit()
    End Sub

    Public Sub Rollback()
        Try
            MyBase.Rollback()
        Catch ex As Sybase.DataWindow.TransactionException When ex.SqlDbCode = 999 And ex.Message = "Rollback error."
        End Try
        Me.InUse = False
    End Sub

    Public Function GetOperatingCompany() As String
        Return Me.is_opco
    End Function

    Public Sub SetOperatingCompany(as_opco As String)
        Me.is_opco = as_opco
    End Sub

    ''' <summary>
    ''' Returns the SQL text unchanged; subclasses can override it to rewrite the text per operating
    ''' company.
    ''' </summary>
    Public Overridable Function AdjustSqlSyntaxForOperatingCompany(as_SqlSyntax As Object) As String
        Return CStr(as_SqlSyntax)
    End Function
End Class
End Namespace
