/*
 * Helpers for format providers that map a file extension to the name of the assembly holding its
 * provider and prepare a document with fields for export. Export preparation works on a deep copy.
 * It first forces nested fields into code mode, taking them in reverse document order, then
 * switches every field to the requested display mode. This runs in the main document and in each
 * child document before the copy is laid out.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders
{
    internal static class FormatProviderUtils
    {
        public static readonly string UNCLOSED_PARAGRAPH_TAG = "unclosed";

        /// <summary>
        /// Matching is exact and case-sensitive, with or without the leading dot: "htm" and ".html"
        /// both map to the Html assembly, while ".HTML" or an unknown extension returns null.
        /// </summary>
        public static string GetAssemblyNameByExtension(string extension)
        {
            string assemblyName = null;

            switch (extension)
            {
                case ".txt":
                case "txt":

                    assemblyName = "Telerik.WinForms.Documents";
                    break;

                case ".xaml":
                case "xaml":

                    assemblyName = "Telerik.WinForms.Documents.FormatProviders.Xaml";
                    break;

                case ".html":
                case "html":

                case ".htm":
                case "htm":

                    assemblyName = "Telerik.WinForms.Documents.FormatProviders.Html";
                    break;

                case ".docx":
                case "docx":

                    assemblyName = "Telerik.WinForms.Documents.FormatProviders.OpenXml";
                    break;

                case ".pdf":
                case "pdf":

                    assemblyName = "Telerik.WinForms.Documents.FormatProviders.Pdf";
                    break;
            }

            return assemblyName;
        }

        #region Fields Export

        public static RadDocument PrepareDocumentWithFieldsForExport(RadDocument originalDocument, FieldDisplayMode resultMode)
        {
            // With no fields anywhere, the original is returned as is, so callers must not change
            // the result assuming it is a copy.
            if (!ContainsFields(originalDocument))
            {
                return originalDocument;
            }

            // Field changes are applied to a copy, leaving the caller's document untouched.
            RadDocument resultDocument = originalDocument.CreateDeepCopy(true);
            PrepareDocumentWithFieldsInternal(resultDocument, resultMode);

            resultDocument.ExecuteActionOnAllChildDocuments(childDocument =>
            {
                PrepareDocumentWithFieldsInternal(childDocument, resultMode);
            });


            // The copy is measured in paged layout so field results are laid out, then its layout
            // mode is set back to the original's.
            resultDocument.LayoutMode = DocumentLayoutMode.Paged;
            resultDocument.MeasureAndArrangeInDefaultSize();
            resultDocument.LayoutMode = originalDocument.LayoutMode;
            
            return resultDocument;
        }

        static void PrepareDocumentWithFieldsInternal(RadDocument document, FieldDisplayMode resultMode)
        {
            IEnumerable<FieldRangeStart> rangeStarts = document.EnumerateChildrenOfType<FieldRangeStart>();
            // Fields are taken in reverse document order, and the list is rebuilt after each pass
            // because changing a display mode alters the document's children. The loop ends once
            // no field with nested fields is left outside code mode.
            List<FieldRangeStart> innerMostNestedFields = rangeStarts.Where(s => s.Field.HasNestedFields && s.Field.DisplayMode != FieldDisplayMode.Code).Reverse().ToList();
            while (innerMostNestedFields.Count != 0)
            {
                foreach (FieldRangeStart innerRangeStart in innerMostNestedFields)
                {
                    document.ChangeFieldDisplayModePublicSubstitute(innerRangeStart, FieldDisplayMode.Code);
                }

                rangeStarts = document.EnumerateChildrenOfType<FieldRangeStart>();
                innerMostNestedFields = rangeStarts.Where(s => s.Field.HasNestedFields && s.Field.DisplayMode != FieldDisplayMode.Code).Reverse().ToList();
            }

            //At this point in the document there are some fields who still have DisplayMode.Code (also detached ones).
            //We need to change their DisplayMode into the requested in order to measure the field results and then export them.
            List<FieldRangeStart> fieldRangeStarts = document.EnumerateChildrenOfType<FieldRangeStart>().Reverse().ToList();
            // Runs over a fresh reversed list taken after the nested pass, and only changes fields
            // not already in resultMode.
            foreach(FieldRangeStart rangeStart in fieldRangeStarts)
            {
                if (rangeStart.Field.DisplayMode != resultMode)
                {
                    document.ChangeFieldDisplayModePublicSubstitute(rangeStart, resultMode);
                }
            }

            
        }

        /// <summary>
        /// Checks the main document first and returns early on a match; otherwise each child
        /// document is checked and the captured flag is set on any match.
        /// </summary>
        static bool ContainsFields(RadDocument document)
        {
            if (document.EnumerateChildrenOfType<FieldRangeStart>().Any())
            {
                return true;
            }

            bool result = false;
            document.ExecuteActionOnAllChildDocuments(childDocument =>
            {
                if (childDocument.EnumerateChildrenOfType<FieldRangeStart>().Any())
                {
                    result = true;
                }
            });

            return result;
        }

        #endregion
    }
}
