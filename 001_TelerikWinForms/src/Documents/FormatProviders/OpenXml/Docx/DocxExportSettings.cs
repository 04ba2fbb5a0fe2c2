using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx
{
    /// <summary>
    /// Class which contains the settings that this provider will use to export document.    
    /// </summary>
    public class DocxExportSettings
    {
        FieldDisplayMode fieldResultMode;

        /// <summary>
        /// Defines the <see cref="FieldDisplayMode"/> to be used when exporting the field results.
        /// </summary>
        public FieldDisplayMode FieldResultMode
        {
            get { return this.fieldResultMode; }
            set
            {
                // Code is rejected, so exported fields always carry a result form and never raw
                // field codes.
                if (value == FieldDisplayMode.Code)
                {
                    throw new System.ArgumentException("FieldDisplayMode.Code is not valid value for FieldResultMode", "FieldResultMode");
                }
                this.fieldResultMode = value;
            }
        }

        public DocxExportSettings()
        {
            // Default is Result, set through the setter so the same check applies.
            this.FieldResultMode = FieldDisplayMode.Result;
        }
    }
}
