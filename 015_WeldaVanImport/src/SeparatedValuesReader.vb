Imports System.Collections.Generic
Imports System.Text
Imports System.IO
Imports System.Data
Imports WeldaVan.Configuration

''' <summary>
''' Reads separated values text files through the IDataReader interface
''' </summary>
''' <remarks></remarks>
Public Class SeparatedValuesReader
	Inherits BaseObject
	Implements IDataReader
#Region " Local Variables "
	Private Const LOG_SECTION As String = "separatedvaluesreader"
	Private Const LOG_SECTION_VERBOSE As String = LOG_SECTION & "_verbose"
	''' <summary>
	''' Read once per instance; when the verbose section is off, whole line contents are not logged.
	''' </summary>
	Private LOG_ENABLED_VERBOSE As Boolean = FileLogger.SectionEnabled(LOG_SECTION_VERBOSE)

	' The reader state
    Private Enum CsvReaderState
        ReadHeaders	' We can use the first line as headers
        GuessedHeaders	' We guessed the headers - we need to return this line as data
        ReadLine	' This is a normal readline
    End Enum

	' The text stream (tab-delimited)
    Private co_reader As TextReader

	' The values in the current row
    Private cs_row As String()

	' The state of the reader
	Private cs_state As CsvReaderState

	' Track the line number
	Private ci_line As Integer = 0

	' The delimiter
	Private cc_delimiter As Char = vbTab

	' The quote mark
	Private cc_quoteMark As Char = """"c

	' Whether to trim values
	Private cb_trim As Boolean

	' The headers in the current row
    Private cs_headers As String()

	' Has the reader been closed?
    Private cb_closed As Boolean = False
#End Region

    Public Sub New(ByVal appObject As App, ByVal as_filePath As String)
        Me.New(appObject, as_filePath, True)
    End Sub

    Public Sub New(ByVal appObject As App, ByVal as_filePath As String, ByVal ab_hasHeaders As Boolean)
        ' Overloads without format arguments use a comma, a double quote and no trimming,
        ' replacing the tab set on the field.
        Me.New(appObject, as_filePath, ab_hasHeaders, ","c, """"c, False)
    End Sub

    Public Sub New(ByVal appObject As App, ByVal as_filePath As String, ByVal ab_headers As Boolean, ByVal ac_delimiter As Char, ByVal ac_quoteMark As Char,
               ByVal ab_trim As Boolean)
        ' The StreamReader made here is closed by Dispose, and the file with it.
        Me.New(appObject, New StreamReader(as_filePath), ab_headers, ac_delimiter, ac_quoteMark, ab_trim)
    End Sub

    Public Sub New(ByVal appObject As App, ByVal ao_stream As Stream)
        Me.New(appObject, ao_stream, True)
    End Sub

    Public Sub New(ByVal appObject As App, ByVal ao_stream As Stream, ByVal ab_hasHeaders As Boolean)
        Me.New(appObject, ao_stream, ab_hasHeaders, ","c, """"c, False)
    End Sub

    Public Sub New(ByVal appObject As App, ByVal ao_stream As Stream, ByVal ab_headers As Boolean, ByVal ac_delimiter As Char, ByVal ac_quoteMark As Char,
               ByVal ab_trim As Boolean)
        ' Dispose closes this StreamReader and with it the caller's stream.
        Me.New(appObject, New StreamReader(ao_stream), ab_headers, ac_delimiter, ac_quoteMark, ab_trim)
    End Sub

    Public Sub New(ByVal appObject As App, ByVal ao_reader As TextReader)
        Me.New(appObject, ao_reader, True)
    End Sub

    Public Sub New(ByVal appObject As App, ByVal ao_reader As TextReader, ByVal ab_hasHeaders As Boolean)
        Me.New(appObject, ao_reader, ab_hasHeaders, ","c, """"c, False)
    End Sub

    Public Sub New(ByVal appObject As App, ByVal ao_reader As TextReader, ByVal ab_hasHeaders As Boolean, ByVal ac_delimiter As Char, ByVal ac_quoteMark As Char,
               ByVal ab_trim As Boolean)
        MyBase.New(appObject)
        ' Dispose closes and disposes this reader, so the caller's TextReader belongs to this
        ' object from here on.
        Me.co_reader = ao_reader
        Me.cc_delimiter = ac_delimiter
        Me.cc_quoteMark = ac_quoteMark
        Me.cb_trim = ab_trim
        ' The first line is consumed here, at construction, either as headers or as the first data
        ' row.
        Try
            Me.ReadHeaders(ab_hasHeaders)
        Catch
            Me.co_reader.Dispose()
            Throw
        End Try
    End Sub

    Private Sub ReadHeaders(ByVal hasHeaders As Boolean)
        Me.AppObject.GetLogger().WriteLine("Entering ReadHeaders", LOG_SECTION)
        Dim ls_values As String() = Me.ReadLine()

        If hasHeaders Then
            Me.cs_state = CsvReaderState.ReadHeaders
            Me.cs_headers = ls_values
        Else
            Me.cs_state = CsvReaderState.GuessedHeaders
            Me.cs_row = ls_values
            ' Without a header line the column count comes from the first row, and the columns are
            ' named Column0, Column1 and so on.
            Me.cs_headers = New String(Me.cs_row.Length - 1) {}

            For li_col As Integer = 0 To ls_values.Count() - 1
                Me.cs_headers(li_col) = "Column" & li_col
            Next
        End If
    End Sub

	''' <summary>
	''' Closes the reader
	''' </summary>
	''' <remarks></remarks>
	Public Sub Close() Implements IDataReader.Close
		Me.Dispose()
	End Sub

	''' <summary>
	''' Gets whether or not the reader is closed
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property IsClosed() As Boolean Implements IDataReader.IsClosed
		Get
			Return Me.cb_closed
		End Get
	End Property

    ''' <summary>
    ''' Reads the next line
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ReadLine() As String()
		' Counts every line read, the header line included; RecordsAffected returns this count.
		Me.ci_line += 1
        Me.AppObject.GetLogger.WriteLine("Entering Readline: " & Me.ci_line, LOG_SECTION)

        Dim ls_csvLine = If(Me.co_reader.ReadLine(), String.Empty)
        Dim las_row As List(Of String) = New List(Of String)
        Dim li_start As Integer = 0
        Dim ls_delimiter As String = Me.cc_delimiter
        Dim lb_inQuote As Boolean
        Dim li_next As Integer = -1

        If Me.LOG_ENABLED_VERBOSE Then
            Me.AppObject.GetLogger.WriteLine("Line Value: " & ls_csvLine, LOG_SECTION)
        End If
        Me.AppObject.GetLogger.WriteLine("Separator: " & ls_delimiter, LOG_SECTION)

		' Worked example with comma and double quote: a,"b,""c""",d gives three values. The value
		' a ends at the comma at 1. The quoted field starts at 3 and ends at the quote-comma at
		' 10, giving b,""c"", which becomes b,"c". The value d runs from 12 to the line end at 13.
		While True
			If lb_inQuote Then
				' After a quoted field li_next points at its closing quote, so both that quote and
				' the delimiter are skipped.
				li_start = li_next + 2
			Else
				li_start = li_next + 1
			End If
            Me.AppObject.GetLogger.WriteLine("li_start = " & li_start & ", li_next = " & li_next, LOG_SECTION)
			' Leaving here when the start reaches the line length means a trailing delimiter adds
			' no empty value, and an empty line gives an empty array. Read then pads such rows
			' with Nothing.
			If (li_start >= ls_csvLine.Length()) Then
                Me.AppObject.GetLogger.WriteLine("li_start >= ls_csvLine.length: " & li_start & " : " & ls_csvLine.Length(), LOG_SECTION)
				Exit While
			End If

			' A field counts as quoted only when the quote is its first character; quotes inside
			' an unquoted field are kept as text.
			If ls_csvLine(li_start) = Me.cc_quoteMark Then
				lb_inQuote = True
				li_start += 1
				' Inside quotes the field ends at a quote followed by the delimiter, so delimiters
				' within the quotes stay part of the value.
				ls_delimiter = Me.cc_quoteMark & Me.cc_delimiter
                Me.AppObject.GetLogger.WriteLine("In Quote Marks", LOG_SECTION)
			Else
				ls_delimiter = Me.cc_delimiter
				lb_inQuote = False
                Me.AppObject.GetLogger.WriteLine("Not in Quote Marks", LOG_SECTION)
			End If

			li_next = li_start

			Dim lb_nextHasBeenFound As Boolean = True

			While lb_nextHasBeenFound
				li_next = ls_csvLine.IndexOf(ls_delimiter, li_next)
                Me.AppObject.GetLogger.WriteLine("Next = " & li_next, LOG_SECTION)
				If li_next < 0 Then
					If lb_inQuote Then
						' When no closing quote-delimiter is found, a quoted last field stops one
						' short of the line end so its closing quote is dropped. An unquoted last
						' field runs to the end.
						li_next = ls_csvLine.Length() - 1
					Else
						li_next = ls_csvLine.Length()
					End If
                    lb_nextHasBeenFound = False
                ElseIf lb_inQuote Then
                    ' A quoted field ends at a quote followed by the delimiter only when the
                    ' quotes just before that match are even in number. An odd count means the
                    ' matched quote is the second half of a doubled quote, so the search moves one
                    ' character on and repeats. Example with comma and double quote: in "a"",b"
                    ' the first match is at 3 and one quote precedes it. The field therefore runs
                    ' to the end of the line and becomes a",b.
                    Dim lb_escapeCharFound As Boolean = True
					Dim li_numEscapeChars As Integer = 0
                    Dim li_escapeCharPos As Integer = li_next - 1
					While (lb_escapeCharFound)
                        lb_escapeCharFound = (li_escapeCharPos >= li_start AndAlso ls_csvLine(li_escapeCharPos) = Me.cc_quoteMark)

						If lb_escapeCharFound Then
                            li_escapeCharPos = li_escapeCharPos - 1
							li_numEscapeChars += 1
						End If
					End While

                    Dim li_isEscaped As Integer = Nothing
                    ' A remainder of 0 means the quotes before the match pair up as escapes, so
                    ' the match is the real closing quote.
                    Math.DivRem(li_numEscapeChars, 2, li_isEscaped)

                    If li_isEscaped = 0 Or Not lb_inQuote Then
                        lb_nextHasBeenFound = False
                    Else
                        li_next += 1
                    End If
                Else
                    lb_nextHasBeenFound = False
                End If
            End While

            Me.AppObject.GetLogger.WriteLine("Start at: " & li_start & " and finish at: " & (li_next - li_start), LOG_SECTION)
            Dim ls_value As String = ls_csvLine.Substring(li_start, li_next - li_start)

			Me.AppObject.GetLogger.WriteLine("Value for " & las_row.Count + 1 & ": " & ls_value, LOG_SECTION)

			If lb_inQuote Then
                ' Only quoted values have doubled quotes collapsed; an unquoted a""b is returned
                ' unchanged.
                ls_value = Replace(ls_value, """""", """")
			End If

			las_row.Add(ls_value)
		End While

        Me.AppObject.GetLogger.WriteLine("Before Return Array: " & las_row.Count(), LOG_SECTION)
        Return las_row.ToArray()
    End Function

	''' <summary>
	''' Gtes the delimiter
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Delimiter() As Char
		Get
			Return Me.cc_delimiter
		End Get
	End Property

	''' <summary>
	''' Gets the quote mark
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property QuoteMark() As Char
		Get
			Return Me.cc_quoteMark
		End Get
	End Property

	''' <summary>
	''' Not Implemented. Returns 0.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Depth() As Integer Implements IDataReader.Depth
		Get
			Return 0
		End Get
	End Property

	''' <summary>
	''' Returns the schema table
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetSchemaTable() As DataTable Implements IDataReader.GetSchemaTable
		Dim ldt_schemaTable As DataTable = New DataTable()

		ldt_schemaTable.Columns.Add("ColumnName", GetType(System.String))
		ldt_schemaTable.Columns.Add("ColumnOrdinal", GetType(Integer))

        ' The schema lists only names and ordinals, and every column's type is String.
        For i As Integer = 0 To Me.cs_headers.Length - 1
			Dim lr_row As DataRow = ldt_schemaTable.NewRow()
            lr_row("ColumnName") = Me.cs_headers(i)
			lr_row("ColumnOrdinal") = i
			ldt_schemaTable.Rows.Add(lr_row)
		Next

		Return ldt_schemaTable
	End Function

	''' <summary>
	''' Moves to the next result. Returns false always.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function NextResult() As Boolean Implements IDataReader.NextResult
		Return False
	End Function

	''' <summary>
	''' Reads the next row in the file
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function Read() As Boolean Implements IDataReader.Read
		' The first data row was already parsed in ReadHeaders, so the first Read only releases
		' it. Every later call reads from the stream.
		If (Me.cs_state = CsvReaderState.GuessedHeaders) Then
			' In this case, we still have the first line cached
			Me.cs_state = CsvReaderState.ReadLine
			Return True
		Else
			If (Me.co_reader.Peek() = -1) Then
                Me.AppObject.GetLogger.WriteLine("Reached the end of the file.", LOG_SECTION)
                Return False
			End If

            Me.cs_row = Me.ReadLine()
            Me.AppObject.GetLogger.WriteLine("After read line, " & Me.cs_headers.Length(), LOG_SECTION)
            ' Every row is forced to the header count: extra values are dropped and missing ones
            ' become Nothing, which IsDBNull reports as null. A row of 2 values under 4 headers
            ' ends as v0, v1, Nothing, Nothing.
            ReDim Preserve Me.cs_row(Me.cs_headers.Length() - 1)

			Return True
		End If
	End Function

	''' <summary>
	''' Gets the current line number
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property RecordsAffected() As Integer Implements IDataReader.RecordsAffected
		Get
			Return Me.ci_line
		End Get
	End Property

	''' <summary>
	''' Gets the fields in the current row
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
    Public ReadOnly Property FieldCount() As Integer Implements IDataReader.FieldCount
        Get
            ' The count is fixed by the header line, not by the values in the current row.
            Return Me.cs_headers.Length()
        End Get
    End Property

	''' <summary>
	''' Gets the value of a column as a boolean
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetBoolean( _
			ByVal i As Integer) _
		As Boolean Implements IDataReader.GetBoolean

		' The string is converted by Visual Basic's runtime conversion; text that does not convert
		' to the target type throws.
		Return Me.GetValue(i)
	End Function

	''' <summary>
	''' Gets the value of a column as a byte
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetByte( _
			ByVal i As Integer) _
		As Byte Implements IDataReader.GetByte

		Return Me.GetValue(i)
	End Function

	''' <summary>
	''' Gets the value of a column as a series of bytes
	''' </summary>
	''' <param name="i"></param>
	''' <param name="fieldOffset"></param>
	''' <param name="buffer"></param>
	''' <param name="bufferoffset"></param>
	''' <param name="length"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetBytes( _
			ByVal i As Integer, _
			ByVal fieldOffset As Long, _
			ByVal buffer As Byte(), _
			ByVal bufferoffset As Integer, _
			ByVal length As Integer) _
		As Long Implements IDataReader.GetBytes

        Return Encoding.Default.GetBytes(Me.cs_row(i), CInt(fieldOffset), Math.Min(length, Me.cs_row(i).Length - CInt(fieldOffset)), buffer, bufferoffset)
	End Function

	''' <summary>
	''' Gets the value of a column as a character
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetChar( _
			ByVal i As Integer) _
		As Char Implements IDataReader.GetChar

		' An empty value has no first character and throws here.
		Return Me.GetValue(i)(0)
	End Function

	''' <summary>
	''' Gets the value of a column as characters
	''' </summary>
	''' <param name="i"></param>
	''' <param name="fieldoffset"></param>
	''' <param name="buffer"></param>
	''' <param name="bufferoffset"></param>
	''' <param name="length"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetChars( _
			ByVal i As Integer, _
			ByVal fieldoffset As Long, _
			ByVal buffer As Char(), _
			ByVal bufferoffset As Integer, _
			ByVal length As Integer) _
		As Long Implements IDataReader.GetChars

        Dim c As Integer = 0
        Dim s As String = Me.cs_row(i)

        c = CInt(fieldoffset)

        Dim index As Integer = bufferoffset
        While index < bufferoffset + length And c < s.Length()
            buffer(index) = s(c)
            c += 1
            index += 1
        End While

		' Returns the number of characters copied, which stops at the end of the value or of the
		' requested length, whichever comes first.
		Return c - fieldoffset
    End Function

    ''' <summary>
	''' Gets the value of a column as another data reader
	''' </summary>
	''' <exception cref="NotSupportedException">Not supported.</exception>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetData( _
			ByVal i As Integer) _
		As IDataReader Implements IDataReader.GetData

		Throw New NotSupportedException("SeparatedValuesReader cannot create IDataReaders from separated values text files")
	End Function

	''' <summary>
	''' Gets the data type - returns string always.
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetDataTypeName( _
			ByVal i As Integer) _
		As String Implements IDataReader.GetDataTypeName

		Return "String"
	End Function

	''' <summary>
	''' Gets the value of a column as a datetime
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetDateTime( _
			ByVal i As Integer) _
		As DateTime Implements IDataReader.GetDateTime

		Return Me.GetValue(i)
	End Function

	''' <summary>
	''' Gets the value of a column as a decimal
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetDecimal( _
			ByVal i As Integer) _
		As Decimal Implements IDataReader.GetDecimal

		Return Me.GetValue(i)
	End Function

	''' <summary>
	''' Gets the value of a column as a double
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetDouble( _
			ByVal i As Integer) _
		As Double Implements IDataReader.GetDouble


        Return Me.GetValue(i)
	End Function

    ''' <summary>
	''' Gets the type of a column - always returns string
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetFieldType( _
			ByVal i As Integer) _
		As Type Implements IDataReader.GetFieldType

		Return GetType(System.String)
	End Function

	''' <summary>
	''' Gets the value of a column as a float
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetFloat( _
			ByVal i As Integer) _
		As Single Implements IDataReader.GetFloat

		Return Me.GetValue(i)
	End Function

	''' <summary>
	''' Gets the value of a column as a GUID
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetGuid( _
			ByVal i As Integer) _
		As Guid Implements IDataReader.GetGuid

        Return New Guid(Me.cs_row(i))
	End Function

	''' <summary>
	''' Gets the value of the column as an int16
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetInt16( _
			ByVal i As Integer) _
		As Short Implements IDataReader.GetInt16

		Return Me.GetValue(i)
	End Function

	''' <summary>
	''' Gets the value of the column as an int32
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetInt32( _
			ByVal i As Integer) _
		As Integer Implements IDataReader.GetInt32

		Return Me.GetValue(i)
	End Function

	''' <summary>
	''' Gets the value of the column as an in64
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetInt64( _
			ByVal i As Integer) _
		As Long Implements IDataReader.GetInt64

		Return Me.GetValue(i)
	End Function

	''' <summary>
	''' Gets name of the column
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetName( _
			ByVal i As Integer) _
		As String Implements IDataReader.GetName

        Return Me.cs_headers(i)
    End Function

    ''' <summary>
	''' Gets the ordinal of the column
	''' </summary>
	''' <exception cref="IndexOutOfRangeException">No column exists with the specified name.</exception>
	''' <param name="name"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetOrdinal( _
			ByVal name As String) _
		As Integer Implements IDataReader.GetOrdinal

		For i As Integer = 0 To Me.cs_headers.Length - 1
            ' With duplicate header names the first match wins.
            If Me.cs_headers(i) = name Then
                Return i
            End If
		Next

		Throw New System.IndexOutOfRangeException(String.Format("Couldn't find column with name {0}", name))
	End Function

	''' <summary>
	''' Gets the value of the column as a string
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetString( _
			ByVal i As Integer) _
		As String Implements IDataReader.GetString

		Return Me.GetValue(i)
	End Function

	''' <summary>
	''' Gets the value of the column as an object (or string, clearly)
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetValue( _
			ByVal i As Integer) _
		As Object Implements IDataReader.GetValue

        Me.AppObject.GetLogger().WriteLine("Getting value: " & i & " - count: " & Me.cs_row.Count(), LOG_SECTION)
        ' Trimming applies only through GetValue and the getters built on it. GetValues, GetChars,
        ' GetBytes and GetGuid read the stored text untrimmed.
        If (Me.cb_trim) Then
            Return Trim(Me.cs_row(i))
        End If

		Return Me.cs_row(i)
	End Function

	''' <summary>
	''' Gets the values of the row as an array of objects (strings, actually)
	''' </summary>
	''' <param name="values"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetValues( _
			ByVal values As Object()) _
		As Integer Implements IDataReader.GetValues

        Dim max As Integer = Math.Min(values.Length, Me.cs_row.Length) - 1

        For i As Integer = 0 To max
            values(i) = Me.cs_row(i)
        Next

		Return max + 1
	End Function

	''' <summary>
	''' Determines if the column specified is null
	''' </summary>
	''' <param name="i"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function IsDBNull( _
			ByVal i As Integer) _
		As Boolean Implements IDataReader.IsDBNull

		' Only columns padded by Read are Nothing; an empty field in the file is an empty string,
		' not null.
		If (Me.cs_row(i) Is Nothing) Then
			Return True
		End If

		Return False
	End Function

    ''' <summary>
    ''' Gets the value of the column with the given index
    ''' </summary>
    ''' <param name="i"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal i As Integer) As String
        Get
            Return Me.GetValue(i)
        End Get
    End Property

    ''' <summary>
    ''' Gets the value of the column with the given name
    ''' </summary>
    ''' <param name="name"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal name As String) As String
        Get
            Return Me.GetValue(Me.GetOrdinal(name))
        End Get
    End Property

    Private ReadOnly Property IDataRecord_Item(ByVal i As Integer) As Object Implements IDataRecord.Item
        Get
            Return Me.Item(i)
        End Get
    End Property

    Private ReadOnly Property IDataRecord_Item(ByVal name As String) As Object Implements IDataRecord.Item
        Get
            Return Me.Item(name)
        End Get
    End Property

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Close calls Dispose, so a second Close or Dispose does nothing.
        If (Not Me.disposedValue) Then
            If (disposing) Then
                Me.co_reader.Close()
                Me.co_reader.Dispose()
                Me.cb_closed = True
            End If

            Me.cs_headers = Nothing
            Me.cs_row = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#Region "IDisposable Support"
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Private disposedValue As Boolean = False
#End Region

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function
End Class
