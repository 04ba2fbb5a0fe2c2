Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("WeldaVan.Integration.AccessDimensions.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property GetScheduleUDFMappingsSQL() As String
            Get
                Return ResourceManager.GetString("GetScheduleUDFMappingsSQL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SQL_AdlibGetIndustrySQL() As String
            Get
                Return ResourceManager.GetString("SQL_AdlibGetIndustrySQL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SQL_AdlibGetQuoteHdrDetails() As String
            Get
                Return ResourceManager.GetString("SQL_AdlibGetQuoteHdrDetails", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SQL_AdlibGetQuoteLineDetails() As String
            Get
                Return ResourceManager.GetString("SQL_AdlibGetQuoteLineDetails", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SQL_PelnemexGetQuoteHdrDetails() As String
            Get
                Return ResourceManager.GetString("SQL_PelnemexGetQuoteHdrDetails", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SQL_PelnemexGetQuoteLineDetails() As String
            Get
                Return ResourceManager.GetString("SQL_PelnemexGetQuoteLineDetails", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SQL_DELIVERYCHARGEHEADERINFOEXISTS() As String
            Get
                Return ResourceManager.GetString("SQL_DELIVERYCHARGEHEADERINFOEXISTS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SQL_HEADERDELIVERYCHARGEINFO() As String
            Get
                Return ResourceManager.GetString("SQL_HEADERDELIVERYCHARGEINFO", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SQL_PRODUCTDATA() As String
            Get
                Return ResourceManager.GetString("SQL_PRODUCTDATA", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SQL_SLEDGERDATA() As String
            Get
                Return ResourceManager.GetString("SQL_SLEDGERDATA", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SQL_UDF_PRICEITEM() As String
            Get
                Return ResourceManager.GetString("SQL_UDF_PRICEITEM", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SQL_UDF_SLEDGER() As String
            Get
                Return ResourceManager.GetString("SQL_UDF_SLEDGER", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SQL_UDF_STOCKITEM() As String
            Get
                Return ResourceManager.GetString("SQL_UDF_STOCKITEM", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SQL_USERDEFINEDFIELDS() As String
            Get
                Return ResourceManager.GetString("SQL_USERDEFINEDFIELDS", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
