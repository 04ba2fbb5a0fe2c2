' Rewrites SQL Server-style command text into another SQL dialect before it runs over ODBC, and
' wraps an ODBC connection and its commands so that the rewrite happens at execution.
' AccessDbConnection hands out AccessCommand objects. Each AccessCommand keeps the caller's text
' in CommandText, and on every ExecuteNonQuery, ExecuteScalar or ExecuteReader it writes the
' rewritten text into its inner OdbcCommand. Output parameters leave the inner command's
' collection for the duration of the run and go back afterwards. For a TRY/CATCH batch,
' ExecuteReader returns an in-memory table shaped by the CATCH select, holding one row when an
' ODBC error is raised and none otherwise.
Imports System.Data.Odbc
Imports System.Text.RegularExpressions

''' <summary>
''' Access Dimensions is a SQL Server database; its stand-in here is PostgreSQL (schema dbo, reached over ODBC). The
''' SQL Server syntax that 024 sends through an AccessConnection is rewritten into what PostgreSQL takes: names in
''' brackets, EXEC of a procedure (the stand-in's procedures are functions of text arguments: positional ones in one
''' array, named ones by name), SET XACT_ABORT, and a TRY/CATCH batch around an EXEC (its CATCH select becomes the
''' rows AccessCommand returns when the call fails; its SET of the output parameter to the return status is dropped).
''' String literals are left as they are.
''' </summary>
Friend Module AccessSqlServerSyntax

    Private Const Opt As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

    ''' <summary>
    ''' The order of steps matters: literals are hidden first so that no later pattern matches
    ''' inside them, then brackets and the TRY/CATCH wrapper are stripped, then SET XACT_ABORT and
    ''' EXEC are translated, and the literals are restored last. A null text returns Nothing.
    ''' </summary>
    Public Function Rewrite(sql As String) As String
        If sql Is Nothing Then Return Nothing
        Dim literals As New List(Of String)
        ' Each quoted literal, where '' is an escaped quote, is replaced by a token made of
        ' ChrW(1), the literal's index in the literals list, and ChrW(1). For example, EXEC p
        ' 'a''b' becomes EXEC p followed by the token for index 0.
        Dim s As String = Regex.Replace(sql, "'(?:[^']|'')*'", Function(m)
                                                                   literals.Add(m.Value)
                                                                   Return ChrW(1) & (literals.Count - 1) & ChrW(1)
                                                               End Function)
        ' Only bracketed names made of word characters lose their brackets, so [dbo].[Orders]
        ' becomes dbo.Orders, while [Order Lines] stays unchanged because \w+ does not match the
        ' space.
        s = Regex.Replace(s, "\[(\w+)\]", "$1")
        ' Matches only when the whole text is a single BEGIN TRY ... END TRY BEGIN CATCH ... END
        ' CATCH batch, with an optional final semicolon. Group 1 is the TRY body; the CATCH part
        ' is discarded here and is read separately by CatchColumns.
        Dim tryCatch As Match = Regex.Match(s, "^\s*BEGIN\s+TRY\b(.*?)\bEND\s+TRY\s+BEGIN\s+CATCH\b.*?\bEND\s+CATCH\s*;?\s*$", Opt)
        If tryCatch.Success Then
            ' Removes declarations such as DECLARE @r int; or DECLARE @s varchar(10);, and
            ' assignments of the form SET ? = @r;, from the TRY body. This leaves the EXEC for the
            ' steps below.
            s = Regex.Replace(tryCatch.Groups(1).Value, "\bDECLARE\s+@\w+\s+\w+(\s*\(\s*\d+\s*\))?\s*;|\bSET\s+\?\s*=\s*@\w+\s*;", "", Opt)
        End If
        ' A text that is only SET XACT_ABORT ON or OFF becomes a query that returns no rows, so
        ' the command still runs but has no effect.
        s = Regex.Replace(s, "^\s*SET\s+XACT_ABORT\s+(ON|OFF)\s*;?\s*$", "select 1 where false", Opt)
        ' Group 1 is the procedure name, which may contain dots, and group 2 is the argument text.
        ' A leading @status = return assignment is accepted and dropped. The pattern matches only
        ' when the text, from start to end, is one EXEC statement.
        Dim exec As Match = Regex.Match(s, "^\s*EXEC(?:UTE)?\s+(?:@\w+\s*=\s*)?([\w.]+)\s*(.*?)\s*;?\s*$", Opt)
        If exec.Success Then
            Dim positional As New List(Of String), named As New List(Of String)
            For Each arg As String In SplitArguments(exec.Groups(2).Value)
                Dim n As Match = Regex.Match(arg, "^@(\w+)\s*=\s*(.+)$", Opt)
                If n.Success Then
                    ' A named argument becomes name => (value)::text with the name in lower case;
                    ' for example, @CustId = ? gives custid => (?)::text.
                    named.Add(n.Groups(1).Value.ToLowerInvariant() & " => (" & n.Groups(2).Value & ")::text")
                Else
                    positional.Add("(" & arg & ")::text")
                End If
            Next
            Dim args As New List(Of String)
            ' All positional arguments go into one text array, which is placed before any named
            ' arguments.
            If positional.Count > 0 Then args.Add("ARRAY[" & String.Join(", ", positional) & "]::text[]")
            args.AddRange(named)
            Dim name As String = exec.Groups(1).Value
            ' An unqualified procedure name gets the dbo schema, and a qualified name keeps its
            ' own schema.
            If Not name.Contains(".") Then name = "dbo." & name
            ' Worked example: EXEC GetOrder ?, 5, @Flag = 1 becomes select
            ' dbo.getorder(ARRAY[(?)::text, (5)::text]::text[], flag => (1)::text).
            s = "select " & name.ToLowerInvariant() & "(" & String.Join(", ", args) & ")"
        End If
        ' Puts each original literal back in place of its token, unchanged, including literals
        ' that sit inside arguments.
        Return Regex.Replace(s, ChrW(1) & "(\d+)" & ChrW(1), Function(m) literals(CInt(m.Groups(1).Value)))
    End Function

    ''' <summary>
    ''' Splits only at commas outside parentheses, so f(a, b), c gives two arguments. Commas inside
    ''' string literals are already hidden in tokens by Rewrite, and blank text gives an empty list.
    ''' </summary>
    Private Function SplitArguments(text As String) As List(Of String)
        Dim result As New List(Of String)
        Dim depth As Integer = 0, start As Integer = 0
        For i As Integer = 0 To text.Length - 1
            Select Case text(i)
                Case "("c : depth += 1
                Case ")"c : depth -= 1
                Case ","c
                    If depth = 0 Then
                        result.Add(text.Substring(start, i - start).Trim())
                        start = i + 1
                    End If
            End Select
        Next
        ' The piece after the last comma is added unless the whole text is blank, so a trailing
        ' comma, as in a, gives "a" and an empty last argument.
        If text.Trim().Length > 0 Then result.Add(text.Substring(start).Trim())
        Return result
    End Function

    ''' <summary>The columns the CATCH block of a TRY/CATCH batch selects (ERROR_NUMBER() as "x", ERROR_MESSAGE() as "y").</summary>
    Public Function CatchColumns(sql As String) As String()
        ' Recognises only a CATCH block whose first statement selects ERROR_NUMBER() and
        ' ERROR_MESSAGE() with aliases, quoted or unquoted. A null text is matched as empty, and
        ' any other shape returns Nothing.
        Dim c As Match = Regex.Match(If(sql, ""), "\bBEGIN\s+CATCH\s+SELECT\s+ERROR_NUMBER\s*\(\s*\)\s+as\s+""?(\w+)""?\s*,\s*ERROR_MESSAGE\s*\(\s*\)\s+as\s+""?(\w+)""?", Opt)
        If Not c.Success Then Return Nothing
        Return {c.Groups(1).Value, c.Groups(2).Value}
    End Function
End Module

''' <summary>An Access connection's own ODBC connection: its commands are rewritten by AccessSqlServerSyntax.</summary>
Friend Class AccessDbConnection
    Implements IDbConnection

    ''' <summary>
    ''' This is the wrapped ODBC connection: the members below forward to it, and
    ''' AccessCommand.Connection unwraps the wrapper to reach it.
    ''' </summary>
    Friend ReadOnly Inner As OdbcConnection

    Public Sub New(inner As OdbcConnection)
        Me.Inner = inner
    End Sub

    Public Property ConnectionString As String Implements IDbConnection.ConnectionString
        Get
            Return Inner.ConnectionString
        End Get
        Set(value As String)
            Inner.ConnectionString = value
        End Set
    End Property

    Public ReadOnly Property ConnectionTimeout As Integer Implements IDbConnection.ConnectionTimeout
        Get
            Return Inner.ConnectionTimeout
        End Get
    End Property

    Public ReadOnly Property Database As String Implements IDbConnection.Database
        Get
            Return Inner.Database
        End Get
    End Property

    Public ReadOnly Property State As ConnectionState Implements IDbConnection.State
        Get
            Return Inner.State
        End Get
    End Property

    Public Function BeginTransaction() As IDbTransaction Implements IDbConnection.BeginTransaction
        Return Inner.BeginTransaction()
    End Function

    Public Function BeginTransaction(il As IsolationLevel) As IDbTransaction Implements IDbConnection.BeginTransaction
        Return Inner.BeginTransaction(il)
    End Function

    Public Sub ChangeDatabase(databaseName As String) Implements IDbConnection.ChangeDatabase
        Inner.ChangeDatabase(databaseName)
    End Sub

    Public Sub Close() Implements IDbConnection.Close
        Inner.Close()
    End Sub

    Public Sub Open() Implements IDbConnection.Open
        Inner.Open()
    End Sub

    Public Function CreateCommand() As IDbCommand Implements IDbConnection.CreateCommand
        ' Every command made here is wrapped in an AccessCommand, which is where the rewrite is
        ' applied at execution time.
        Return New AccessCommand(Inner.CreateCommand())
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Inner.Dispose()
    End Sub
End Class

''' <summary>A command of an AccessDbConnection: its text is rewritten when it runs.</summary>
Friend Class AccessCommand
    Implements IDbCommand

    Friend ReadOnly Inner As OdbcCommand

    Public Sub New(inner As OdbcCommand)
        Me.Inner = inner
    End Sub

    ''' <summary>
    ''' Holds the caller's original text. The inner command receives the rewritten version only when
    ''' Run executes.
    ''' </summary>
    Public Property CommandText As String Implements IDbCommand.CommandText
    Public Property CommandTimeout As Integer Implements IDbCommand.CommandTimeout
        Get
            Return Inner.CommandTimeout
        End Get
        Set(value As Integer)
            Inner.CommandTimeout = value
        End Set
    End Property

    Public Property CommandType As CommandType Implements IDbCommand.CommandType
        Get
            Return Inner.CommandType
        End Get
        Set(value As CommandType)
            Inner.CommandType = value
        End Set
    End Property

    Public Property Connection As IDbConnection Implements IDbCommand.Connection
        Get
            Return Inner.Connection
        End Get
        Set(value As IDbConnection)
            ' Accepts either an AccessDbConnection, in which case its inner connection is used, or
            ' a plain OdbcConnection; any other type fails the cast. The getter returns the inner
            ' OdbcConnection, not the wrapper.
            Inner.Connection = If(TypeOf value Is AccessDbConnection, DirectCast(value, AccessDbConnection).Inner, DirectCast(value, OdbcConnection))
        End Set
    End Property

    Public ReadOnly Property Parameters As IDataParameterCollection Implements IDbCommand.Parameters
        Get
            Return Inner.Parameters
        End Get
    End Property

    Public Property Transaction As IDbTransaction Implements IDbCommand.Transaction
        Get
            Return Inner.Transaction
        End Get
        Set(value As IDbTransaction)
            ' The value must be an OdbcTransaction, such as the ones returned by
            ' AccessDbConnection.BeginTransaction.
            Inner.Transaction = DirectCast(value, OdbcTransaction)
        End Set
    End Property

    Public Property UpdatedRowSource As UpdateRowSource Implements IDbCommand.UpdatedRowSource
        Get
            Return Inner.UpdatedRowSource
        End Get
        Set(value As UpdateRowSource)
            Inner.UpdatedRowSource = value
        End Set
    End Property

    Public Sub Cancel() Implements IDbCommand.Cancel
        Inner.Cancel()
    End Sub

    Public Sub Prepare() Implements IDbCommand.Prepare
        Inner.Prepare()
    End Sub

    Public Function CreateParameter() As IDbDataParameter Implements IDbCommand.CreateParameter
        Return Inner.CreateParameter()
    End Function

    ''' <summary>
    ''' Runs the rewritten text. SQL Server's output parameters (a procedure's return status) have no marker in the
    ''' rewritten call: they are set aside while it runs and are in Parameters again afterwards.
    ''' </summary>
    Private Function Run(Of T)(execute As Func(Of T)) As T
        ' The rewrite is done again on every execution, always starting from the caller's
        ' CommandText.
        Inner.CommandText = AccessSqlServerSyntax.Rewrite(CommandText)
        Dim outputs As New List(Of OdbcParameter)
        ' Walks backwards so that RemoveAt never shifts an index that is still to be visited, and
        ' Insert(0) keeps the removed outputs in their original order. Input parameters stay where
        ' they are, so the positional ? markers still line up with them.
        For i As Integer = Inner.Parameters.Count - 1 To 0 Step -1
            If Inner.Parameters(i).Direction = ParameterDirection.Output Then
                outputs.Insert(0, Inner.Parameters(i))
                Inner.Parameters.RemoveAt(i)
            End If
        Next
        Try
            Return execute()
        Finally
            ' Runs in Finally, so the outputs return even when execution throws. They are appended
            ' after the inputs rather than at their former positions.
            For Each p As OdbcParameter In outputs
                Inner.Parameters.Add(p)
            Next
        End Try
    End Function

    Public Function ExecuteNonQuery() As Integer Implements IDbCommand.ExecuteNonQuery
        Return Run(Function() Inner.ExecuteNonQuery())
    End Function

    Public Function ExecuteScalar() As Object Implements IDbCommand.ExecuteScalar
        Return Run(Function() Inner.ExecuteScalar())
    End Function

    Public Function ExecuteReader() As IDataReader Implements IDbCommand.ExecuteReader
        Return ExecuteReader(CommandBehavior.Default)
    End Function

    ''' <summary>A TRY/CATCH batch whose call fails gives the rows of its CATCH select: the error's number and message.</summary>
    Public Function ExecuteReader(behavior As CommandBehavior) As IDataReader Implements IDbCommand.ExecuteReader
        ' Only text that CatchColumns recognises takes the error-table path; any other text gets
        ' an ordinary reader over the rewritten command.
        Dim catchColumns As String() = AccessSqlServerSyntax.CatchColumns(CommandText)
        If catchColumns Is Nothing Then Return Run(Function() Inner.ExecuteReader(behavior))
        Dim errors As New DataTable()
        ' The error number is typed Integer and the message String, and both columns are named by
        ' the CATCH select's aliases.
        errors.Columns.Add(catchColumns(0), GetType(Integer))
        errors.Columns.Add(catchColumns(1), GetType(String))
        Try
            ' The call is run as a non-query, so any rows it might produce are not passed on.
            Run(Function() Inner.ExecuteNonQuery())
        Catch ex As OdbcException
            ' Only an OdbcException is caught, and other exceptions propagate. The first ODBC
            ' error supplies NativeError and Message; if the Errors list is empty, the row gets 0
            ' and the exception's own message.
            errors.Rows.Add(If(ex.Errors.Count > 0, ex.Errors(0).NativeError, 0), If(ex.Errors.Count > 0, ex.Errors(0).Message, ex.Message))
        End Try
        ' On success the reader covers an empty two-column table, and on an ODBC error it covers
        ' the single error row.
        Return errors.CreateDataReader()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Inner.Dispose()
    End Sub
End Class
