/*
 * Base for commands that apply a color: it turns the parameter into a Color and hands it to the
 * subclass's SetColor. A null parameter or one that is neither a Color nor a string makes no
 * change.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public abstract class ChangeColorCommandBase : RichTextBoxCommandBase
    {
        public ChangeColorCommandBase(RadRichTextBox editor)
            : base(editor)
        { }

   
        /// <summary>
        /// Called only with a parsed color.
        /// </summary>
        protected abstract void SetColor(Color color);

        #region Overrides
        protected override void ExecuteOverride(object parameter)
        {
            Color? color = null;

            if (parameter is Color)
            {
                color = (Color)parameter;
            }
            else if (parameter is string)
            {
                // Strings go through ColorConverter, so names such as "Red" or hex forms such as
                // "#FF0000" parse; an unknown string throws, and the base Execute reports that as
                // a command error.
                color = (Color)new System.Drawing.ColorConverter().ConvertFromString((string)parameter);
            }

            if (color.HasValue)
            {
                this.SetColor(color.Value);
            }
        }

        #endregion
    }
}
