namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The line style of a border. Inherit takes the style from the enclosing element (a cell from its table).
    /// </summary>
    public enum BorderStyle
    {
        Inherit,
        None,
        Single,
        Dotted,
        Dashed,
        DashSmallGap,
        DotDash,
        DotDotDash,
        Double,
        THINSMALLGAP,
        ThreeD,
        ThreeDEmboss,
        ThreeDEngrave,
        Engrave,
    }
}
