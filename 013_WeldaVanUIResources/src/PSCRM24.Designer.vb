Option Strict On
Option Explicit On

Imports System


'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Public Class PSCRM24
    
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
    Friend Sub New()
        MyBase.New
    End Sub
    
    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("WeldaVan.UI.Resources.PSCRM24", GetType(PSCRM24).Assembly)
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
    Public Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property
    
    Public Shared ReadOnly Property icons_dialog_cancel_24_cancel_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_cancel_24_cancel_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_dialog_exclamation_24_exclamation_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_exclamation_24_exclamation_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_dialog_help_24_help_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_help_24_help_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_dialog_logon_24_logon_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_logon_24_logon_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_expenses_24_expenses_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_expenses_24_expenses_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_manager_details_24_manager_details_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_manager_details_24_manager_details_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_map_point_24_map_point_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_map_point_24_map_point_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_price_ticket_price_change_24_price_ticket_price_change_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_price_ticket_price_change_24_price_ticket_price_change_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_process_options_24_process_options_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_process_options_24_process_options_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_quote_savetoweb_24_quote_savetoweb_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quote_savetoweb_24_quote_savetoweb_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_quote_send_24_quote_send_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quote_send_24_quote_send_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_users_options_24_users_options_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_users_options_24_users_options_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_objects_job_24_job_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_job_24_job_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_objects_lead_24_lead_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_lead_24_lead_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
End Class
