Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("WeldaVan.UI.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Attachment() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Attachment", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Clear() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Clear", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Corporate() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Corporate", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Corporate_32_32() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Corporate_32_32", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property d_list_parameters() As String
            Get
                Return ResourceManager.GetString("d_list_parameters", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property d_update_dwlayout_bydw() As String
            Get
                Return ResourceManager.GetString("d_update_dwlayout_bydw", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataWindow_ContactList() As String
            Get
                Return ResourceManager.GetString("DataWindow_ContactList", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataWindow_MergeFields() As String
            Get
                Return ResourceManager.GetString("DataWindow_MergeFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataWindow_MessageDetail() As String
            Get
                Return ResourceManager.GetString("DataWindow_MessageDetail", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataWindow_ReportFields() As String
            Get
                Return ResourceManager.GetString("DataWindow_ReportFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property dsl_list_usertabs_by_user() As String
            Get
                Return ResourceManager.GetString("dsl_list_usertabs_by_user", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property en_GB() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("en_GB", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Field() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Field", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Field32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Field32", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Filter() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Filter", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property HtmlEditor_Main() As String
            Get
                Return ResourceManager.GetString("HtmlEditor_Main", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property PreviewMessage16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PreviewMessage16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property PreviewMessage32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PreviewMessage32", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property prospect() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("prospect", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property WeldaVan_CMS() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("WeldaVan_CMS", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property WeldaVan_CRM() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("WeldaVan_CRM", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property WeldaVan_Mobile() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("WeldaVan_Mobile", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property WeldaVan_Tools() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("WeldaVan_Tools", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property PSCMS_32_32() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("PSCMS_32_32", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property PSCRM_32_32() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("PSCRM_32_32", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property PSeCommerce_32_32() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("PSeCommerce_32_32", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property PSMobile_32_32() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("PSMobile_32_32", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property PSTools_32_32() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("PSTools_32_32", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Sender_Block() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sender_Block", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SQL_GETCOLUMNS_BY_TABLE() As String
            Get
                Return ResourceManager.GetString("SQL_GETCOLUMNS_BY_TABLE", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
