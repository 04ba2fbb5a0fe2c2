/*
 * Wraps a property path string that the constructor sets once and Path exposes read-only.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    internal class PropertyPath
    {
        private string path;

        public string Path
        {
            get { return path; }
        }

        public PropertyPath(string path)
        {
            this.path = path;
        }

    }
}
