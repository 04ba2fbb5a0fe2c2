' Manages the OleDb connection to the source accounts database. GetConnectionString builds the
' provider string once from the stored connection parameters and caches it in _connString; it uses
' GetOperaDataPath to pull out the value that follows sourcedb=. Connect puts that string on a
' Transaction and connects, and it treats an already-connected transaction as success. It then
' runs a report from the project resources on that transaction to set connection options.
' GetNewTransactionObject creates OperaTransaction instances, which rewrite SQL for the operating
' company.
Imports WeldaVan.Database
Imports WeldaVan.Core
Imports WeldaVan.DataWindow


Public Class OperaDBConnection
    Inherits ConnectionManager

    Friend Const LOG_SECTION As String = "operadbconnection"
    ''' <summary>
    ''' Nothing until GetConnectionString first runs. After that it holds the built provider string
    ''' or, if building failed, the raw connection parameters.
    ''' </summary>
    Private _connString As String

    Public Sub New(ByVal connectionName As String, ByVal app As App, ByVal connectionFactory As ConnectionFactory)
        MyBase.New(connectionName, app, connectionFactory)
        ' Both constructors select OleDb, which matches the DbmsType that Connect sets on the
        ' transaction.
        SetConnectionMethod(ConnectionMethod.OleDb)
    End Sub
    Public Sub New(ByVal operatingCompany As String, ByVal connectionModule As Database.ConnectionModule, ByVal app As App, ByVal connectionFactory As ConnectionFactory)
        MyBase.New(operatingCompany, connectionModule, app, connectionFactory)
        SetConnectionMethod(ConnectionMethod.OleDb)
    End Sub

    Friend Function GetOperaDataPath() As String
        Dim li_start As Integer
        Dim li_end As Integer
        Dim ls_dbms As String
        Dim ls_connString As String

        ' Expects the raw parameters, which GetConnectionString caches just before it calls this
        ' method.
        ls_connString = GetConnectionString()

        AppObject.GetLogger().WriteLine("Original CRM Connection string is: " & ls_connString, LOG_SECTION)

        ' The key match ignores case. The value starts 9 characters after the match, which is the
        ' length of sourcedb=.
        li_start = ls_connString.ToLower.IndexOf("sourcedb=")
        AppObject.GetLogger.WriteLine("Start of source db: " & li_start, LOG_SECTION)

        li_end = ls_connString.IndexOf(";", li_start + 1)
        AppObject.GetLogger.WriteLine("End of source DB using ';' :" & li_end, LOG_SECTION)

        If li_end < 0 Then
            AppObject.GetLogger.WriteLine("the source DB does not have an ; at the end.. look for apostrophe instead.", LOG_SECTION)
            Dim li_search As Integer = li_start + 1
            ' When the value opens with an apostrophe, the closing search starts after that
            ' apostrophe so it is not taken as the end. Example: with sourcedb='abc', the start is
            ' 0 and char 9 is the quote, so the search begins at 10 and finds the end at 13.
            If li_start >= 0 AndAlso ls_connString.Length > li_start + 9 AndAlso ls_connString.Chars(li_start + 9) = "'"c Then li_search = li_start + 10
            li_end = ls_connString.IndexOf("'", li_search)

            AppObject.GetLogger.WriteLine("End of source DB using an apostrophe :" & li_end, LOG_SECTION)

        End If

        If li_start < 0 OrElse li_end < 0 Then
            Throw New ApplicationException("The connection parameters for Opera are not in the expected format to locate the source db. It is looking for 'sourcedb=' and then ';'.")
        End If

        ' Takes the text between the key and the terminator. In the apostrophe example the length
        ' is 13-0-9=4, which gives 'abc with its opening quote kept and no closing quote.
        ls_dbms = ls_connString.Substring(li_start + 9, li_end - li_start - 9)

        ' Remove any leading or trailing " or ';
        If ls_dbms.Substring(0, 1) = """" Then ls_dbms = ls_dbms.Substring(1)
        If ls_dbms.Substring(ls_dbms.Length - 1) = """" Then ls_dbms = ls_dbms.Substring(0, ls_dbms.Length - 1)
        ' After any double quotes are stripped, the value is always wrapped in single quotes. Both
        ' abc and the 'abc from the example come out as 'abc'.
        If ls_dbms.Substring(0, 1) <> "'" Then ls_dbms = "'" + ls_dbms
        If ls_dbms.Substring(ls_dbms.Length - 1) <> "'" Then ls_dbms += "'"

        Return ls_dbms

    End Function

    Public Overrides Function GetConnectionString() As String
        If _connString Is Nothing Then
            ' Assigning the raw parameters before calling GetOperaDataPath is required. That
            ' method calls back into this one, and because the field is now set, the call returns
            ' the parameters instead of recursing.
            _connString = GetSystem().GetConnectionParameters(ConnectionName)

            Try
                Dim ls_dpmsPath As String = GetOperaDataPath()

                If ls_dpmsPath = "" Then
                    Throw New Exception("Failed to get opera data path from connection parameters")
                End If

                ' Replaces the cached parameters with a vfpoledb provider string that gives the
                ' extracted path under both the DataSource and Data Source keys.
                _connString = "Provider='vfpoledb'; DataSource=" & ls_dpmsPath & "; Data Source=" & ls_dpmsPath
            Catch ex As Exception
                ' The error is shown in a message box and swallowed, so the raw parameters stay
                ' cached and are returned on this call and on every later call.
                MsgBox(ex.Message)
            End Try
        End If

        Return _connString
    End Function

    Public Overrides Function Connect(ByVal ao_transaction As Transaction) As Long
        ' DbParameter is taken from GetConnectionString, so every Connect reuses the single cached
        ' string.
        ao_transaction.Dbms = Sybase.DataWindow.DbmsType.OleDb
        ao_transaction.DbParameter = GetConnectionString()

        AppObject.GetLogger.WriteLine("DB Connection: " & ao_transaction.DbParameter, LOG_SECTION)

        Try
            AppObject.GetLogger.WriteLine("Connect, about to connect.", LOG_SECTION)
            ao_transaction.Connect()
            AppObject.GetLogger.WriteLine("Connect, Transaction :" & ao_transaction.Name & " is connected without error", LOG_SECTION)

        Catch e As InvalidOperationException
            ' An InvalidOperationException whose message exactly matches the already-connected
            ' text is logged and ignored. Any other one is rethrown, and every other exception
            ' propagates unchanged.
            AppObject.GetLogger.WriteLine("Connect, Invalid Operation Exception: " & vbNewLine & WeldaVan.ErrorHandler.ErrorObject.GetNewErrorObject(e).ToString, LOG_SECTION)
            'if its already connected, then its fine so continue.
            If e.Message = "Transaction is already connected." Then
            Else
                Throw e
            End If
        Catch ex As Sybase.DataWindow.TransactionException
            Throw
        Catch ex As Exception
            Throw
        End Try

        ' Success is judged by the transaction's own state rather than by the absence of an
        ' exception, so the already-connected case also reaches this branch and returns 1.
        If ao_transaction.IsConnected Then
            SetIsConnected(True)

            'Set strict updates to be off. This controls the definition of swl reports.
            Using ld_report As New DataStore
                AppObject.GetLogger.WriteLine("DbParameter: " & ao_transaction.DbParameter, LOG_SECTION)
                ' Builds a throwaway DataStore from the resource syntax and retrieves it on this
                ' transaction, so its statement runs on the new connection.
                ld_report.Create(My.Resources.SetConnectionOptionsReportSyntax)
                ld_report.FixedTransaction = True
                ld_report.SetTransaction(ao_transaction)
                ld_report.Retrieve()
            End Using
            Return 1
        Else
            ' Callers receive 1 for connected and -200 when the transaction reports that it is not
            ' connected.
            Return -200
        End If

    End Function

    Protected Overrides Function GetNewTransactionObject(appObject As App) As Transaction
        Return New OperaTransaction(appObject)
    End Function

    Public Overrides Function TranslateSql(ByVal sql As String) As String
        ' Assumes that a CRLF sits inside a single-quoted literal, and splits it into char
        ' function calls joined with +. Example: 'a<CRLF>b' becomes 'a' + {fn char(13)} + {fn
        ' char(10)} + 'b'.
        Return Replace(sql, vbCrLf, "' + {fn char(13)} + {fn char(10)} + '")
    End Function
End Class
