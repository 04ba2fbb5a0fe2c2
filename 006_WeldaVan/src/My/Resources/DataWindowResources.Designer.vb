Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Class DataWindowResources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("WeldaVan.DataWindowResources", GetType(DataWindowResources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Template of a table column: [DATA_TYPE], [COLUMN_NAME], [DB_NAME].
        '''</summary>
        Friend Shared ReadOnly Property TABLE_COLUMN() As String
            Get
                Return ResourceManager.GetString("TABLE_COLUMN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Modify template that creates a column control: [COLUMN_ID], [COLUMN_NAME], [EDIT_LIMIT].
        '''</summary>
        Friend Shared ReadOnly Property COLUMN_EDIT() As String
            Get
                Return ResourceManager.GetString("COLUMN_EDIT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Modify template that creates a header text: [TEXT_NAME], [TEXT_TITLE].
        '''</summary>
        Friend Shared ReadOnly Property COLUMN_TEXT() As String
            Get
                Return ResourceManager.GetString("COLUMN_TEXT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  DataStoreLite definition of a table's columns and their defaults (argument: table name).
        '''</summary>
        Friend Shared ReadOnly Property SQL_GET_COLUMNS_BY_TABLENAME() As String
            Get
                Return ResourceManager.GetString("SQL_GET_COLUMNS_BY_TABLENAME", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
