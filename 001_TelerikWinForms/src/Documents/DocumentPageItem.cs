using System;
using System.ComponentModel;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using System.ComponentModel.Design;
using System.Windows.Forms.Design;

namespace Telerik.WinForms.Documents
{
    /// <summary>
    /// Represents an kind of convenient object that encapsulates 
    /// information about a single page and its corresponding document and section.
    /// </summary>
    [Obsolete("This class has been deprecated.")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class DocumentPageItem : INotifyPropertyChanged
    {
        private RadDocument document;
        private SectionLayoutBox sectionBox;
        private int pageIndex;

        /// <summary>
        /// The constructor assigns the fields directly and raises no PropertyChanged, and it
        /// performs no null or range checks.
        /// </summary>
        public DocumentPageItem(RadDocument document, SectionLayoutBox sectionBox, int pageIndex)
        {
            this.document = document;
            this.sectionBox = sectionBox;
            this.pageIndex = pageIndex;
        }

        /// <summary>
        /// The document that the <see cref="SectionLayoutBox"/> belogns to.
        /// </summary>
        public RadDocument Document
        {
            get
            {

                return this.document;
            }
            set
            {
                // Skips the notification when the same instance is assigned again, so listeners
                // only hear of real changes; null is accepted.
                if (value != this.document)
                {
                    this.document = value;
                    this.OnPropertyChanged("Document");
                }
            }
        }

        /// <summary>
        /// The zero-based index of the page that the <see cref="SectionLayoutBox"/> spans on.
        /// </summary>
        public int PageIndex
        {
            get
            {

                return this.pageIndex;
            }
            set
            {
                if (value != this.pageIndex)
                {
                    this.pageIndex = value;
                    this.OnPropertyChanged("PageIndex");
                    // PageIndexDisplay has no setter and is derived from PageIndex, so this is its
                    // only change notification; without it, bindings to the one-based text would
                    // go stale.
                    this.OnPropertyChanged("PageIndexDisplay");
                }
            }
        }

        /// <summary>
        /// The box that contains the page.
        /// </summary>
        public SectionLayoutBox SectionBox
        {
            get
            {

                return this.sectionBox;
            }
            set
            {
                // Reference comparison, like Document; reassigning the same box raises nothing.
                if (value != this.sectionBox)
                {
                    this.sectionBox = value;
                    this.OnPropertyChanged("SectionBox");
                }
            }
        }

        /// <summary>
        /// Gets human readable form of the page index.
        /// </summary>
        public string PageIndexDisplay
        {
            get
            {
                // Converts the zero-based index to a one-based label, e.g. PageIndex 0 shows "1"
                // and 4 shows "5"; int.MaxValue would overflow here.
                return (this.PageIndex + 1).ToString();
            }
        }


        protected virtual void OnPropertyChanged(string propertyName)
        {
            // No event is raised when nothing has subscribed.
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
    }
}
