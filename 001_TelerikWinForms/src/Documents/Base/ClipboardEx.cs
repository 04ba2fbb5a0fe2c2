/*
 * Moves rich-text fragments, plain text and images between the editor and the Windows clipboard.
 * On copy, SetDocument stores a fresh GUID string under a private format and adds an RTF export.
 * The fragment itself stays in memory, labelled with that GUID. On paste, GetDocument first tries
 * that GUID, so a copy made in this process returns the stored fragment. Otherwise it tries each
 * handler in ClipboardHandlers order (RTF, HTML, Unicode text by default), importing the clipboard
 * string through the handler's provider, and finally falls back to a bitmap.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Base
{
    public static class ClipboardEx
    {
        /// <summary>
        /// Taken only in SetDocument, around the writes to documentClipboardData and
        /// CopiedDocumentFragment.
        /// </summary>
        private static readonly object lockObject = new object();

        /// <summary>
        /// Gets the list containing the registered clipboard handlers.
        /// </summary>
        public static List<ClipboardHandler> ClipboardHandlers { get; private set; }

        /// <summary>
        /// The key arguments are passed on but GetText never reads them, so this is true exactly
        /// when the clipboard holds non-empty text.
        /// </summary>
        public static bool ContainsText(KeyEventArgs pasteKeyEventArgs)
        {
            var text = GetText(pasteKeyEventArgs);
            bool result = !string.IsNullOrEmpty(text);
            return result;
        }

        /// <summary>
        /// Assigned only when SetDocument gets a non-null, non-empty fragment, so copying an empty
        /// fragment leaves the previous value in place.
        /// </summary>
        private static DocumentFragment documentClipboardData = null;
        private static string textData = null;

        /// <summary>
        /// Name of the custom clipboard format under which only the GUID label is stored, never the
        /// document content.
        /// </summary>
        private static readonly string RadDocumentGUID = "RadDocumentGUID";

        /// <summary>
        /// Runs before any member is used, so ClipboardHandlers already holds the three default
        /// handlers. Providers are looked up once here, so a null returned for an extension stays
        /// null in that handler.
        /// </summary>
        static ClipboardEx()
        {
            ClipboardHandlers = new List<ClipboardHandler>();

            FillFormatProviderOrderList();
        }

        /// <summary>
        /// Pairs a copied fragment with the GUID written to the clipboard, so a paste can check
        /// that the clipboard still holds what this process copied.
        /// </summary>
        private class LabeledDocumentFragment
        {
            public string Label { get; private set; }

            public DocumentFragment Fragment { get; private set; }

            public LabeledDocumentFragment(string label, DocumentFragment fragment)
            {
                this.Label = label;
                this.Fragment = fragment;
            }
        }

        /// <summary>
        /// Only one fragment is kept: each SetDocument replaces it, and a paste whose GUID label
        /// does not match clears it.
        /// </summary>
        private static LabeledDocumentFragment CopiedDocumentFragment;

        /// <summary>
        /// Checks only whether some format GetDocument would try is present, not whether it
        /// imports. GetDocument can therefore still return null when this returns true.
        /// </summary>
        public static bool ContainsDocument(KeyEventArgs pasteKeyEventArgs)
        {
            if (Clipboard.ContainsData(RadDocumentGUID))
            {
                return true;
            }

            foreach (var clipboardHandler in ClipboardHandlers)
            {
                if (Clipboard.ContainsData(clipboardHandler.ClipboardDataFormat))
                {
                    return true;
                }
            }

            if (Clipboard.ContainsImage())
            {
                return true;
            }

            return false;
        }


        /// <summary>
        /// Assigns the text to the clipboard.
        /// </summary>
        /// <param name="e">The <see cref="T:System.Windows.Forms.KeyEventArgs"/> instance containing the event data.</param>
        /// <param name="textData">The text.</param>
        public static void SetText(KeyEventArgs e, string textData)
        {
            DataObject dataObject = new DataObject();
            ClipboardEx.SetText(e, textData, dataObject);
            Clipboard.SetDataObject(dataObject);
        }

        /// <summary>
        /// Fills the given data object without touching the clipboard, so the caller can add more
        /// formats before placing it with SetDataObject.
        /// </summary>
        public static void SetText(KeyEventArgs e, string textData, DataObject dataObject)
        {
            dataObject.SetText(textData);

            ClipboardEx.textData = textData;
        }

        /// <summary>
        /// Returns an empty string rather than null when the clipboard has no text.
        /// </summary>
        public static string GetText(KeyEventArgs e)
        {
            if (Clipboard.ContainsText())
            {
                return Clipboard.GetText();
            }

            return string.Empty;
        }

        /// <summary>
        /// Assigns the document fragment to the clipboard.
        /// </summary>
        /// <param name="documentFragment">The document fragment.</param>
        public static void SetDocument(DocumentFragment documentFragment)
        {
            // Clipboard.SetDataObject without the copy flag, unlike SetDataObject below, does not
            // keep the data on the clipboard after the application exits.
            DataObject dataObject = new DataObject();

            ClipboardEx.SetDocument(documentFragment, dataObject);
            Clipboard.SetDataObject(dataObject);
        }

        /// <summary>
        /// A new GUID on every copy means an older copy's label never matches the fragment stored
        /// now.
        /// </summary>
        private static void SetDocumentFragmentData(DocumentFragment documentFragment, IDataObject dataObject)
        {
            //There is no need the data object to hold more then this GUID data - 
            //this is necessary in order the label to be validated without checking the whole document deeply
            Guid labelGuid = Guid.NewGuid();
            string guidString = labelGuid.ToString();

            //we store the copied document fragment in memory and retrieve it directly when pasting it
            CopiedDocumentFragment = new LabeledDocumentFragment(guidString, documentFragment);

            dataObject.SetData(RadDocumentGUID, guidString);
        }

        /// <summary>
        /// Renders the fragment as RTF so other applications can paste it. If no RTF provider is
        /// registered or it cannot export, no RTF format is added.
        /// </summary>
        private static void SetRtfData(DocumentFragment documentFragment, IDataObject dataObject)
        {
            string rtfText = null;

            IDocumentFormatProvider rtfProvider = DocumentFormatProvidersManager.GetProviderByExtension("rtf");
            if (rtfProvider != null && rtfProvider.CanExport)
            {
                RadDocument exporterDocument = new RadDocument();
                exporterDocument.MeasureAndArrangeInDefaultSize();

                exporterDocument.InsertFragmentPublicSubstitute(documentFragment);

                using (MemoryStream rtfStream = new MemoryStream())
                {
                    rtfProvider.Export(exporterDocument, rtfStream);

                    // Export leaves the position at the end of the stream; without rewinding,
                    // ReadToEnd would return an empty string.
                    rtfStream.Seek(0, SeekOrigin.Begin);

                    StreamReader reader = new StreamReader(rtfStream);

                    rtfText = reader.ReadToEnd();
                }
            }

            if (rtfText != null)
            {
                dataObject.SetData(DataFormats.Rtf, rtfText);
            }
        }

        /// <summary>
        /// The GUID step and the RTF step each swallow their own exceptions, so one failing does
        /// not stop the other. The data object may end up with both formats, one, or none.
        /// </summary>
        public static void SetDocument(DocumentFragment documentFragment, IDataObject dataObject)
        {
            bool locked = false;
            try
            {
                // The ref flag becomes true only once the lock is held, so the finally block exits
                // only a lock that was actually entered.
                System.Threading.Monitor.Enter(lockObject, ref locked);

                if (documentFragment != null && !documentFragment.IsEmpty)
                {
                    documentClipboardData = documentFragment;
                }

                try
                {
                    // Runs even for a null or empty fragment, so the stored label then points at
                    // that fragment; pasting it yields null and GetDocument moves on to the
                    // handlers.
                    SetDocumentFragmentData(documentFragment, dataObject);
                }
                catch
                {
                }

                try
                {
                    SetRtfData(documentFragment, dataObject);
                }
                catch
                {
                }
            }
            finally
            {
                if (locked)
                {
                    System.Threading.Monitor.Exit(lockObject);
                }
            }
        }

        /// <summary>
        /// List order is paste priority: when RTF, HTML and text are all present, GetDocument
        /// imports the RTF. Only the HTML handler has a filter, which removes the clipboard header
        /// lines first.
        /// </summary>
        private static void FillFormatProviderOrderList()
        {
            ClipboardHandler rtfHandler = new ClipboardHandler();
            rtfHandler.DocumentFormatProvider = DocumentFormatProvidersManager.GetProviderByExtension("rtf");
            rtfHandler.ClipboardDataFormat = DataFormats.Rtf;
            ClipboardHandlers.Add(rtfHandler);

            ClipboardHandler htmlHandler = new ClipboardHandler();
            htmlHandler.DocumentFormatProvider = DocumentFormatProvidersManager.GetProviderByExtension("html");
            htmlHandler.ClipboardDataFormat = DataFormats.Html;
            htmlHandler.ClipboardStringFilter = new Func<string, string>(ClipboardEx.StripHtmlClipboardFormatHeaders);
            ClipboardHandlers.Add(htmlHandler);

            ClipboardHandler txtHandler = new ClipboardHandler();
            txtHandler.DocumentFormatProvider = DocumentFormatProvidersManager.GetProviderByExtension("txt");
            txtHandler.ClipboardDataFormat = DataFormats.UnicodeText;
            ClipboardHandlers.Add(txtHandler);
        }

        /// <summary>
        /// formatExtension is ignored; the handler is found from dataFormat alone.
        /// </summary>
        public static DocumentFragment GetDocumentFromClipboard(string dataFormat, string formatExtension, Func<string, string> clipboardStringFilter = null)
        {
            return GetDocumentFromClipboard(dataFormat, clipboardStringFilter);
        }

        /// <summary>
        /// Accepts only data whose runtime type is exactly string; any other clipboard object, or a
        /// missing format, yields null. The filter runs before both the GUID comparison and the
        /// import.
        /// </summary>
        public static DocumentFragment GetDocumentFromClipboard(string dataFormat, Func<string, string> clipboardStringFilter = null)
        {
            String dataObject = null;

            object clipboardData = Clipboard.GetData(dataFormat);
            if (clipboardData != null && (clipboardData.GetType() == typeof(String)))
            {
                dataObject = (string)clipboardData;
            }

            if (dataObject == null)
            {
                return null;
            }

            if (clipboardStringFilter != null)
            {
                dataObject = clipboardStringFilter(dataObject);
            }

            if (dataFormat == RadDocumentGUID)
            {
                if (CopiedDocumentFragment != null)
                {
                    if (CopiedDocumentFragment.Label == dataObject)
                    {
                        // Returns the very instance stored at copy time, so no RTF or HTML parsing
                        // happens for pastes within this process.
                        return CopiedDocumentFragment.Fragment;
                    }
                    else
                    {
                        // A label that no longer matches means the clipboard was overwritten by
                        // another copy, so the stored fragment is dropped.
                        CopiedDocumentFragment = null;
                    }
                }
            }
            else
            {
                RadDocument clipboardDocument = null;
                // If several handlers share a format, the first one in the list is used.
                var clipboardHandler = ClipboardHandlers.Where(i => i.ClipboardDataFormat == dataFormat).FirstOrDefault();
                if (clipboardHandler != null
                    && clipboardHandler.DocumentFormatProvider != null
                    && clipboardHandler.DocumentFormatProvider.CanImport)
                {
                    using (MemoryStream dataStream = new MemoryStream())
                    {
                        // The writer is flushed but not disposed, because disposing it would close
                        // dataStream before Import reads it.
                        StreamWriter writer = new StreamWriter(dataStream);

                        writer.Write(dataObject);
                        writer.Flush();

                        dataStream.Seek(0, System.IO.SeekOrigin.Begin);

                        try
                        {
                            // Import failures are swallowed and treated like an unsupported
                            // format: the method returns null and GetDocument tries the next
                            // handler.
                            clipboardDocument = clipboardHandler.DocumentFormatProvider.Import(dataStream);
                        }
                        catch (Exception)
                        { }
                    }
                }

                if (clipboardDocument != null)
                {
                    bool isLastParagraphClosed = true;
                    // A trailing paragraph tagged as unclosed by the importer is untagged and
                    // recorded as IsLastParagraphClosed = false on the fragment. If the last block
                    // is not a Paragraph, for example a table, the fragment counts as closed.
                    Paragraph lastParagraph = clipboardDocument.Sections.Last.Blocks.Last as Paragraph;
                    if (lastParagraph != null && lastParagraph.Tag == FormatProviderUtils.UNCLOSED_PARAGRAPH_TAG)
                    {
                        isLastParagraphClosed = false;
                        lastParagraph.Tag = null;
                    }

                    var df = new DocumentFragment(clipboardDocument);
                    df.IsLastParagraphClosed = isLastParagraphClosed;
                    return df;
                }
            }

            return null;
        }

        /// <summary>
        /// Wraps the clipboard bitmap in a fragment holding a single ImageInline, or returns null
        /// when there is no image.
        /// </summary>
        private static DocumentFragment GetImageFromClipboard()
        {
            System.Drawing.Image image = Clipboard.GetImage();

            if (image == null) { return null; }

            ImageInline imageInline = new ImageInline(new WriteableBitmap(image));

            DocumentFragment result = new DocumentFragment();
            result.Add(imageInline);

            return result;
        }


        /// <summary>
        /// Tries sources in order: own GUID, then each handler, then an image; the first non-null
        /// result wins. For example, after copying in the editor and then copying in another
        /// program, the GUID format is gone, GetData returns null, and the RTF or HTML from that
        /// program is imported instead.
        /// </summary>
        public static DocumentFragment GetDocument()
        {
            var result = GetDocumentFromClipboard(RadDocumentGUID);

            if (result == null)
            {
                foreach (var clipboardHandler in ClipboardHandlers)
                {
                    result = GetDocumentFromClipboard(clipboardHandler.ClipboardDataFormat, clipboardHandler.ClipboardStringFilter);
                    if (result != null) { break; }
                }
            }

            if (result == null)
            {
                result = GetImageFromClipboard();
            }

            return result;
        }

        //
        // Summary:
        //     This method strips the leading header lines of the html clipboard format,
        //     which contain metadata, and keeps the html fragment that follows.
        //
        // Parameters:
        //   clipboardText:
        //     The string that represents the full content of the clipboard.
        //
        // Returns:
        //     Returns the filtered string representing the desired html fragment.
        public static string StripHtmlClipboardFormatHeaders(string clipboardText)
        {
            // handle inconsistent new line handling in clipboards
            string[] lines = TelerikHelper
                                .CleanUpNewLines(clipboardText)
                                .Split(lineSeparator, StringSplitOptions.None);

            // find the first line which is the start of the html content (the first line which doesn't contain ':')
            IEnumerable<string> final = lines.SkipWhile(line => line.Contains(':'));
            // Keeps the first line without a colon and every line after it, joined with
            // Environment.NewLine. For "Version:0.9", "StartHTML:00000097", "<html>", "<a
            // href=\"x:y\">", the first two lines are dropped and the last two kept, even though
            // the last contains a colon. If every line has a colon, the result is empty.
            return string.Join(Environment.NewLine, final);
        }

        /// <summary>
        /// The copy flag set to true keeps the data on the clipboard after the application exits.
        /// </summary>
        public static void SetDataObject(IDataObject dataObject)
        {
            Clipboard.SetDataObject(dataObject, true);
        }

        /// <summary>
        /// Only "\r\n" is split on, after CleanUpNewLines has processed the text.
        /// </summary>
        private static readonly string[] lineSeparator = new string[]
        {
            "\r\n"
        };
    }
}
