/*
 * Holds one content object and keeps the child list in step with it. A RadElement content becomes
 * the only child this setter adds, and replacing it removes the old element first.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    public class ContentControl : FrameworkElement
    {
        private object content;

        public object Content
        {
            get
            {
                return this.content;
            }
            set
            {
                // Reassigning the same reference returns early instead of removing and re-adding
                // the child.
                if (this.content == value)
                {
                    return;
                }

                if (this.content is RadElement)
                {
                    this.Children.Remove((RadElement)this.content);
                }

                this.content = value;

                if (this.content is RadElement)
                {
                    this.Children.Add((RadElement)this.content);
                }
            }
        }
    }
}
