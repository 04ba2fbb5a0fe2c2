Namespace My.Resources

    ''' <summary>
    ''' The part's string resources (My.Resources): the SQL and report syntax in Resources.resx, read by name.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("WeldaVan.Integration.Opera.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property SetConnectionOptionsReportSyntax() As String
            Get
                Return ResourceManager.GetString("SetConnectionOptionsReportSyntax", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GetScheduleUDFMappingsSQL() As String
            Get
                Return ResourceManager.GetString("GetScheduleUDFMappingsSQL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_USERDEFINEDFIELDS() As String
            Get
                Return ResourceManager.GetString("SQL_USERDEFINEDFIELDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_UDF_PRODITEM() As String
            Get
                Return ResourceManager.GetString("SQL_UDF_PRODITEM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_UDF_SLEDGER() As String
            Get
                Return ResourceManager.GetString("SQL_UDF_SLEDGER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_UDF_PLEDGER() As String
            Get
                Return ResourceManager.GetString("SQL_UDF_PLEDGER", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
