/*
 * Records a size change of one layout element: its previous size and whether width, height or both
 * changed. Update merges later changes with OR, so a flag stays set once raised. Next lets records
 * form a singly linked chain.
 */
namespace Telerik.WinForms.Documents.Layout
{
    public class SizeChangedInfo
    {
        internal SizeChangedInfo Next;
        private LayoutElement element;
        private bool heightChanged;
        private Telerik.WinForms.Documents.Model.SizeF previousSize;
        private bool widthChanged;

        internal LayoutElement Element
        {
            get { return element; }
        }

        public bool HeightChanged
        {
            get { return heightChanged; }
        }

        public Telerik.WinForms.Documents.Model.SizeF PreviousSize
        {
            get { return previousSize; }
        }

        public bool WidthChanged
        {
            get { return widthChanged; }
        }

        public SizeChangedInfo(LayoutElement element, Telerik.WinForms.Documents.Model.SizeF previousSize, bool widthChanged, bool heightChanged)
        {
            this.element = element;
            this.previousSize = previousSize;
            this.widthChanged = widthChanged;
            this.heightChanged = heightChanged;
        }

        /// <summary>
        /// Only ever raises flags and never clears them. The previous size recorded at construction
        /// is kept unchanged.
        /// </summary>
        internal void Update(bool widthChanged, bool heightChanged)
        {
            this.widthChanged = this.widthChanged || widthChanged;
            this.heightChanged = this.heightChanged || heightChanged;
        }
    }
}
