/*
 * Lays out an inline image as one box that can't be split or edited and is one caret position
 * wide. Its measured size and its baseline offset both come from
 * ImageDocumentElementHelper.GetImageBoxLayoutSize, so the baseline sits at the image's full
 * height. Its text is empty and it cannot be fragmented or turned into a layout element: those
 * calls throw.
 */
using System;
using Telerik.WinForms.Documents.Core;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Layout
{
    public class ImageLayoutBox : InlineLayoutBox
    {
        public override bool IsReadonly
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Keeps its width even when it is the last box on a line.
        /// </summary>
        public override bool HasWidthAtTheEndOfLine
        {
            get
            {
                return true;
            }
        }

        public override bool IsSplittable
        {
            get
            {
                return false;
            }
        }

        public override string Text
        {
            get
            {
                return string.Empty;
            }
            set
            {
                throw new NotImplementedException();
            }
        }


        protected override bool CanCreateLayoutBoxesFromContent
        {
            get
            {
                return false;
            }
        }


        /// <summary>
        /// Gets or sets the Image Inline associated with this box.
        /// </summary>
        public ImageInline AssociatedInlineImage
        {
            get
            {
                // Casts the associated element, so this throws if the box is bound to anything
                // other than an ImageInline.
                return (ImageInline)this.AssociatedDocumentElement;
            }
            set
            {
                this.AssociatedDocumentElement = value;
            }
        }

        public override float BaselineOffset
        {
            get
            {
                SizeF linesLayoutSize = ImageDocumentElementHelper.GetImageBoxLayoutSize(this.AssociatedInlineImage);
                return linesLayoutSize.Height;
            }
        }

        public override int PositionsCountInBox
        {
            get
            {
                return 1;
            }
        }

        /// <summary>
        /// Creates a new instance of the ImageLayoutBox class.
        /// </summary>
        public ImageLayoutBox(DocumentElement parentElement, DocumentStructureCollection collection)
            : base(parentElement, collection, false)
        {
        }

        /// <summary>
        /// Throws NotSupportedException for every call.
        /// </summary>
        public override LayoutElement CreateLayoutElement()
        {
            throw new NotSupportedException();
        }

        public override string ToString()
        {
            // Describes the box by its image source's URI in double quotes, for debugging.
            return "\"" + this.AssociatedInlineImage.ImageSource.UriSource + "\"";
        }

        /// <summary>
        /// Because IsSplittable is false, callers are expected not to ask for a fragment; if they
        /// do, this throws.
        /// </summary>
        public override LayoutBox CreateNewFragment(float availableWidth, bool isFirstBoxInLine)
        {
            throw new InvalidOperationException("Image cannot be split!");
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            return ImageDocumentElementHelper.GetImageBoxLayoutSize(this.AssociatedInlineImage);
        }
    }
}
