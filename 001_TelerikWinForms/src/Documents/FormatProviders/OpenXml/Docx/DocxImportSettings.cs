namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx
{
    /// <summary>
    /// Class which contains the settings that this provider will use to import document.    
    /// </summary>
    public class DocxImportSettings
    {
        /// <summary>
        /// Has no settings yet. It exists as the import counterpart of DocxExportSettings.
        /// </summary>
        public DocxImportSettings()
        {
        }
    }
}
