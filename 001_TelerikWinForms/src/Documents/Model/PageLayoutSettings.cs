/*
 * Stores a page width and height, either in its own fields or, once an owner document is attached,
 * through that document's SectionDefaultPageSize. Width and Height read from the document when one
 * is set and otherwise from the fields. Their setters always update the field and also push to the
 * document when present. SetOwnerDocument pushes the locally held size into a newly attached
 * document.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using RDS = Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Settings for page layout in a document
    /// </summary>
    [Obsolete("This class is obsolete. Please use RadDocument.SectionDefaultPageSize property instead.")]
    [TypeConverter(typeof(PageLayoutSettingsConverter))]
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class PageLayoutSettings
    {
        /// <summary>
        /// Null until a document is given through the constructor or SetOwnerDocument; while null,
        /// every read and write stays local.
        /// </summary>
        private RadDocument ownerDocument;
        private double width;
        private double height;

        /// <summary>
        /// Page width
        /// </summary>
        public float Width
        {
            get
            {
                if (this.ownerDocument != null)
                {
                    // The document's size wins over the local field, so changes made directly on
                    // the document show here.
                    return (float)this.ownerDocument.SectionDefaultPageSize.Width;
                }
                return (float)this.width;
            }
            set
            {
                this.width = value;
                if (this.ownerDocument != null)
                {
                    // Only width changes; the document's current height is reused, e.g. setting
                    // 600 on a 500×700 size gives 600×700.
                    this.ownerDocument.SectionDefaultPageSize = new RDS.Size(this.width,
                        this.ownerDocument.SectionDefaultPageSize.Height);
                }
            }
        }

        /// <summary>
        /// Page height
        /// </summary>
        public float Height
        {
            get
            {
                if (this.ownerDocument != null)
                {
                    return (float)this.ownerDocument.SectionDefaultPageSize.Height;
                }
                return (float)this.height;
            }
            set
            {
                this.height = value;
                if (this.ownerDocument != null)
                {
                    // Mirrors the Width setter, keeping the document's current width.
                    this.ownerDocument.SectionDefaultPageSize = new RDS.Size(this.ownerDocument.SectionDefaultPageSize.Width,
                        this.height);
                }
            }
        }

        /// <summary>
        /// Size
        /// </summary>
        public SizeF Size
        {
            get
            {
                // Built from the local fields only, never from the owner document.
                return new SizeF((float)this.width, (float)this.height);
            }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public PageLayoutSettings()
            : this(PaperTypes.Letter)
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public PageLayoutSettings(PaperTypes paperType)
        {
            // Paper type is turned into a size once here; no document is attached yet.
            RDS.Size size = PaperTypeConverter.ToSize(paperType);
            this.width = size.Width;
            this.height = size.Height;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public PageLayoutSettings(float width, float height)
        {
            this.width = width;
            this.height = height;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public PageLayoutSettings(PageLayoutSettings originalSettings)
        {
            // No owner exists yet, so the copied values land only in the local fields.
            this.CopyProperties(originalSettings);
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public PageLayoutSettings(RadDocument radDocument)
        {
            // Width and height stay zero here; reads go through the document instead.
            this.ownerDocument = radDocument;
        }

        internal void SetOwnerDocument(RadDocument radDocument)
        {
            this.ownerDocument = radDocument;
            // Overwrites the document's default page size with this object's stored values.
            this.ownerDocument.SectionDefaultPageSize = new RDS.Size(this.width, this.height);
        }

        private void CopyProperties(PageLayoutSettings fromSettings, PageLayoutSettings toSettings)
        {
            // Reads go through the source's getters, so a source tied to a document copies that
            // document's size.
            toSettings.Width = fromSettings.Width;
            toSettings.Height = fromSettings.Height;
        }

        /// <summary>
        /// Copies the properties from the specified settings
        /// </summary>
        public void CopyProperties(PageLayoutSettings fromSettings)
        {
            this.CopyProperties(fromSettings, this);
        }
    }
}
