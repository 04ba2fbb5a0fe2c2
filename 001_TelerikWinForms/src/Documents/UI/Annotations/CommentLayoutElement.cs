/*
 * Measures the size of one comment balloon. Its width is the width offered, and its height is the
 * comment body's height, measured at that width minus the editor margin's left and right, plus the
 * margin's top and bottom. The result is cached after the first Measure, and CommentsPaneLayout
 * may later shrink the height through SetHeight.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Thickness = Telerik.WinControls.RichTextEditor.UI.Thickness;

namespace Telerik.WinForms.Documents.UI.Annotations
{
    public class CommentLayoutElement
    {
        private bool measured;
        private Model.Comment myComment;
        private Model.SizeF desiredSize;
        private float desiredY;
        private Thickness editorMargin;

        public CommentLayoutElement(Model.Comment comment, Thickness margin)
        {
            this.myComment = comment;
            this.editorMargin = margin;
        }

        public float DesiredY
        {
            get
            {
                return this.desiredY;
            }
            set
            {
                this.desiredY = value;
            }
        }

        public Model.SizeF DesiredSize
        {
            get
            {
                return this.desiredSize;
            }
        }

        public void SetHeight(float newHeight)
        {
            this.desiredSize.Height = newHeight;
        }

        /// <summary>
        /// Returns the cached size on later calls even if a different size is passed; only a new
        /// instance measures again.
        /// </summary>
        public Model.SizeF Measure(Model.SizeF size)
        {
            if (this.measured)
            {
                return desiredSize;
            }

            this.MeasureCore(size);
            this.measured = true;
            return this.desiredSize;
        }

        private void MeasureCore(Model.SizeF size)
        {
            // Example: width 270 with margins of 10 on every side gives an editor width of 250. A
            // body 60 high then gives a desired size of 270 by 80.
            float editorWidth = size.Width - (float)(this.editorMargin.Left + this.editorMargin.Right);
            Model.SizeF editorSize = new Model.SizeF(editorWidth, Model.RadDocument.MAX_DOCUMENT_SIZE.Height);
            myComment.Body.Measure(editorSize);
            Model.SizeF editorDesiredSize = myComment.Body.DesiredSize;
            Model.SizeF desiredSize = new Model.SizeF(size.Width, editorDesiredSize.Height + (float)(this.editorMargin.Top + this.editorMargin.Bottom));
            this.desiredSize = desiredSize;
        }
    }
}
