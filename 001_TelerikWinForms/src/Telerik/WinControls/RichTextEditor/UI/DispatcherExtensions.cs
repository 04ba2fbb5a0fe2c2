using System.Windows.Forms;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>Thread checks for the editor's elements.</summary>
    public static class DispatcherExtensions
    {
        /// <summary>
        /// Whether the calling thread is the UI thread of the control hosting the element (true
        /// while the element is not in a control with a window, since any thread may touch it then).
        /// </summary>
        public static bool CheckAccess(RadObject element)
        {
            RadElement radElement = element as RadElement;
            Control control = radElement != null && radElement.ElementTree != null ? radElement.ElementTree.Control : null;
            return control == null || !control.IsHandleCreated || !control.InvokeRequired;
        }
    }
}
