/*
 * Holds a page's resource dictionary and hands out short resource names for fonts and images,
 * registering each object under Font or XObject the first time it is asked for.
 */
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfPageResources : PdfDictionary
    {
        private List<PdfType0Font> Fonts;
        private List<PdfImage> Images;

        private PdfDictionary FontDictionary;
        private PdfDictionary XObjectDictionary;

        public PdfPageResources(PdfProcSet procSet)
        {
            this["ProcSet"] = new PdfReference(procSet);
            this.Fonts = new List<PdfType0Font>();
            this.Images = new List<PdfImage>();
            this.FontDictionary = new PdfDictionary();
            this["Font"] = this.FontDictionary;
            this.XObjectDictionary = new PdfDictionary();
            this["XObject"] = this.XObjectDictionary;
        }

        public PdfName this[PdfType0Font font]
        {
            get
            {
                // Lookup is by reference identity; the first font gets F0, the next distinct one
                // F1, and asking again for the first returns F0 without adding it twice.
                for (int i = 0; i < this.Fonts.Count; i++)
                {
                    if (this.Fonts[i] == font)
                    {
                        return new PdfName("F" + i);
                    }
                }
                // The new entry's index is the current count, keeping names and list positions in
                // step.
                int num = this.Fonts.Count;
                this.Fonts.Add(font);
                this.FontDictionary["F" + num] = new PdfReference(font);
                return new PdfName("F" + num);
            }
        }

        public PdfName this[PdfImage image]
        {
            get
            {
                for (int i = 0; i < this.Images.Count; i++)
                {
                    if (this.Images[i] == image)
                    {
                        return new PdfName("I" + i);
                    }
                }
                var num = this.Images.Count;
                this.Images.Add(image);
                this.XObjectDictionary["I" + num] = new PdfReference(image);
                return new PdfName("I" + num);
            }
        }
    }
}
