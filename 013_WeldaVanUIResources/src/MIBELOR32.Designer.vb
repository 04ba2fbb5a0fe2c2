Option Strict On
Option Explicit On

'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Public Class MIBELOR32
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend Sub New()
        MyBase.New()
    End Sub

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("WeldaVan.UI.Resources.MIBELOR32", GetType(MIBELOR32).Assembly)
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
    Public Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

    Public Shared ReadOnly Property icons_admin_import_32_import_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_admin_import_32_import_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_admin_license_accept_32_license_accept_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_admin_license_accept_32_license_accept_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_admin_load_32_load_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_admin_load_32_load_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_admin_options_32_options_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_admin_options_32_options_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_dialog_cancel_32_cancel_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_cancel_32_cancel_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_dialog_exclamation_32_exclamation_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_exclamation_32_exclamation_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_dialog_help_32_help_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_help_32_help_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_dialog_info_32_info_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_info_32_info_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_dialog_logon_32_logon_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_dialog_logon_32_logon_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_external_excel_32_excel_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_external_excel_32_excel_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_external_outlook_32_outlook_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_external_outlook_32_outlook_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_external_word_32_word_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_external_word_32_word_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_external_wow_32_wow_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_external_wow_32_wow_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_accept_32_accept_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_accept_32_accept_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_accounts_32_accounts_offline_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_accounts_32_accounts_offline_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_accounts_32_accounts_online_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_accounts_32_accounts_online_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_action_log_32_action_log_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_action_log_32_action_log_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_admin_options_32_admin_options_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_admin_options_32_admin_options_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_ancestor_32_ancestor_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_ancestor_32_ancestor_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_attachment_32_paperclip_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_attachment_32_paperclip_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_bin_32_bin_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_bin_32_bin_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_book_32_book_open_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_book_32_book_open_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_browse_32_browse_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_browse_32_browse_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_calculator_32_calculator_disabled_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_calculator_32_calculator_disabled_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_calculator_32_calculator_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_calculator_32_calculator_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_calendar_32_calendar_new_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_calendar_32_calendar_new_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_calendar_32_calendar_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_calendar_32_calendar_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_change_parent_32_change_parent_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_change_parent_32_change_parent_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_change_status_32_change_status_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_change_status_32_change_status_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_close_all_32_close_all_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_close_all_32_close_all_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_copy_32_copy_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_copy_32_copy_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_cut_32_cut_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_cut_32_cut_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_dashboard_32_dashboard_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_dashboard_32_dashboard_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_database_32_database_remote_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_database_32_database_remote_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_download_32_download_ascii_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_download_32_download_ascii_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_duplicate_32_duplicate_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_duplicate_32_duplicate_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_email_marketing_32_email_marketing_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_email_marketing_32_email_marketing_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_executable_32_executable_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_executable_32_executable_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_expenses_32_expenses_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_expenses_32_expenses_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_export_32_export_csv_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_export_32_export_csv_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_export_32_export_excel_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_export_32_export_excel_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_export_32_export_html_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_export_32_export_html_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_export_32_export_outlook_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_export_32_export_outlook_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_export_32_export_pdf_xps_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_export_32_export_pdf_xps_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_export_32_export_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_export_32_export_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_export_32_export_text_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_export_32_export_text_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_export_32_export_xml_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_export_32_export_xml_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_favourites_32_favourites_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_favourites_32_favourites_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_filter_32_filter_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_filter_32_filter_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_find_32_find_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_find_32_find_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_folder_closed_32_folder_closed_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_folder_closed_32_folder_closed_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_folder_open_32_folder_open_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_folder_open_32_folder_open_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_help_32_help_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_help_32_help_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_history_32_history_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_history_32_history_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_import_32_import_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_import_32_import_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_import_file_32_import_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_import_file_32_import_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_infobase_32_infobase_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_infobase_32_infobase_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_insert_32_insert_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_insert_32_insert_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_install_32_install_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_install_32_install_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_licence_accept_32_licence_accept_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_licence_accept_32_licence_accept_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_mail_32_mail_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_mail_32_mail_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_manager_details_32_manager_details_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_manager_details_32_manager_details_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_map_point_32_map_point_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_map_point_32_map_point_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_menu_32_menu_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_menu_32_menu_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_mobile_phone_32_mobile_phone_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_mobile_phone_32_mobile_phone_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_mobile_phone_32_mobile_phone_send_mail_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_mobile_phone_32_mobile_phone_send_mail_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_new_32_new_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_new_32_new_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_notepad_32_notepad_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_notepad_32_notepad_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_open_details_32_open_details_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_open_details_32_open_details_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_page_setup_32_page_setup_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_page_setup_32_page_setup_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_paste_32_paste_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_paste_32_paste_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_phone_32_phone_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_phone_32_phone_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_placeholder_32_placeholder_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_placeholder_32_placeholder_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_preview_32_preview_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_preview_32_preview_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_price_ticket_price_change_32_price_ticket_price_change_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_price_ticket_price_change_32_price_ticket_price_change_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_print_32_print_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_print_32_print_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_process_options_32_process_options_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_process_options_32_process_options_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_profiling_32_profiling_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_profiling_32_profiling_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_quarantine_32_quarantine_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quarantine_32_quarantine_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_quote_cancel_32_quote_cancel_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quote_cancel_32_quote_cancel_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_quote_carriage_32_quote_carriage_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quote_carriage_32_quote_carriage_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_quote_confirm_32_quote_confirm_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quote_confirm_32_quote_confirm_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_quote_grouping_32_quote_grouping_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quote_grouping_32_quote_grouping_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_quote_savetoweb_32_quote_savetoweb_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quote_savetoweb_32_quote_savetoweb_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_quote_send_32_quote_send_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_quote_send_32_quote_send_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_recall_32_recall_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_recall_32_recall_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_refresh_32_refresh_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_refresh_32_refresh_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_related_32_related_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_related_32_related_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_replication_manager_32_replication_manager_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_replication_manager_32_replication_manager_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_report_32_report_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_report_32_report_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_save_32_save_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_save_32_save_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_schedule_32_scheduling_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_schedule_32_scheduling_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_search_32_search_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_search_32_search_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_settings_32_settings_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_settings_32_settings_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_speak_32_speak_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_speak_32_speak_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_spelling_32_spelling_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_spelling_32_spelling_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_synonyms_32_synonyms_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_synonyms_32_synonyms_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_telephone_answer_32_telephone_answer_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_telephone_answer_32_telephone_answer_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_telephone_hang_up_32_telephone_hang_up_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_telephone_hang_up_32_telephone_hang_up_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_todo_32_todo_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_todo_32_todo_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_touch_32_touch_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_touch_32_touch_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_unlink_32_unlink_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_unlink_32_unlink_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_url_32_url_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_url_32_url_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_user_tab_32_user_tab_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_user_tab_32_user_tab_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_users_options_32_users_options_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_users_options_32_users_options_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_versions_32_versions_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_versions_32_versions_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_view_32_view_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_view_32_view_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_zoom_32_zoom_in_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_zoom_32_zoom_in_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_general_zoom_32_zoom_out_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_general_zoom_32_zoom_out_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_campaign_32_campaign_new_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_campaign_32_campaign_new_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_campaign_32_campaign_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_campaign_32_campaign_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_campaign_activity_32_campaign_activity_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_campaign_activity_32_campaign_activity_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_company_32_company_new_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_company_32_company_new_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_company_32_company_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_company_32_company_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_contact_32_contact_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_contact_32_contact_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_contract_32_contract_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_contract_32_contract_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_contract_schedule_32_contract_schedule_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_contract_schedule_32_contract_schedule_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_division_32_division_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_division_32_division_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_document_32_document_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_document_32_document_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_inventory_32_inventory_new_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_inventory_32_inventory_new_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_inventory_32_inventory_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_inventory_32_inventory_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_job_32_job_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_job_32_job_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_lead_32_lead_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_lead_32_lead_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_mailmerge_32_mailmerge_new_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_mailmerge_32_mailmerge_new_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_mailmerge_32_mailmerge_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_mailmerge_32_mailmerge_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_pledger_32_pledger_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_pledger_32_pledger_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_problem_32_problem_new_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_problem_32_problem_new_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_problem_32_problem_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_problem_32_problem_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_prodcateg_32_prodcateg_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_prodcateg_32_prodcateg_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_product_item_32_product_item_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_product_item_32_product_item_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_quote_32_quote_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_quote_32_quote_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_sledger_32_sledger_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_sledger_32_sledger_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_task_32_task_new_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_task_32_task_new_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property icons_objects_task_32_task_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("icons_objects_task_32_task_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_add_32_add_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_add_32_add_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_apply_32_apply_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_apply_32_apply_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_cancel_32_cancel_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_cancel_32_cancel_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_close_32_close_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_close_32_close_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_delete_32_delete_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_delete_32_delete_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_dustbin_32_dustbin_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_dustbin_32_dustbin_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_edit_32_edit_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_edit_32_edit_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_favourites_32_favourites_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_favourites_32_favourites_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_find_32_find_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_find_32_find_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_first_32_first_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_first_32_first_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_last_32_last_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_last_32_last_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_more_32_more_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_more_32_more_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_play_32_play_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_play_32_play_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_playback_32_playback_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_playback_32_playback_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_recycle_32_recycle_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_recycle_32_recycle_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_refresh_32_refresh_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_refresh_32_refresh_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property

    Public Shared ReadOnly Property other_navigation_stop_32_stop_png() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("other_navigation_stop_32_stop_png", resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Get
    End Property
End Class
