''' <summary>
''' Holds one category's ID, name, parent and sequence as loaded or created, plus a map of which
''' level codes it is valid on, keyed by every code in AllCategoryLevels. The first constructor
''' wraps a row already in the data source, and the second takes a new ID from DataSource and starts
''' valid on all levels. The map is changed through UpdateValidLevel and read through
''' IsValidForAllLevels and GetValidLevels, which TransactionStore uses to write level rows. The
''' transaction classes read ID, Name and the loaded parent and sequence when saving.
''' </summary>
Public Class Category
    Private ii_catId As Integer
    Private is_name As String
    Private ii_loadedParentID As Integer
    Private ii_loadedSequence As Integer
    Private io_levels As Dictionary(Of String, Boolean)
    ''' <summary>
    ''' Set by GetChildCategories and exposed as HasRetrivedChildren, so callers can tell whether
    ''' this node's children have been fetched.
    ''' </summary>
    Private ib_haveRetrivedChildNodes As Boolean = False
    Private ib_haveUpdatedLevels As Boolean = False
    Private ib_markInstanceAsSelected As Boolean = False

    Public Sub New(ByVal ai_catID As Integer, ByVal ai_parentID As Integer, ByVal as_name As String, ByVal ai_sequence As Integer, ByVal ao_validLevels() As String)
        ii_catId = ai_catID
        is_name = as_name
        ii_loadedParentID = ai_parentID
        ii_loadedSequence = ai_sequence

        io_levels = New Dictionary(Of String, Boolean)
        ' The given list restricts levels only when the parent ID is 0 or less and the list is
        ' non-empty. For example, parent 5 with list {"A"} still gets every level set to True,
        ' while parent 0 with {"A"} marks only A valid. A null or empty list means valid
        ' everywhere.
        If Not (ai_parentID <= 0 AndAlso ao_validLevels IsNot Nothing) OrElse ao_validLevels.Count < 1 Then
            For Each ls_levelCode As String In AllCategoryLevels.Keys
                io_levels.Add(ls_levelCode, True)
            Next
        Else
            For Each ls_levelCode As String In AllCategoryLevels.Keys
                If ao_validLevels.Contains(ls_levelCode) Then
                    io_levels.Add(ls_levelCode, True)
                Else
                    io_levels.Add(ls_levelCode, False)
                End If
            Next
        End If
        ' Only negative IDs are rejected, so 0 passes; the check runs after the level map has been
        ' built.
        If ii_catId < 0 Then
            Throw New ArgumentException("Category ID is invalid, this constructor only accepts categorys loaded from the datasource.")
        End If
    End Sub
    Public Sub New(ByVal as_name As String, ByVal ao_parent As Category, ByVal ai_sequence As Integer)
        ii_catId = DataSource.GetNextCategoryID()
        is_name = as_name
        ' A missing parent is stored as 0, which the transactions save as a null parent ID.
        If ao_parent Is Nothing Then
            ii_loadedParentID = 0
        Else
            ii_loadedParentID = ao_parent.ID
        End If
        ' Negative sequences are clamped to 0.
        If ai_sequence < 0 Then
            ii_loadedSequence = 0
        Else
            ii_loadedSequence = ai_sequence
        End If

        io_levels = New Dictionary(Of String, Boolean)
        For Each ls_levelCode As String In AllCategoryLevels.Keys
            io_levels.Add(ls_levelCode, True)
        Next
    End Sub

    Public Property Selected As Boolean
        Get
            Return ib_markInstanceAsSelected
        End Get
        Set(value As Boolean)
            ib_markInstanceAsSelected = value
        End Set

    End Property

    ReadOnly Property HasRetrivedChildren As Boolean
        Get
            Return ib_haveRetrivedChildNodes
        End Get
    End Property
    ''' <summary>
    ''' The flag is set before the fetch, so HasRetrivedChildren reads True once this has been
    ''' called, whatever the result.
    ''' </summary>
    Public Function GetChildCategories() As List(Of Category)
        'Retrives the immediate childrend of this node
        ib_haveRetrivedChildNodes = True
        Return DataSource.GetChildNodes(Me.ID, 1)
    End Function

    ReadOnly Property ID As Integer
        Get
            Return ii_catId
        End Get
    End Property
    ReadOnly Property Name As String
        Get
            Return is_name
        End Get
    End Property
    ReadOnly Property LoadedSequenceValue As Integer
        Get
            Return ii_loadedSequence
        End Get
    End Property
    ReadOnly Property LoadedParentID As Integer
        Get
            Return ii_loadedParentID
        End Get
    End Property

    ''' <summary>
    ''' True when no level is marked False, including when the map is empty.
    ''' </summary>
    ReadOnly Property IsValidForAllLevels As Boolean
        Get
            If io_levels.ContainsValue(False) Then Return False Else Return True
        End Get
    End Property

    ''' <summary>
    ''' Only codes already in the map can change; an unknown code returns False and adds nothing.
    ''' </summary>
    Public Function UpdateValidLevel(ByVal as_levelCode As String, ByVal ab_value As Boolean) As Boolean
        If io_levels.ContainsKey(as_levelCode) Then
            io_levels(as_levelCode) = ab_value
            ib_haveUpdatedLevels = True
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Unknown codes read as not valid.
    ''' </summary>
    Public Function IsValidOnLevel(ByVal as_levelCode As String)
        If io_levels.ContainsKey(as_levelCode) Then Return io_levels.Item(as_levelCode) Else Return False
    End Function
    Public Function GetValidLevels() As List(Of String)
        Dim lo_levels As New List(Of String)
        For Each lkvp_level As KeyValuePair(Of String, Boolean) In io_levels
            If lkvp_level.Value = True Then
                lo_levels.Add(lkvp_level.Key)
            End If
        Next
        Return lo_levels
    End Function

    Public Function AsTreeNode() As TreeNode
        'Will return a new treenode, and will bind the instance to the treenode as a tag property. 
        Dim lo_node As New TreeNode
        ' Name receives the integer ID as text, so a key lookup on the nodes uses the ID rather
        ' than the display name.
        lo_node.Name = ID
        lo_node.Text = Name
        lo_node.Tag = Me
        Return lo_node
    End Function
    ''' <summary>
    ''' Only null or empty names are rejected, so whitespace passes. The change stays in memory
    ''' until a RenameCategoryTransaction saves Name.
    ''' </summary>
    Public Function SetName(ByVal as_newName As String) As Boolean
        If String.IsNullOrEmpty(as_newName) = False Then
            is_name = as_newName
            Return True
        Else
            Return False
        End If
    End Function

End Class
