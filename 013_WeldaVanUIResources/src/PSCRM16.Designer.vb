Option Strict On
Option Explicit On

Imports System


'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Public Class PSCRM16
    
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
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("WeldaVan.UI.Resources.PSCRM16", GetType(PSCRM16).Assembly)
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
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_admin_import_16_import_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_admin_import_16_import_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_admin_license_accept_16_license_accept_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_admin_license_accept_16_license_accept_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_admin_load_16_load_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_admin_load_16_load_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_admin_options_16_options_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_admin_options_16_options_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_dialog_cancel_16_cancel_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_cancel_16_cancel_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_dialog_exclamation_16_exclamation_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_exclamation_16_exclamation_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_dialog_help_16_help_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_help_16_help_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_dialog_info_16_info_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_info_16_info_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_dialog_logon_16_logon_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_logon_16_logon_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_dialog_search_16_search_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_search_16_search_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_dialog_stop_16_stop_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_stop_16_stop_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_external_excel_16_excel_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_external_excel_16_excel_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_external_outlook_16_outlook_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_external_outlook_16_outlook_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_external_word_16_word_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_external_word_16_word_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_external_wow_16_wow_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_external_wow_16_wow_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_accept_16_accept_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_accept_16_accept_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_action_log_16_action_log_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_action_log_16_action_log_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_admin_options_16_admin_options_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_admin_options_16_admin_options_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_ancestor_16_ancestor_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_ancestor_16_ancestor_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_attachment_16_paperclip_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_attachment_16_paperclip_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_bin_16_bin_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_bin_16_bin_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_browse_16_browse_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_browse_16_browse_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_calendar_16_calendar_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_calendar_16_calendar_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_change_parent_16_change_parent_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_change_parent_16_change_parent_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_copy_16_copy_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_copy_16_copy_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_cut_16_cut_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_cut_16_cut_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_dashboard_16_dashboard_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_dashboard_16_dashboard_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_duplicate_16_duplicate_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_duplicate_16_duplicate_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_email_marketing_16_email_marketing_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_email_marketing_16_email_marketing_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_executable_16_executable_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_executable_16_executable_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_expenses_16_expenses_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_expenses_16_expenses_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_favourites_16_favourites_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_favourites_16_favourites_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_filter_16_filter_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_filter_16_filter_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_folder_closed_16_folder_closed_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_folder_closed_16_folder_closed_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_folder_open_16_folder_open_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_folder_open_16_folder_open_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_help_16_help_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_help_16_help_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_import_16_import_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_import_16_import_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_infobase_16_infobase_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_infobase_16_infobase_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_insert_16_insert_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_insert_16_insert_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_install_16_install_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_install_16_install_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_licence_accept_16_licence_accept_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_licence_accept_16_licence_accept_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_mail_16_mail_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_mail_16_mail_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_manager_details_16_manager_details_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_manager_details_16_manager_details_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_map_point_16_map_point_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_map_point_16_map_point_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_menu_16_menu_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_menu_16_menu_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_mobile_phone_16_mobile_phone_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_mobile_phone_16_mobile_phone_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_new_16_new_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_new_16_new_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_notepad_16_notepad_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_notepad_16_notepad_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_open_details_16_open_details_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_open_details_16_open_details_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_page_16_page_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_page_16_page_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_paste_16_paste_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_paste_16_paste_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_phone_16_phone_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_phone_16_phone_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_placeholder_16_placeholder_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_placeholder_16_placeholder_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_preview_16_preview_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_preview_16_preview_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_price_ticket_price_change_16_price_ticket_price_change_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_price_ticket_price_change_16_price_ticket_price_change_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_print_16_print_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_print_16_print_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_process_options_16_process_options_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_process_options_16_process_options_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_profiling_16_profiling_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_profiling_16_profiling_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_quarantine_16_quarantine_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quarantine_16_quarantine_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_quote_carriage_16_quote_carriage_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quote_carriage_16_quote_carriage_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_quote_grouping_16_quote_grouping_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quote_grouping_16_quote_grouping_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_quote_savetoweb_16_quote_savetoweb_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quote_savetoweb_16_quote_savetoweb_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_quote_send_16_quote_send_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quote_send_16_quote_send_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_refresh_16_refresh_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_refresh_16_refresh_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_related_16_related_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_related_16_related_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_report_16_report_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_report_16_report_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_save_16_save_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_save_16_save_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_schedule_16_scheduling_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_schedule_16_scheduling_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_search_16_search_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_search_16_search_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_settings_16_settings_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_settings_16_settings_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_spelling_16_spelling_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_spelling_16_spelling_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_synonyms_16_synonyms_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_synonyms_16_synonyms_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_todo_16_todo_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_todo_16_todo_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_unlink_16_unlink_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_unlink_16_unlink_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_url_16_url_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_url_16_url_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_user_tab_16_tab_sheet_edit_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_user_tab_16_tab_sheet_edit_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_users_options_16_users_options_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_users_options_16_users_options_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_versions_16_versions_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_versions_16_versions_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_zoom_16_zoom_in_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_zoom_16_zoom_in_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_general_zoom_16_zoom_out_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_zoom_16_zoom_out_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_campaign_16_campaign_new_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_campaign_16_campaign_new_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_campaign_16_campaign_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_campaign_16_campaign_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_campaign_activity_16_campaign_activity_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_campaign_activity_16_campaign_activity_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_company_16_company_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_company_16_company_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_contact_16_contact_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_contact_16_contact_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_contract_16_contract_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_contract_16_contract_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_contract_schedule_16_contract_schedule_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_contract_schedule_16_contract_schedule_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_division_16_division_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_division_16_division_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_document_16_document_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_document_16_document_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_inventory_16_inventory_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_inventory_16_inventory_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_job_16_job_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_job_16_job_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_lead_16_lead_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_lead_16_lead_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_mailmerge_16_mailmerge_new_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_mailmerge_16_mailmerge_new_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_mailmerge_16_mailmerge_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_mailmerge_16_mailmerge_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_pledger_16_pledger_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_pledger_16_pledger_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_problem_16_problem_new_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_problem_16_problem_new_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_problem_16_problem_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_problem_16_problem_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_prodcateg_16_prodcateg_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_prodcateg_16_prodcateg_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_product_item_16_product_item_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_product_item_16_product_item_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_quote_16_quote_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_quote_16_quote_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_sledger_16_sledger_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_sledger_16_sledger_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_task_16_task_new_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_task_16_task_new_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property icons_objects_task_16_task_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_task_16_task_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Public Shared ReadOnly Property other_navigation_refresh_16_refresh_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_refresh_16_refresh_png", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
End Class
