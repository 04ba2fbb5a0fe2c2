using System;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The border lines that meet at a crossing of the table border grid.
    /// </summary>
    [Flags]
    public enum CrossBorderDirection
    {
        None = 0,
        Left = 1,
        Top = 2,
        Right = 4,
        Bottom = 8,
    }
}
