using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.UI.TextBlocks
{
    /// <summary>
    /// A run of text with one formatting, inside a text block (implemented by RunProperties).
    /// </summary>
    public interface IRadRun
    {
        string Text { get; set; }

        FlowDirection FlowDirection { get; set; }

        double FontSize { get; set; }

        FontFamily FontFamily { get; set; }

        FontWeight FontWeight { get; set; }

        FontStyle FontStyle { get; set; }

        Color ForegroundColor { get; set; }
    }

    /// <summary>
    /// The element that shows a span's text on a page (implemented by RadTextBlock): its text and formatting,
    /// its place and size, its baseline, and the runs it is made of.
    /// </summary>
    public interface IRadTextBlock
    {
        string Text { get; set; }

        double FontSize { get; set; }

        FontFamily FontFamily { get; set; }

        FontWeight FontWeight { get; set; }

        FontStyle FontStyle { get; set; }

        Color ForegroundColor { get; set; }

        double Top { get; set; }

        double Left { get; set; }

        double Width { get; set; }

        double Height { get; set; }

        FlowDirection FlowDirection { get; set; }

        double LineHeight { get; set; }

        double LineBaselineOffset { get; set; }

        double GetBaselineOffset();

        double GetBaselineRenderingDifference(double lineBaselineOffset);

        FrameworkElement GetUIElement();

        void SetClip(Rect? newClip);

        void ReleaseAndClearInlines(ObjectPool pool);

        void SetInlines(IEnumerable<IRadRun> runs);

        bool HasInlines();

        void ClearInlines();
    }
}
