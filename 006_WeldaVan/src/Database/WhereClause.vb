' Builds SQL WHERE text from a tree of clauses. Each node is either fixed text or a left side, a
' match type and a right side, and either side may be plain text or another node. GetWhereClause
' renders child nodes first and joins them with the operator from GetMatchOperator, wrapping the
' result in parentheses so nested conditions keep their grouping. Fixed text, once set, takes
' precedence over the parts.
Namespace Database
Public Class WhereClause
    Private io_leftSide As WhereClause
    Private io_rightSide As WhereClause
    Private is_leftSide As String
    Private is_rightSide As String
    Private is_whereClause As String
    Private io_matchType As CriteriaMatchType
    Private ib_rawString As Boolean = False
    
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(as_whereClause As String)
        Me.New(as_whereClause, False)
    End Sub


    ''' <summary>
    ''' Non-raw text is stored wrapped in parentheses, so "A = 1" becomes "(A = 1)". Raw text is
    ''' stored as given and becomes a quoted literal only when rendered.
    ''' </summary>
    Public Sub New(as_whereClause As String, ab_rawString As Boolean)
        MyBase.New()
        If (ab_rawString) Then
            Me.is_whereClause = as_whereClause
            Me.ib_rawString = True
        Else
            Me.is_whereClause = "(" & as_whereClause & ")"
        End If
    End Sub


    Public Sub New(as_leftSide As String, ao_matchType As CriteriaMatchType, as_rightSide As String)
        MyBase.New()
        Me.is_leftSide = as_leftSide
        Me.io_matchType = ao_matchType
        Me.is_rightSide = as_rightSide
    End Sub


    Public Sub New(as_leftSide As String, ao_matchType As CriteriaMatchType, ao_rightSide As WhereClause)
        MyBase.New()
        Me.is_leftSide = as_leftSide
        Me.io_matchType = ao_matchType
        Me.io_rightSide = ao_rightSide
    End Sub


    Public Sub New(ao_leftSide As WhereClause, ao_matchType As CriteriaMatchType, as_rightSide As String)
        MyBase.New()
        Me.io_leftSide = ao_leftSide
        Me.io_matchType = ao_matchType
        Me.is_rightSide = as_rightSide
    End Sub


    Public Sub New(ao_leftSide As WhereClause, ao_matchType As CriteriaMatchType, ao_rightSide As WhereClause)
        MyBase.New()
        Me.io_leftSide = ao_leftSide
        Me.io_matchType = ao_matchType
        Me.io_rightSide = ao_rightSide
    End Sub

    Public Function GetWhereClause() As String
        ' If the where clause has not yet been built then build it here
        Dim ls_temp As String
        Dim ls_leftSide As String
        Dim ls_rightSide As String

        ' If the criteria is NOT set, then Determine the details
        If Me.is_whereClause = "" Then
            ' A child node takes precedence over the string for the same side.
            If Me.io_leftSide IsNot Nothing Then
                ls_leftSide = Me.io_leftSide.GetWhereClause()
            Else
                ls_leftSide = Me.is_leftSide
            End If
            ' Determine the Right-Hand Side of the Criteria
            If Me.io_rightSide IsNot Nothing Then
                ls_rightSide = Me.io_rightSide.GetWhereClause()
            Else
                ls_rightSide = Me.is_rightSide
            End If
            ' StartsWith (019's quick search by company) matches the right side followed by anything: without this
            ' and its LIKE below, the clause held " UNKNOWN-MATCH-TYPE " and the search's SQL failed.
            If Me.io_matchType = CriteriaMatchType.StartsWith Then ls_rightSide &= " || '%'"
            ' Both sides are wrapped, so NAME and 'SMITH' give (SOUNDEX(NAME) = SOUNDEX('SMITH')).
            If Me.io_matchType = CriteriaMatchType.SoundsLike Then ls_leftSide = "SOUNDEX(" & ls_leftSide & ")" : ls_rightSide = "SOUNDEX(" & ls_rightSide & ")"
            Debug.WriteLine("Left side" & ls_leftSide)
            Debug.WriteLine("Match Type" & Me.GetMatchOperator(Me.io_matchType))
            Debug.WriteLine("Right side" & ls_rightSide)
            ' Example: left "A", StartsWith and right "'AB'" give "(A LIKE 'AB' || '%')". Two such
            ' nodes joined by JoinAnd give "((...) AND (...))".
            ls_temp = "(" & ls_leftSide & Me.GetMatchOperator(Me.io_matchType) & ls_rightSide & ")"
        Else
            If (ib_rawString) Then
                ' Raw text becomes a single-quoted literal with inner quotes doubled, so O'Brien
                ' gives 'O''Brien'.
                ls_temp = EscapeString(Me.is_whereClause)
            Else
                ls_temp = Me.is_whereClause
            End If

        End If
        Return ls_temp
    End Function

    Public Function GetLeftSide() As WhereClause
        Return Me.io_leftSide

    End Function

    Public Function GetRightSide() As WhereClause
        Return Me.io_rightSide

    End Function

    ''' <summary>
    ''' Each setter clears the other form of the same side and always returns 1.
    ''' </summary>
    Public Function SetLeftSide(ao_leftSide As WhereClause) As Integer
        Me.io_leftSide = ao_leftSide
        Me.is_leftSide = ""
        Return 1
    End Function

    Public Function SetLeftSide(as_leftSide As String) As Integer
        Me.is_leftSide = as_leftSide
        Me.io_leftSide = Nothing
        Return 1
    End Function

    Public Function SetRightSide(ao_rightSide As WhereClause) As Integer
        Me.io_rightSide = ao_rightSide
        Me.is_rightSide = ""
        Return 1
    End Function

    Public Function SetRightSide(as_rightSide As String) As Integer
        Me.is_rightSide = as_rightSide
        Me.io_rightSide = Nothing
        Return 1
    End Function

    Public Function GetCriteriaMatchType() As CriteriaMatchType
        Return Me.io_matchType

    End Function

    Public Function SetCriteriaMatchType(ao_matchType As CriteriaMatchType) As Integer
        Me.io_matchType = ao_matchType
        Return 1
    End Function

    ''' <summary>
    ''' A non-empty value overrides the parts in GetWhereClause, and an empty string makes it build
    ''' from the parts again. The raw flag keeps whatever value it already had.
    ''' </summary>
    Public Function SetWhereClause(as_whereClause As String) As Integer
        Me.is_whereClause = as_whereClause
        Return 1
    End Function

    ''' <summary>
    ''' Exact and SoundsLike both use equals, Pattern and StartsWith use LIKE, and the join types
    ''' give AND or OR. Any other value yields a marker text instead of an operator.
    ''' </summary>
    Public Function GetMatchOperator(ao_matchType As CriteriaMatchType) As String
        ' This function returns the correct operator based upon the passed Match Type
        Dim ls_temp As String

        Select Case ao_matchType
            Case CriteriaMatchType.Exact
                ls_temp = " = "
            Case CriteriaMatchType.Pattern, CriteriaMatchType.StartsWith
                ls_temp = " LIKE "
            Case CriteriaMatchType.SoundsLike
                ls_temp = " = "
            Case CriteriaMatchType.JoinAnd
                ls_temp = " AND "
            Case CriteriaMatchType.JoinOr
                ls_temp = " OR "
            Case Else
                ls_temp = " UNKNOWN-MATCH-TYPE "
        End Select

        Return ls_temp

    End Function

    Public Overrides Function ToString() As String
        Return Me.GetWhereClause()
    End Function

    Private Function EscapeString(as_whereClause As String) As String
        Return "'" & as_whereClause.Replace("'", "''") & "'"
    End Function

End Class
End Namespace
