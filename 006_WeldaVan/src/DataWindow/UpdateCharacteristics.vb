Namespace DataWindow
  ''' <summary>
  ''' Contains properties for specifying how an update should be performed on a
  ''' specified table.
  ''' </summary>
  ''' <remarks></remarks>
  <Serializable()>
  Public Class UpdateCharacteristics

#Region " Properties "
    ''' <summary>
    ''' Gets or sets the table to which this update characteristic applies.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>A fully qualified table name is required (i.e. dba, pfc_customer)</remarks>
    Public Property Table() As String

    ''' <summary>
    ''' Gets or sets the where conditions to use when performing the update.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WhereOption() As UpdateType

    ''' <summary>
    ''' Indicates whether the specified key columns should be updated.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>If UWhereOption is set to KeyAndTimestamp, this is ignored</remarks>
    Public Property UpdateKeyInPlace() As Boolean

    ''' <summary>
    ''' Contains a list of columns that should be updated in the table.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UpdateableColumns() As IEnumerable(Of String)

    ''' <summary>
    ''' Contains a list of those columns that represent the key of the table.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property KeyColumns() As IEnumerable(Of String)

    ''' <summary>
    ''' Keyed by target column, so each target has at most one source. It stays Nothing until
    ''' AddCopyColumn or the setter assigns it.
    ''' </summary>
    Private _CopyColumns As Dictionary(Of String, String)
    ''' <summary>
    ''' If any update value must be copied from another column in the datawindow to a
    ''' specified column on a table, this property should be set that specifies the
    ''' target column and the source column
    ''' </summary>
    ''' <value>A Dictionary with a key of the target column name (in the format
    ''' table.Column An the value the source column name</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CopyColumns As Dictionary(Of String, String)
      Get
        Return _CopyColumns
      End Get
      Set(ByVal value As Dictionary(Of String, String))
        _CopyColumns = value
      End Set
    End Property

    ''' <summary>
    ''' Keyed by column name, so a column belongs to exactly one increment set. It stays Nothing
    ''' until a field is added.
    ''' </summary>
    Private _IncrementFields As Dictionary(Of String, String)
    ''' <summary>
    ''' Gets or sets colums where their values must be incremented and stored by the update
    ''' procedure.
    ''' </summary>
    ''' <value>A dictionary of the column name to be incremented as the key, and the appropriate
    ''' increment group as a value.</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IncrementFields As Dictionary(Of String, String)
      Get
        Return _IncrementFields
      End Get
      Set(ByVal value As Dictionary(Of String, String))
        _IncrementFields = value
      End Set
    End Property
#End Region

#Region "Public Method"
    ''' <summary>
    ''' Creates an entry in the CopyColumns collection
    ''' for the specified in to and out column
    ''' </summary>
    ''' <param name="fromColumn">Column From</param>
    ''' <param name="toColumn">Column To</param>
    ''' <remarks></remarks>
    Public Sub AddCopyColumn(fromColumn As String, toColumn As String)
      ' Created only on first use, so characteristics without copy columns keep Nothing and the
      ' update service skips the copy step.
      If Me.CopyColumns Is Nothing Then
        Me.CopyColumns = New Dictionary(Of String, String)
      End If

      ' A target can take only one source. A second assignment throws instead of overwriting the
      ' first.
      If Me.CopyColumns.ContainsKey(toColumn) Then
        Throw New ArgumentException("The field " & toColumn & " already has a copy column assigned.",
                                    "toColumn")
      Else
        ' Stored target first, the reverse of the parameter order.
        Me.CopyColumns.Add(toColumn, fromColumn)
      End If
    End Sub

    ''' <summary>
    ''' Creates an entry in the IncrementFields collection for the 
    ''' specified <paramref name="IncrementSet"></paramref>
    ''' </summary>
    ''' <param name="fieldName">Name of Column</param>
    ''' <param name="IncrementSet">Increment Set</param>
    ''' <remarks></remarks>
    Public Sub AddIncrementFields(fieldName As String, incrementSet As String)
      ' Created only on first use. A Nothing collection makes the increment step skip this table.
      If Me.IncrementFields Is Nothing Then
        Me.IncrementFields = New Dictionary(Of String, String)
      End If

      ' A duplicate field name throws instead of replacing the existing increment set.
      If Me.IncrementFields.ContainsKey(fieldName) Then
        Throw New ArgumentException("The field " & fieldName & " already has a copy column assigned.",
                                    "fieldName")
      Else
        Me.IncrementFields.Add(fieldName, incrementSet)
      End If
    End Sub
#End Region

  End Class
End Namespace
