using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.Html.CSS;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Import.CssEngine
{
	//After the declaration's value expression is evaluated a PropertyEvaluationResult is returned.
    class PropertyEvaluationResult
    {
		//The selector with which the evaluation for this value has occured.
		//This is stored, so the actual matched selector could be stored
		//and its text be used when building e.g. the inline style string when this evaluation is picked over the existing inline value.
        public Selector SourceSelector { get; set; }

        public object Value { get; set; }
		//This unit is applicable when the result value is double and should be used to augment the result developer indicating the math operations
        public Unit? Unit { get; set; }

        public double ValueAsDouble
        {
            get
            {
                // Converts on every read; nothing is cached, so the result follows later changes
                // to Value.
                return HtmlHelper.ConvertToDouble(this.Value);
            }
        }

        public int ValueAsInt
        {
            get
            {
                // The cast truncates toward zero, so 12.7 gives 12 and -1.5 gives -1.
                return (int)this.ValueAsDouble;
            }
        }

        public Color ValueAsColor
        {
            get
            {
                // Converted on each read from Value.
                return HtmlHelper.ConvertToColor(this.Value);
            }
        }
    }
}
