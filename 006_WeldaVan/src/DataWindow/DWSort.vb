Imports System.Text.RegularExpressions
Imports WeldaVan.Database

Namespace DataWindow
  ''' <summary>
  ''' Defines a DataWindow sort column and its direction
  ''' </summary>
  ''' <remarks></remarks>
  <Serializable()>
  Public Class DWSort
    ' holds column name
    Private is_column As String
    ' holds sort direction
    Private io_direction As SortDirection

    Public Sub New(as_column As String, ao_direction As SortDirection)
      is_column = as_column
      io_direction = ao_direction
    End Sub

    Public Property Column As String
      Get
        Return is_column
      End Get
      Set(value As String)
        is_column = value
      End Set
    End Property

    Public Property Direction As SortDirection
      Get
        Return io_direction
      End Get
      Set(value As SortDirection)
        io_direction = value
      End Set
    End Property

    ''' <summary>
    ''' Produces the "column A" / "column D" form that GetSortListFromSortString parses. Any other
    ''' direction gives an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String
      Select Case Me.Direction
        Case SortDirection.Accending

          Return is_column & " A"

        Case SortDirection.Descending

          Return is_column & " D"

      End Select

      Return ""
    End Function

    ''' <summary>
    ''' Parses a comma separated sort such as "name A, len(code) D" into two entries: name ascending
    ''' and len(code) descending. An empty string gives an empty list.
    ''' </summary>
    Public Shared Function GetSortListFromSortString(as_sortString As String) As List(Of DWSort)
      Dim ls_parts() As String
      Dim lo_match As Match
      Dim ls_column As String
      Dim lo_sort As SortDirection
      Dim lo_outputList As New List(Of DWSort)


      If as_sortString <> "" Then
        ls_parts = SplitSort(as_sortString)

        For i As Integer = 0 To ls_parts.Count - 1
          ' The last character must be A or D, in either case, after whitespace. Everything before
          ' that, spaces included, is taken as the column.
          lo_match = Regex.Match(ls_parts(i), "^(?<column>.+)\s(?<sort>[AaDd])$")

          ls_column = lo_match.Groups("column").Value

          ' Anything not read as "A" counts as descending.
          If Trim(lo_match.Groups("sort").Value).ToUpperInvariant = "A" Then
            lo_sort = SortDirection.Accending
          Else
            lo_sort = SortDirection.Descending
          End If

          lo_outputList.Add(New DWSort(ls_column, lo_sort))
        Next
      End If


      Return lo_outputList
    End Function

    ''' <summary>
    ''' Takes and sort string and seperates the string into substrings being
    ''' the individual sorts
    ''' </summary>
    ''' <param name="as_sort"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SplitSort(as_sort As String) As String()
      ' Parenthesis depth keeps commas inside expressions such as f(a, b) from splitting a sort
      ' entry.
      Dim li_depth As Integer = 0
      Dim lo_sortList As New List(Of String)
      Dim ls_currentString As String = String.Empty
      Dim lo_reader As New System.IO.StringReader(as_sort)

      While lo_reader.Peek > 0
        Dim lc_char As Char = Chr(lo_reader.Read)

        Select Case lc_char
          Case "("c
            li_depth += 1
          Case ")"c
            li_depth -= 1
          Case ","c
            If li_depth < 1 Then
              ' A comma with only whitespace collected before it stays in the text instead of
              ' making an empty entry.
              If Not String.IsNullOrWhiteSpace(ls_currentString) Then
                lo_sortList.Add(ls_currentString.Trim())
                ls_currentString = String.Empty
                Continue While
              End If
            End If
        End Select

        ls_currentString &= lc_char
      End While

      ' The last segment has no trailing comma, so it is added after the loop.
      If Not String.IsNullOrWhiteSpace(ls_currentString) Then lo_sortList.Add(ls_currentString.Trim())

      Return lo_sortList.ToArray
    End Function


    ''' <summary>
    ''' Retrieves sort string from dw syntax
    ''' </summary>
    ''' <param name="syntax">Data Window Syntax</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSortStringFromSyntax(syntax As String) As String
      Dim ls_syntax As String = syntax
      Dim lsa_vals() As String

      ' Takes the text between sort=" and the next double quote. Returns "" when either delimiter
      ' is missing.
      lsa_vals = Split(ls_syntax, "sort=""")
      If lsa_vals.Count < 2 Then Return ""

      lsa_vals = Split(lsa_vals(1), """")
      If lsa_vals.Count < 2 Then Return ""

      Return lsa_vals(0)
    End Function


    ''' <summary>
    ''' Retrieves the sort string from the sort list passed.
    ''' </summary>
    ''' <param name="ao_sortList"></param>
    ''' <returns></returns>
    ''' <remarks>Groups a list of DWSort into a string</remarks>
    Public Shared Function GetSortStringFromSortList(ao_sortList As List(Of DWSort)) As String
      Dim ls_ouput As String = ""

      For Each lo_sort In ao_sortList
        ls_ouput &= lo_sort.ToString() & ", "
      Next

      ' Under two characters means the list was empty. Otherwise the trailing ", " is removed.
      If ls_ouput.Length < 2 Then Return ""

      Return Left(ls_ouput, ls_ouput.Length - 2)
    End Function
  End Class
End Namespace
