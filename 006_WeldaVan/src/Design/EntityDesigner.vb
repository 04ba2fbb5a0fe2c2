Imports System.ComponentModel

Namespace Design
  ''' <summary>
  ''' Represents a Column Mapping between a Data Base Column
  ''' and an Object Property
  ''' </summary>
  ''' <remarks></remarks>
  Public Class ColumnMapping
    ''' <summary>
    ''' Gets or Sets the Database Column Name
    ''' </summary>
    ''' <value>Column Name</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ColumnName As String

    ''' <summary>
    ''' Gets or Sets the Object Property Name
    ''' </summary>
    ''' <value>Property Name</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PropertyName As String

    ''' <summary>
    ''' Gets or Sets Property Type
    ''' </summary>
    ''' <value>Type Name</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Type As Type

    ''' <summary>
    ''' Gets or Sets the Primary Key State
    ''' </summary>
    ''' <value>True or False</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PrimaryKey As Boolean

    ''' <summary>
    ''' Constructs a Mapping between a Column
    ''' And a Property
    ''' </summary>
    ''' <param name="colName">Column Name</param>
    ''' <param name="propName">Property Name</param>
    ''' <param name="type">Type</param>
    ''' <param name="primaryKey">True or False</param>
    ''' <remarks></remarks>
    Public Sub New(colName As String, propName As String, Optional type As Type = Nothing,
                   Optional primaryKey As Boolean = False)
      Me.ColumnName = colName
      Me.PropertyName = propName
      ' Type defaults to String when none is given.
      Me.Type = If(type, GetType(String))
      Me.PrimaryKey = primaryKey
    End Sub
  End Class

  ''' <summary>
  ''' Base Entity Designer
  ''' </summary>
  ''' <remarks></remarks>
  Public MustInherit Class EntityDesigner
    ''' <summary>
    ''' Each derived designer supplies the column-to-property mappings for its entity.
    ''' </summary>
    Public MustOverride ReadOnly Property ColumnMappings As IEnumerable(Of ColumnMapping)

    ''' <summary>
    ''' Protected, so only derived designers can be constructed.
    ''' </summary>
    Protected Sub New()

    End Sub
  End Class

  ''' <summary>
  ''' Represents the designer for a specific entity
  ''' </summary>
  ''' <remarks></remarks>
  Public Class EntityDesignerAttribute
    Inherits Attribute

    Private _designerType As Type

    Public ReadOnly Property DesignerType As Type
      Get
        Return _designerType
      End Get
    End Property

    ''' <summary>
    ''' Applied to an entity to name the designer type that describes its mappings. The type is
    ''' stored as given.
    ''' </summary>
    Public Sub New(designerType As Type)
      Me._designerType = designerType
    End Sub
  End Class
End Namespace
