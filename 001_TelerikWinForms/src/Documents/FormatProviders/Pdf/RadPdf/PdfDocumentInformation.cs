/*
 * Fills the document information dictionary from PdfDocumentInfo, adding only the fields that are
 * non-empty and, when asked, a creation date stamped with the local time and its offset from UTC.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfDocumentInformation : PdfDictionaryObject
    {
        public PdfDocumentInformation(PdfDocumentInfo documentInfo)
        {
            if(!string.IsNullOrEmpty(documentInfo.Title))
                this.Dictionary["Title"] = documentInfo.Title;

            if(!string.IsNullOrEmpty(documentInfo.Author))
                this.Dictionary["Author"] = documentInfo.Author;

            if(!string.IsNullOrEmpty(documentInfo.Subject))
                this.Dictionary["Subject"] = documentInfo.Subject;

            if(!string.IsNullOrEmpty(documentInfo.Keywords))
                this.Dictionary["Keywords"] = documentInfo.Keywords;

            if(!string.IsNullOrEmpty(documentInfo.Creator))
                this.Dictionary["Creator"] = documentInfo.Creator;

            if(!string.IsNullOrEmpty(documentInfo.Producer))
                this.Dictionary["Producer"] = documentInfo.Producer;

            // The date takes the PDF form D:YYYYMMDDHHmmSS followed by the offset. Example: at
            // UTC+02:00 the span is 2 hours and the sign "+", giving the suffix +02'00'; on a
            // machine at UTC the sign is "Z" and the suffix Z00'00'.
            if(documentInfo.IncludeCreationDate)
            {
                DateTime now = DateTime.Now;
                DateTime utc = now.ToUniversalTime();
                TimeSpan span = now - utc;

                string sign = "-";
                if(utc == now)
                    sign = "Z";
                else if(utc < now)
                    sign = "+";

                // The hours and minutes of a negative span are themselves negative, so west-of-UTC
                // offsets are formatted with their absolute values after the "-" sign.
                this.Dictionary["CreationDate"] = string.Format("D:{0:yyyyMMddHHmmss}{1}{2:00}'{3:00}'", 
                    now, sign, Math.Abs(span.Hours), Math.Abs(span.Minutes));
            }
        }
    }
}
