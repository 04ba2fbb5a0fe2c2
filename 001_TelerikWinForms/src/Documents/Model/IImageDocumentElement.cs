/*
 * Contract for a document element that holds an image, covering size and rotation, the image data
 * in several forms (extension, raw data, bytes, source URI, bitmap) and a way to reach the root
 * document.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents a document element that can have an image
    /// </summary>
    internal interface IImageDocumentElement
    {
        double Height { get; set; }
        double Width { get; set; }
        Size Size { get; set; }
        double RotateAngle { get; set; }
        string Extension { get; set; }
        string RawData { get; set; }
        BitmapImage ImageSource { get; }
        Uri UriSource { get; set; }
        byte[] ImageBytes { get; set; }
        RadDocument GetRootDocument();
        /// <summary>
        /// ImageSource has no setter, so a new bitmap is supplied through this method instead.
        /// </summary>
        void SetImageSource(BitmapImage newImageSource);
    }
}
