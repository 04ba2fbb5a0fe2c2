' Wraps a caught exception and, on first evaluation, turns it into a string dictionary of
' type-specific details, a Critical or Friendly classification and an optional message for the
' user. The constructor or GetNewErrorObject stores the exception. EvaluateException reads it once
' and caches the result behind a flag. ToString calls EvaluateException lazily before printing the
' details and any solution entries. Any handler attached to the shared ShowErrorDialog event
' receives dialog requests raised by every instance.
Namespace ErrorHandler
Public Class ErrorObject

#Region "Private Variables"
    ''' <summary>
    ''' EvaluateException fills only is_detailedErrorMessage, so the description, advice,
    ''' stack-trace and comment fields keep whatever callers assign through their properties.
    ''' </summary>
    Private is_errorDescription As String
    Private is_whatToDoMessage As String
    Private is_stackTrace As String
    Private is_detailedErrorMessage As String
    Private io_type As ErrorType
    Private io_style As HandlerStyle
    ''' <summary>
    ''' EvaluateException replaces this dictionary wholesale, so this empty one is only what callers
    ''' see before the first evaluation.
    ''' </summary>
    Private io_exceptionDetails As New Dictionary(Of String, String)
    Private is_comments As String
    ''' <summary>
    ''' Set from the local clock when the object is constructed, so it records when the error was
    ''' wrapped rather than when it was evaluated or shown.
    ''' </summary>
    Private io_currentTime As DateTime = Now
    Private _ex As Exception
    ''' <summary>
    ''' Set only after EvaluateException finishes. Changing ExceptionObject does not clear it, so a
    ''' replaced exception needs EvaluateException(True).
    ''' </summary>
    Private _exceptionEvaludated As Boolean
#End Region

#Region "Events"
    ''' <summary>
    ''' Shared, so a handler attached once receives requests from every ErrorObject, with the
    ''' raising instance as sender.
    ''' </summary>
    Public Shared Event ShowErrorDialog As EventHandler(Of ShowErrorDialogEventArgs)
#End Region

#Region "Enums"
    ''' <summary>
    ''' Critical is the first member and so the default before evaluation. Evaluation starts from
    ''' Critical and switches to Friendly only in the recognised cases below or when inspecting the
    ''' exception itself throws.
    ''' </summary>
    Enum ErrorType
        Critical
        Friendly
    End Enum

    ''' <summary>
    ''' Silent is the default value, but every completed evaluation sets ShowDialog, overwriting any
    ''' style assigned earlier.
    ''' </summary>
    Enum HandlerStyle
        Silent
        ShowDialog
    End Enum
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Callers must pass a real exception, because EvaluateException reads its Message and Source
    ''' before its Try block.
    ''' </summary>
    Public Sub New(ex As Exception)
        SolutionDetails = New Dictionary(Of String, String)
        _ex = ex
    End Sub
#End Region

#Region "Visible Methods"
    ''' <summary>
    ''' Equivalent to the constructor; no evaluation happens until EvaluateException or ToString is
    ''' called.
    ''' </summary>
    Public Shared Function GetNewErrorObject(ex As Exception) As ErrorObject
        Return New ErrorObject(ex)
    End Function

    ''' <summary>
    ''' Passes this instance both as sender and inside the event arguments, so handlers can reach
    ''' the object either way.
    ''' </summary>
    Protected Sub OnShowErrorDialog()
        RaiseEvent ShowErrorDialog(Me, New ShowErrorDialogEventArgs(Me))
    End Sub


    Public Sub EvaluateException()
        EvaluateException(False)
    End Sub

    ''' <summary>
    ''' Builds a fresh details dictionary on every run, so forcing a refresh after changing
    ''' ExceptionObject gives a consistent result instead of adding to old entries.
    ''' </summary>
    Public Sub EvaluateException(forceRefresh As Boolean)
        If _exceptionEvaludated And (Not forceRefresh) Then Exit Sub

        Dim errorDetails As New Dictionary(Of String, String)
        Dim errType As ErrorType
        Dim errMsg As String = ""

        errorDetails = New Dictionary(Of String, String)
        ' Message and Source are always the first two keys. Branches below must not Add them
        ' again, because Dictionary.Add throws on a duplicate key; the PowerBuilder branch uses
        ' the indexer to overwrite Message instead.
        errorDetails.Add("Message", _ex.Message)
        errorDetails.Add("Source", _ex.Source)

        errType = ErrorType.Critical

        ' Branches are tried in order and only the first matching type runs. For example,
        ' InitialisationException inherits ApplicationException and lands in the Friendly branch
        ' near the end. NotSupportedInVersionException falls through to the plain Exception branch
        ' and stays Critical. Anything thrown while reading properties here is caught below,
        ' keeping the keys added before it.
        Try
            'Evaluate type of exception
            If TypeOf _ex Is IndexOutOfRangeException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Net.WebException Then
                Dim ex As System.Net.WebException = CType(_ex, System.Net.WebException)
                ' Numeric properties like this status code are stored in string form, since every
                ' dictionary value is a String.
                errorDetails.Add("Status", CInt(ex.Status))
                If ex.Response IsNot Nothing Then
                    errorDetails.Add("ContentLength", ex.Response.ContentLength)
                    ' FTP responses skip the content-type entry; every other response records it.
                    If Not (TypeOf ex.Response Is System.Net.FtpWebResponse) Then
                        errorDetails.Add("ContentType", ex.Response.ContentType)
                    End If
                    errorDetails.Add("IsFromCache", ex.Response.IsFromCache)
                    errorDetails.Add("IsMutuallyAuthenticated", ex.Response.IsMutuallyAuthenticated)
                    If ex.Response.ResponseUri IsNot Nothing Then
                        errorDetails.Add("ResponseUri.OriginalString", ex.Response.ResponseUri.OriginalString)
                        errorDetails.Add("ResponseUri.PathAndQuery", ex.Response.ResponseUri.PathAndQuery)
                        errorDetails.Add("ResponseUri.Port", ex.Response.ResponseUri.Port)
                        errorDetails.Add("ResponseUri.AbsolutePath", ex.Response.ResponseUri.AbsolutePath)
                        errorDetails.Add("ResponseUri.AbsoluteUri", ex.Response.ResponseUri.AbsoluteUri)
                    End If
                End If
            ElseIf TypeOf _ex Is System.Security.VerificationException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Reflection.AmbiguousMatchException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Reflection.ReflectionTypeLoadException Then
                Dim ex As System.Reflection.ReflectionTypeLoadException = CType(_ex, System.Reflection.ReflectionTypeLoadException)
                ' Joins each loader exception and each type on its own line, so one entry can hold
                ' many lines.
                errorDetails.Add("Loader Exceptions", String.Join(Of Exception)(vbCrLf, ex.LoaderExceptions))
                errorDetails.Add("Types", String.Join(Of Type)(vbCrLf, ex.Types))
            ElseIf TypeOf _ex Is System.Threading.AbandonedMutexException Then
                Dim ex As System.Threading.AbandonedMutexException = CType(_ex, System.Threading.AbandonedMutexException)
                errorDetails.Add("Mutex", ex.Mutex.ToString)
                errorDetails.Add("MutexIndex", ex.MutexIndex)
            ElseIf TypeOf _ex Is System.Threading.SynchronizationLockException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Threading.ThreadAbortException Then
                Dim ex As System.Threading.ThreadAbortException = CType(_ex, System.Threading.ThreadAbortException)
                ' Convert.ToString turns a Nothing state into an empty string instead of throwing.
                errorDetails.Add("Exception State", Convert.ToString(ex.ExceptionState))
            ElseIf TypeOf _ex Is System.Threading.ThreadInterruptedException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Threading.ThreadStateException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Threading.ThreadStartException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Threading.SemaphoreFullException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Runtime.Remoting.RemotingException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Runtime.Remoting.ServerException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Resources.MissingManifestResourceException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Resources.MissingSatelliteAssemblyException Then
                Dim ex As System.Resources.MissingSatelliteAssemblyException = CType(_ex, System.Resources.MissingSatelliteAssemblyException)
                errorDetails.Add("Culture Name", ex.CultureName)
            ElseIf TypeOf _ex Is System.Security.Policy.PolicyException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Security.Principal.IdentityNotMappedException Then
                Dim ex As System.Security.Principal.IdentityNotMappedException = CType(_ex, System.Security.Principal.IdentityNotMappedException)
                errorDetails.Add("Unmapped Identities", String.Join(Of System.Security.Principal.IdentityReference)(vbCrLf, ex.UnmappedIdentities))
            ElseIf TypeOf _ex Is System.IO.IOException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.IO.InvalidDataException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.IO.InternalBufferOverflowException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Security.Cryptography.CryptographicException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.ComponentModel.LicenseException Then
                Dim ex As System.ComponentModel.LicenseException = CType(_ex, System.ComponentModel.LicenseException)
                errorDetails.Add("Licence Type", ex.LicensedType.ToString)
            ElseIf TypeOf _ex Is System.ComponentModel.WarningException Then
                Dim ex As System.ComponentModel.WarningException = CType(_ex, System.ComponentModel.WarningException)
                errorDetails.Add("Help Topic", ex.HelpTopic)
                errorDetails.Add("Help URL", ex.HelpUrl)
            ElseIf TypeOf _ex Is System.Configuration.ConfigurationException Then
                Dim ex As System.Configuration.ConfigurationException = CType(_ex, System.Configuration.ConfigurationException)
                errorDetails.Add("Bare Message", ex.BareMessage)
                errorDetails.Add("Filename", ex.Filename)
                errorDetails.Add("Line Number", ex.Line)

            ElseIf TypeOf _ex Is System.Data.DataException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Data.DBConcurrencyException Then
                Dim ex As System.Data.DBConcurrencyException = CType(_ex, System.Data.DBConcurrencyException)
                errorDetails.Add("Row Error", ex.Row.RowError)
                errorDetails.Add("Row Count", ex.RowCount)
            ElseIf TypeOf _ex Is System.Data.OperationAbortedException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Xml.XmlException Then
                Dim ex As System.Xml.XmlException = CType(_ex, System.Xml.XmlException)
                errorDetails.Add("Line Number", ex.LineNumber)
                errorDetails.Add("Line Position", ex.LinePosition)
                errorDetails.Add("Source URI", ex.SourceUri)
            ElseIf TypeOf _ex Is System.Xml.XPath.XPathException Then
                'No Additional Information
            ElseIf TypeOf _ex Is System.Xml.Xsl.XsltException Then
                Dim ex As System.Xml.Xsl.XsltException = CType(_ex, System.Xml.Xsl.XsltException)
                errorDetails.Add("Line Number", ex.LineNumber)
                errorDetails.Add("Line Position", ex.LinePosition)
            ElseIf TypeOf _ex Is System.Xml.Schema.XmlSchemaException Then
                Dim ex As System.Xml.Schema.XmlSchemaException = CType(_ex, System.Xml.Schema.XmlSchemaException)
                errorDetails.Add("Line Number", ex.LineNumber)
                errorDetails.Add("Line Position: ", ex.LinePosition)
                errorDetails.Add("Source URI: ", ex.SourceUri)
            ElseIf TypeOf _ex Is Sybase.DataWindow.ChildNotFoundException Then
                Dim ex As Sybase.DataWindow.ChildNotFoundException = CType(_ex, Sybase.DataWindow.ChildNotFoundException)
                errorDetails.Add("Child Name", ex.ChildName)
                errorDetails.Add("Param Name", ex.ParamName)
            ElseIf TypeOf _ex Is Sybase.DataWindow.DataWindowLoadFailedException Then
                Dim ex As Sybase.DataWindow.DataWindowLoadFailedException = CType(_ex, Sybase.DataWindow.DataWindowLoadFailedException)
                errorDetails.Add("DataWindow Object", ex.DataWindowObject)
            ElseIf TypeOf _ex Is Sybase.DataWindow.DataWindowNotCreatedException Then
                'No Additional Information
            ElseIf TypeOf _ex Is Sybase.DataWindow.DataWindowServerLoadFailedException Then
                'No Additional Information
            ElseIf TypeOf _ex Is Sybase.DataWindow.TransactionException Then
                Dim ex As Sybase.DataWindow.TransactionException = CType(_ex, Sybase.DataWindow.TransactionException)
                errorDetails.Add("SQL DB Code", ex.SqlDbCode)
                errorDetails.Add("SQL Error Text", ex.SqlErrorText)
            ElseIf TypeOf _ex Is Sybase.DataWindow.DbErrorException Then
                Try
                    Dim ex As Sybase.DataWindow.DbErrorException = CType(_ex, Sybase.DataWindow.DbErrorException)
                    errorDetails.Add("Buffer", ex.Buffer)
                    errorDetails.Add("Row Number", ex.RowNumber)
                    errorDetails.Add("SQL DB Code", ex.SqlDbCode)
                    errorDetails.Add("SQL Error Text", ex.SqlErrorText)
                    errorDetails.Add("SQL Syntax", ex.SqlSyntax)
                    ' Known SQL codes become Friendly errors with a readable message; any other
                    ' code keeps the Critical default and leaves errMsg empty.
                    Select Case ex.SqlDbCode
                        Case -121
                            errType = ErrorType.Friendly
                            Try
                                ' Takes element 1 of the split error text and keeps what follows
                                ' its last ']'. If that element is "[A][B] No permission", the
                                ' message is " No permission". With no ']', LastIndexOf gives -1
                                ' and the whole element is kept. Text with no element 1 throws,
                                ' and the fixed permission message is used instead.
                                Dim sState As String = ex.SqlErrorText.Split(vbCrLf)(1)
                                errMsg = sState.Substring(sState.LastIndexOf("]") + 1)
                            Catch subEx As Exception
                                errMsg = "You do not have permission to update this table."
                            End Try
                        Case -193
                            errType = ErrorType.Friendly
                            errMsg = "Unable to save because the primary key is not unique."
                        Case -195
                            errType = ErrorType.Friendly
                            ' Expects at least four ']'-separated pieces with a quoted name in the
                            ' fourth. For "[a][b][c] Column 'Name' cannot be null", piece 3 is "
                            ' Column 'Name' cannot be null", and splitting that on quotes gives
                            ' "Name" at index 1. Too few pieces throws, which the Catch below
                            ' turns back into Critical with an empty message.
                            Dim lsaError As String() = Split(ex.SqlErrorText, "]")
                            lsaError = Split(lsaError(3), "'")
                            errMsg = "Unable to save.  Field """ & lsaError(1) & """ is a required field."
                        Case -198
                            errType = ErrorType.Friendly
                            errMsg = "Cannot save changes due to database integrity constraints."
                        Case -308
                            errType = ErrorType.Friendly
                            errMsg = "Connection to the database has been lost.  Please restart the application and try again."
                    End Select

                Catch procEx As Exception
                    ' Any failure reading the DataWindow properties or parsing the text drops a
                    ' Friendly classification, while the keys already added stay in the
                    ' dictionary.
                    errType = ErrorType.Critical
                End Try
            ElseIf TypeOf _ex Is Sybase.DataWindow.InvalidColumnException Then
                Dim ex As Sybase.DataWindow.InvalidColumnException = CType(_ex, Sybase.DataWindow.InvalidColumnException)
                errorDetails.Add("Actual Value", ex.ActualValue.ToString)
                errorDetails.Add("Column Name", ex.ColumnName)
                errorDetails.Add("Column Number", ex.ColumnNumber)
                errorDetails.Add("Param Name", ex.ParamName)
            ElseIf TypeOf _ex Is Sybase.DataWindow.InvalidExpressionException Then
                Dim ex As Sybase.DataWindow.InvalidExpressionException = CType(_ex, Sybase.DataWindow.InvalidExpressionException)
                errorDetails.Add("Expression", ex.Expression)
                errorDetails.Add("Param Name", ex.ParamName)
            ElseIf TypeOf _ex Is Sybase.DataWindow.InvalidRowNumberException Then
                Dim ex As Sybase.DataWindow.InvalidRowNumberException = CType(_ex, Sybase.DataWindow.InvalidRowNumberException)
                errorDetails.Add("Actual Value", ex.ActualValue.ToString)
                errorDetails.Add("Param Name", ex.ParamName)
                errorDetails.Add("Row Number", ex.RowNumber)
            ElseIf TypeOf _ex Is Sybase.DataWindow.MethodFailureException Then
                Dim ex As Sybase.DataWindow.MethodFailureException = CType(_ex, Sybase.DataWindow.MethodFailureException)
                ' Only this exact text is recognised; any other wording records the return code
                ' and stays Critical.
                If ex.Message = "Create did not complete successfully, the error message is : DataWindow syntax has incorrect release number." Then
                    errType = ErrorType.Friendly
                    errMsg = "Unable to load report. The report is not compatible with this version."
                Else
                    errorDetails.Add("Return Code", ex.ReturnCode)
                End If
            ElseIf TypeOf _ex Is Sybase.DataWindow.TransactionException Then
                Dim ex As Sybase.DataWindow.TransactionException = CType(_ex, Sybase.DataWindow.TransactionException)
                errorDetails.Add("SQL DB Code", ex.SqlDbCode)
                errorDetails.Add("SQL Error Text", ex.SqlErrorText)
            ElseIf TypeOf _ex Is Sybase.PowerBuilder.PBRuntimeErrorE Then
                Dim ex As Sybase.PowerBuilder.PBRuntimeErrorE = CType(_ex, Sybase.PowerBuilder.PBRuntimeErrorE)
                errorDetails.Add("PB Exception Text", ex.E.Text)

                ' Trim of Nothing or whitespace gives an empty string. A blank .NET message is
                ' then replaced by the PowerBuilder text in both the details and errMsg, and the
                ' type stays Critical.
                If Trim(ex.Message) = "" Then
                    errorDetails("Message") = ex.E.Text
                    errMsg = ex.E.Text
                End If

            ElseIf TypeOf _ex Is System.InvalidOperationException Then
                Dim ex As System.InvalidOperationException = CType(_ex, System.InvalidOperationException)
                ' Both texts must match exactly. Exit Try continues after End Try, and any other
                ' message keeps the Critical default with no extra details.
                If ex.Message = "DataStore is not updateable." Or ex.Message = "DataWindow is not updateable." Then
                    errMsg = "Unable to save changes, please check the report is updateable."
                    errType = ErrorType.Friendly
                    Exit Try
                End If

            ElseIf TypeOf _ex Is ApplicationException Then
                ' Treats the exception's own message as ready for the user, which covers
                ' InitialisationException and any other ApplicationException subclass not matched
                ' earlier.
                errType = ErrorType.Friendly
                errMsg = _ex.Message
            ElseIf TypeOf _ex Is Exception Then
                'No Additional Information
            End If
        Catch ex As Exception
            ' Reached when inspecting the exception throws. The result is Friendly with a fixed
            ' explanatory message, and the keys gathered before the failure are kept.
            errType = ErrorType.Friendly
            errMsg = "An error occured while parsing the exception. This is quite unlikely to happen and has previously been caused by a dll trying to load the powerbuilder 11.5 dlls."
        End Try

        ' Results are written only after classification, so an unmatched exception leaves
        ' DetailedErrorMessage as an empty string rather than Nothing.
        DetailedErrorMessage = errMsg
        io_type = errType
        io_style = HandlerStyle.ShowDialog
        ' Replacing the dictionary instead of merging means a reference taken from
        ' ExceptionDetails earlier does not see these keys. It also keeps the Stack Trace Add
        ' below from meeting a key from a previous run.
        ExceptionDetails = errorDetails
        ' Stack Trace is always added after every other key; the StackTrace property is a separate
        ' field and is not filled from it.
        ExceptionDetails.Add("Stack Trace", _ex.StackTrace)

        ' Set last, so if anything above escapes, the next call evaluates again.
        _exceptionEvaludated = True

    End Sub

#End Region

#Region "Public Properties"
    Public Property Comments As String
        Get
            Return is_comments
        End Get
        Set(value As String)
            is_comments = value
        End Set
    End Property

    Public Property DetailedErrorMessage As String
        Get
            Return is_detailedErrorMessage
        End Get
        Set(ByVal value As String)
            is_detailedErrorMessage = value
        End Set
    End Property

    Public Property ErrorDescription As String
        Get
            Return is_errorDescription
        End Get
        Set(value As String)
            is_errorDescription = value
        End Set
    End Property

    Public Property StackTrace As String
        Get
            Return is_stackTrace
        End Get
        Set(value As String)
            is_stackTrace = value
        End Set
    End Property

    ''' <summary>
    ''' Setting a new exception neither re-runs nor resets evaluation; call EvaluateException(True)
    ''' to rebuild the details for it.
    ''' </summary>
    Public Property ExceptionObject As Exception
        Get
            Return _ex
        End Get
        Set(value As Exception)
            _ex = value
        End Set
    End Property

    Public Property Style As HandlerStyle
        Get
            Return io_style
        End Get
        Set(ByVal value As HandlerStyle)
            io_style = value
        End Set
    End Property

    Public Property Type As ErrorType
        Get
            Return io_type
        End Get
        Set(ByVal value As ErrorType)
            io_type = value
        End Set
    End Property

    Public Property WhatToDoMessage As String
        Get
            Return is_whatToDoMessage
        End Get
        Set(value As String)
            is_whatToDoMessage = value
        End Set
    End Property

    Public Property CurrentTime As DateTime
        Get
            Return io_currentTime
        End Get
        Set(ByVal value As DateTime)
            io_currentTime = value
        End Set
    End Property

    ''' <summary>
    ''' Returns whichever dictionary was last assigned, and EvaluateException assigns a new one on
    ''' every run.
    ''' </summary>
    Public Property ExceptionDetails As Dictionary(Of String, String)
        Get
            Return io_exceptionDetails
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            io_exceptionDetails = value
        End Set
    End Property

    ''' <summary>
    ''' SolutionDetails starts as an empty dictionary from the constructor, and ToString prints both
    ''' only when SolutionID is non-empty.
    ''' </summary>
    Public Property SolutionID As String

    Public Property SolutionDetails As Dictionary(Of String, String)
#End Region

#Region "Overrides"
    Public Overrides Function ToString() As String
        ' Evaluates lazily so printing an unevaluated object still shows its details; an already
        ' evaluated object is not refreshed.
        If Not _exceptionEvaludated Then EvaluateException()

        Dim sbdString As New System.Text.StringBuilder
        Dim kvp As KeyValuePair(Of String, String)

        ' Each entry prints as a key line, a value line and a blank separator line.
        For Each kvp In ExceptionDetails
            sbdString.AppendLine(kvp.Key)
            sbdString.AppendLine(kvp.Value)
            sbdString.AppendLine()
        Next

        ' In Visual Basic, Nothing compares equal to "", so an unset SolutionID skips the whole
        ' solution section.
        If SolutionID <> "" Then
            sbdString.AppendLine("Solution ID: ")
            sbdString.AppendLine(SolutionID)
            sbdString.AppendLine()

            For Each kvp In SolutionDetails
                sbdString.AppendLine(kvp.Key)
                sbdString.AppendLine(kvp.Value)
                sbdString.AppendLine()
            Next
        End If


        Return sbdString.ToString()
    End Function
#End Region


End Class
End Namespace
