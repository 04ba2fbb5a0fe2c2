/*
 * Holds a tab stop's type, leader and position as plain settable values, with no validation or
 * logic.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    using System;
    using Telerik.WinForms.Documents.Model;

    public class TabStopInfo
    {
        public TabStopType Type { get; set; }
        public TabStopLeader Leader { get; set; }
        public double Position { get; set; }
    }
}
