' Builds the layout settings (position, block size, line breaks, group, visibility, title, default
' and update hints) for one DataWindow column, computed column or text object. It first reads them
' from ';'-separated entries in the object's Tag. It then overrides them with rows from a per-user
' layout DataStore. That DataStore is shared by all instances and loaded once on first use. Every
' instance filters that shared store to its own DataWindow and object, so the filter-and-read
' steps run inside a lock on the store.
Imports WeldaVan.DataWindow
Imports WeldaVan.xmlapi
Imports WeldaVan.UI.internal

Imports Sybase

Namespace DataWindow
Public Class DwDetailStyleLayoutControl
    ''' <summary>
    ''' Shared layout cache for all instances; created and retrieved lazily by DwColumnLayout.
    ''' </summary>
    Private Shared _dwColumnLayout As DataStore
    Private Const LOG_SECTION As String = "layoutcontrol"

    ' Column Property Variables
    Private Const KEYWORD_POS As String = "ps_pos="
    Private Const KEYWORD_REQUIRED As String = "ps_required"
    Private Const KEYWORD_TITLE As String = "ps_title="
    Private Const KEYWORD_VISIBLE As String = "ps_visible"
    Private Const KEYWORD_DEFAULT As String = "ps_default"
    Private Const KEYWORD_BLOCKWIDTH As String = "ps_blockwidth="
    Private Const KEYWORD_BLOCKHEIGHT As String = "ps_blockheight="
    Private Const KEYWORD_STARTNEWLINE As String = "ps_startnewline"
    Private Const KEYWORD_MTU As String = "ps_mtu="
    Private Const KEYWORD_INCREMENTSET As String = "ps_increment="
    Private Const KEYWORD_COPYCOLUMN As String = "ps_copyvalue="
    Private Const KEYWORD_STARTNEXTBLOCK As String = "ps_startnextblock"
    Private Const KEYWORD_GROUP As String = "ps_group="

    Private _dataWindow As IDataWindow
    Private _splitInfo() As String
    Private _column As DWColumn
    Private _compute As DWComputedColumn
    Private _text As DWText
    Private _dwName As String

    Public ReadOnly Property AppObject() As App
        Get
            Return DwColumnLayout.GetAppObject
        End Get
    End Property

    Public Sub New(ByVal dataWindow As IDataWindow, ByVal dwControl As DWColumn, dwName As String)
        _column = dwControl
        _dwName = dwName
        LoadLayoutInfo()
    End Sub

    Public Sub New(ByVal dataWindow As IDataWindow, ByVal dwControl As DWComputedColumn, dwName As String)
        _compute = dwControl
        _dwName = dwName
        LoadLayoutInfo()
    End Sub

    Public Sub New(ByVal dataWindow As IDataWindow, ByVal dwControl As DWText, dwName As String)
        _text = dwControl
        _dwName = dwName
        LoadLayoutInfo()
    End Sub

    ''' <summary>
    ''' Defaults below stay in effect when neither the Tag nor the cache supplies a value; -1 for
    ''' Position and BlockWidth means no value was given.
    ''' </summary>
    Public Property Position() As Integer = -1
    Public Property BlockWidth() As Integer = -1
    Public Property BlockHeight() As Integer = 1
    Public Property StartNewLine() As Boolean = False
    Public Property StartNextBlock() As Boolean = False
    Public Property Name() As String
    Public Property UpdateTable() As String
    Public Property IncrementSet() As String 'what column to increment if there are no mtu
    Public Property CopyColumn() As String 'what column value to copy if there is a value change on this column.
    Public Property Visible() As Boolean = True
    Public Property Title() As String
    Public Property Required() As Boolean = False
    Public Property DefaultValue() As String
    Public Property [Group] As Integer = 1

    ''' <summary>
    ''' Creates the cache on first access and retrieves it once with the current user ID. Later
    ''' calls return the same rows without retrieving again.
    ''' </summary>
    Private Shared ReadOnly Property DwColumnLayout() As DataStore
        Get
            If _dwColumnLayout Is Nothing Then
                _dwColumnLayout = New DataStore("d_cache_dwlayout", App.SharedInstance)
                _dwColumnLayout.Retrieve(_dwColumnLayout.GetAppObject.GetUserID)
            End If
            Return _dwColumnLayout
        End Get
    End Property

    ''' <summary>
    ''' Runs once from each constructor. Only the one child object passed in is non-null, so exactly
    ''' one branch below sets _splitInfo and Name. Tag values are applied first, then cache rows for
    ''' this DataWindow and object override them.
    ''' </summary>
    Private Sub LoadLayoutInfo()
        ' The cache's filter is shared state; without the lock, two instances could filter it for
        ' different objects between each other's filter and FindRow calls.
        SyncLock DwColumnLayout
            Try
                Dim child As BaseDataWindowChild = Nothing
                If _column IsNot Nothing Then
                    _splitInfo = Split(_column.Tag, ";")
                    child = _column
                    Name = _column.Name
                End If
                If _compute IsNot Nothing Then
                    _splitInfo = Split(_compute.Tag, ";")
                    child = _compute
                    Name = _compute.Name
                End If
                If _text IsNot Nothing Then
                    _splitInfo = Split(_text.Tag, ";")
                    child = _text
                    Name = _text.Name
                End If
                ' Without a child object, the method returns before logging and leaves every
                ' property at its default.
                If child Is Nothing Then
                    Return
                End If

                AppObject.GetLogger.WriteLine("Loading Layout Info for: " & _dwName & ", control: " & Name, LOG_SECTION)

                Dim _s As String
                For Each _info In _splitInfo
                    ' The whole entry is lower-cased, so string values taken from the Tag (ps_mtu,
                    ' ps_increment, ps_copyvalue) come out lower-case too.
                    _s = LCase(_info)

                    ' Skip all info of length less than 3 (null string)
                    If Len(_s) < 3 Then
                        Continue For
                    End If

                    ' Prefix tests, worked through for Tag
                    ' "ps_pos=3;ps_blockwidth=2;ps_startnewline": Position=3, BlockWidth=2,
                    ' StartNewLine=True. Numeric keys get the string converted implicitly, so a
                    ' non-numeric value throws. That jumps to the Catch and skips the remaining
                    ' entries and the cache step.
                    If Left(_s, KEYWORD_POS.Length) = KEYWORD_POS Then
                        Position = GetKeyValue(_s, KEYWORD_POS)
                    ElseIf Left(_s, KEYWORD_BLOCKWIDTH.Length) = KEYWORD_BLOCKWIDTH Then
                        BlockWidth = GetKeyValue(_s, KEYWORD_BLOCKWIDTH)
                    ElseIf Left(_s, KEYWORD_BLOCKHEIGHT.Length) = KEYWORD_BLOCKHEIGHT Then
                        BlockHeight = GetKeyValue(_s, KEYWORD_BLOCKHEIGHT)
                    ElseIf _s = KEYWORD_STARTNEWLINE Then
                        StartNewLine = True
                    ElseIf Left(_s, KEYWORD_MTU.Length) = KEYWORD_MTU Then
                        UpdateTable = GetKeyValue(_s, KEYWORD_MTU)
                    ElseIf Left(_s, KEYWORD_INCREMENTSET.Length) = KEYWORD_INCREMENTSET Then
                        IncrementSet = GetKeyValue(_s, KEYWORD_INCREMENTSET)
                    ElseIf Left(_s, KEYWORD_COPYCOLUMN.Length) = KEYWORD_COPYCOLUMN Then
                        CopyColumn = GetKeyValue(_s, KEYWORD_COPYCOLUMN)
                    ElseIf Left(_s, KEYWORD_GROUP.Length) = KEYWORD_GROUP Then
                        Group = GetKeyValue(_s, KEYWORD_GROUP)
                    ElseIf _s = KEYWORD_STARTNEXTBLOCK Then
                        StartNextBlock = True
                    Else
                        ' just a place holder for existing PLID from legacy.
                    End If
                Next

                ' Clearing and applying an empty filter first restores all cached rows before the
                ' new filter is set.
                DwColumnLayout.SetFilter("")
                DwColumnLayout.Filter()
                ' Single quotes in the names are escaped with the DataWindow tilde escape so they
                ' can't end the string literal in the filter expression.
                DwColumnLayout.SetFilter("dwname = '" & Replace(_dwName, "'", "~'") & "' AND upper(actiontype) = 'LOAD' AND objectname = '" & Replace(Name, "'", "~'") & "'")
                DwColumnLayout.Filter()
                If DwColumnLayout.RowCount > 0 Then
                    Dim value As String = ""
                    ' The keys looked up here drop the "=", e.g. "ps_blockwidth". Numeric values
                    ' are checked with IsNumeric before assignment, so a bad cache value is
                    ' skipped instead of throwing.
                    If GetPropertyValue(KEYWORD_BLOCKWIDTH.Replace("=", ""), value) AndAlso IsNumeric(value) Then
                        BlockWidth = value
                    End If

                    If GetPropertyValue(KEYWORD_BLOCKHEIGHT.Replace("=", ""), value) AndAlso IsNumeric(value) Then
                        BlockHeight = value
                    End If

                    If GetPropertyValue("ps_pos", value) AndAlso IsNumeric(value) Then
                        Position = value
                    End If

                    If GetPropertyValue(KEYWORD_STARTNEWLINE, value) AndAlso IsNumeric(value) Then
                        StartNewLine = (value = "1")
                    End If

                    If GetPropertyValue("ps_mtu", value) Then
                        UpdateTable = value
                    End If

                    If GetPropertyValue(KEYWORD_INCREMENTSET.Replace("=", ""), value) Then
                        IncrementSet = value
                    End If

                    If GetPropertyValue(KEYWORD_COPYCOLUMN.Replace("=", ""), value) Then
                        CopyColumn = value
                    End If

                    If GetPropertyValue(KEYWORD_GROUP.Replace("=", ""), value) Then
                        Group = value
                    End If

                    If GetPropertyValue(KEYWORD_STARTNEXTBLOCK, value) AndAlso IsNumeric(value) Then
                        StartNextBlock = (value = "1")
                    End If

                    ' ps_required, ps_title, ps_visible and ps_default are read only from the
                    ' cache, never from the Tag.
                    If GetPropertyValue(KEYWORD_REQUIRED, value) AndAlso IsNumeric(value) Then
                        Required = True
                    End If

                    If GetPropertyValue(KEYWORD_TITLE.Replace("=", ""), value) Then
                        Title = value
                    End If

                    ' Any stored value other than "1" (after trimming) hides the object; a missing
                    ' row leaves it visible.
                    If GetPropertyValue(KEYWORD_VISIBLE, value) AndAlso Trim(value) <> "1" Then
                        Visible = False
                    End If

                    If GetPropertyValue(KEYWORD_DEFAULT.Replace("=", ""), value) Then
                        DefaultValue = value
                    End If
                End If
            Catch ex As Exception
                ' Errors are logged only; properties already set before the failure keep their
                ' values.
                AppObject.GetLogger.WriteLine(ex.ToString)
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns the text after the keyword, e.g. item "ps_pos=12", keyword "ps_pos=" gives
    ''' Right(item, 9 - 7) = "12".
    ''' </summary>
    Private Function GetKeyValue(item As String, keyword As String) As String
        Return Right(item, item.Length - keyword.Length)
    End Function

    ''' <summary>
    ''' Searches only the rows left by the filter set in LoadLayoutInfo, so it must be called after
    ''' that filter. FindRow returns the first matching row; 0 means not found and a negative value
    ''' means an error, and both give False. propertyValue is left unchanged when False is returned.
    ''' </summary>
    Private Function GetPropertyValue(propertyName As String, ByRef propertyValue As String) As Boolean
        'Looks for the property value and returns true if found.

        Dim rec As Integer = DwColumnLayout.FindRow("propertyname = '" & propertyName & "'", 1, DwColumnLayout.RowCount)
        If rec > 0 AndAlso rec <= DwColumnLayout.RowCount Then
            propertyValue = DwColumnLayout.GetItem(rec, "propertyvalue")
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function ToString() As String
        Return Me.Name
    End Function
End Class
End Namespace
