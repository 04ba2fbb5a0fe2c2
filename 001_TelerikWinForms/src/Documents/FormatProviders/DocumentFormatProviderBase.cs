/*
 * Base for document format providers, where byte-array import and export are built on the abstract
 * stream versions through an in-memory stream.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Telerik.WinForms.Documents.FormatProviders
{
    public abstract class DocumentFormatProviderBase : IDocumentFormatProvider
    {
        public abstract string Name { get; }

        public abstract IEnumerable<string> SupportedExtensions { get; }
        
        /// <summary>
        /// Built from the first supported extension, so ".docx" gives "DOCX Files"; an empty
        /// extension list makes First throw.
        /// </summary>
        public virtual string FilesDescription
        {
            get 
            { 
                return this.SupportedExtensions.First().Trim('.').ToUpper() + " Files";
            }
        }

        public abstract bool CanImport { get; }

        public abstract bool CanExport { get;  }

        public virtual Model.RadDocument Import(byte[] input)
        {
            using (MemoryStream input1 = new MemoryStream(input))
                return this.Import((Stream)input1);
        }

        public abstract Model.RadDocument Import(Stream input);

        public virtual byte[] Export(Model.RadDocument document)
        {
            // The document is laid out before the stream export runs.
            document.EnsureDocumentMeasuredAndArranged();
            using (MemoryStream memoryStream = new MemoryStream())
            {
                this.Export(document, (Stream)memoryStream);
                return memoryStream.ToArray();
            }
        }

        public abstract void Export(Model.RadDocument document, Stream output);
    }
}
