namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    /// <summary>
    /// <para>When using the HtmlFormatProvider to export in mode FloatingBehavior.Css,
    /// the HtmlFormatProvider exports an external CSS stylesheet, where his user classes are
    /// located. After the export of all content and user CSS information is done, the events
    /// 'CssClassExporting' is being invoked.</para>
    /// <para>This instance of the class is passed as a parameter of the event 'CssClassExporting'.
    /// It takes two parameters - the name of the class and the definition, which includes
    /// the CSS attributes.</para>    
    /// </summary>
    public class CssClassExportingEventArgs : System.EventArgs
    {
        public string ClassName { get; set; }

        public string ClassDefinition { get; set; }

        public CssClassExportingEventArgs(string name, string definition)
        {
            this.ClassName = name;
            this.ClassDefinition = definition;
        }
    }
}
