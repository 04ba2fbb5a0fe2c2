Namespace My.Resources

    ''' <summary>
    ''' The part's string resources (My.Resources): the SQL in Resources.resx, read by name.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("WeldaVan.Integration.Exchequer.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property SQL_USERDEFINEDFIELDS() As String
            Get
                Return ResourceManager.GetString("SQL_USERDEFINEDFIELDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_Standard_header_UDF() As String
            Get
                Return ResourceManager.GetString("SQL_Standard_header_UDF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_Belrovo_SalesLedger_UDF() As String
            Get
                Return ResourceManager.GetString("SQL_Belrovo_SalesLedger_UDF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_Vellerix_SalesLedger() As String
            Get
                Return ResourceManager.GetString("SQL_Vellerix_SalesLedger", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_MAIxnezo_SalesLedger_UDF() As String
            Get
                Return ResourceManager.GetString("SQL_MAIxnezo_SalesLedger_UDF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_Inform_SalesLedger_UDF() As String
            Get
                Return ResourceManager.GetString("SQL_Inform_SalesLedger_UDF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_BrabebexQuoteLine() As String
            Get
                Return ResourceManager.GetString("SQL_BrabebexQuoteLine", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_Dordator_UDF() As String
            Get
                Return ResourceManager.GetString("SQL_Dordator_UDF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_EvveRel_UDF() As String
            Get
                Return ResourceManager.GetString("SQL_EvveRel_UDF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_DravaRex_UDF() As String
            Get
                Return ResourceManager.GetString("SQL_DravaRex_UDF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_Telnomex_UDF() As String
            Get
                Return ResourceManager.GetString("SQL_Telnomex_UDF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_FLINT_UDF() As String
            Get
                Return ResourceManager.GetString("SQL_FLINT_UDF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_Vellerix_SalesOrder_UDF() As String
            Get
                Return ResourceManager.GetString("SQL_Vellerix_SalesOrder_UDF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_VALROVO_UDF() As String
            Get
                Return ResourceManager.GetString("SQL_VALROVO_UDF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_BrabebexQuote() As String
            Get
                Return ResourceManager.GetString("SQL_BrabebexQuote", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SQL_Ixvevio_QuoteUDF() As String
            Get
                Return ResourceManager.GetString("SQL_Ixvevio_QuoteUDF", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
