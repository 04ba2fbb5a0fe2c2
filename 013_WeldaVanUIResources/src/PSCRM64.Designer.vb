Option Strict On
Option Explicit On

Imports System


'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
Public Class PSCRM64
    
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
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("WeldaVan.UI.Resources.PSCRM64", GetType(PSCRM64).Assembly)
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
    
    Public Shared ReadOnly Property icons_dialog_exclamation_64_exclamation_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_exclamation_64_exclamation_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_dialog_info_64_info_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_info_64_info_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_email_marketing_64_email_marketing_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_email_marketing_64_email_marketing_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_email_marketing_64_email_marketing_whitebackground_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_email_marketing_64_email_marketing_whitebackground_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_expenses_64_expenses_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_expenses_64_expenses_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_install_64_install_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_install_64_install_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_mail_64_mail_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_mail_64_mail_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_mail_64_mail_whitebackground_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_mail_64_mail_whitebackground_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_manager_details_64_manager_details_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_manager_details_64_manager_details_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_map_point_64_map_point_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_map_point_64_map_point_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_phone_64_phone_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_phone_64_phone_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_price_ticket_price_change_64_price_ticket_price_change_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_price_ticket_price_change_64_price_ticket_price_change_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_process_options_64_process_options_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_process_options_64_process_options_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_quote_savetoweb_64_quote_savetoweb_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quote_savetoweb_64_quote_savetoweb_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_quote_send_64_quote_send_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quote_send_64_quote_send_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_schedule_64_scheduling_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_schedule_64_scheduling_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_users_options_64_users_options_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_users_options_64_users_options_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_general_wizard_64_wizard_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_wizard_64_wizard_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_notifications_information_64_information_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_notifications_information_64_information_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_notifications_warning_64_warning_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_notifications_warning_64_warning_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_objects_job_64_job_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_job_64_job_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property icons_objects_lead_64_lead_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_lead_64_lead_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
End Class
