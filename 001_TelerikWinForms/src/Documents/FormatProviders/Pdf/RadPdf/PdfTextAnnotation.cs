/*
 * Creates a PDF text annotation whose icon name comes from the annotation type and whose shown
 * text is stored in Contents.
 */
using System;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfTextAnnotation : PdfAnnotation
    {
        private string text;
        private bool open;

        /// <summary>
        /// Each set updates both the field and the Open entry, keeping them in step.
        /// </summary>
        public bool Open
        {
            get { return this.open; }
            set
            {
                this["Open"] = value;
                this.open = value;
            }
        }

        public string Text
        {
            get { return this.text; }
            set
            {
                this.text = value;
                // A null title removes T instead of writing an empty entry.
                if (value != null)
                    this["T"] = value;
                else
                    this.Remove("T");
            }
        }

        public PdfTextAnnotation(string text, PdfTextAnnotationType annotationType, SizeF pageSize, RectangleF rectangle)
            : base(pageSize, rectangle)
        {
            this["Subtype"] = new PdfName("Text");
            this["Name"] = GetNameForAnnotationType(annotationType);
            // The constructor's text goes to Contents, not to the T entry managed by Text, so the
            // Text property stays null until set.
            this["Contents"] = text;
        }

        private string GetNameForAnnotationType(PdfTextAnnotationType annotationType)
        {
            // Unlisted enum values throw NotSupportedException.
            switch (annotationType)
            {
                case PdfTextAnnotationType.Comment:
                    return "Comment";
                case PdfTextAnnotationType.Key:
                    return "Key";
                case PdfTextAnnotationType.Note:
                    return "Note";
                case PdfTextAnnotationType.Help:
                    return "Help";
                case PdfTextAnnotationType.NewParagraph:
                    return "NewParagraph";
                case PdfTextAnnotationType.Paragraph:
                    return "Paragraph";
                case PdfTextAnnotationType.Insert:
                    return "Insert";
                default:
                    throw new NotSupportedException();
            }
        }
    }
}
