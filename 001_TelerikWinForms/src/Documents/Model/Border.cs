/*
 * Immutable border description whose fields are set only by constructors, with a total order used
 * for equality and for picking the larger of two borders. CompareTo ranks by thickness, then by
 * the numeric style value, then by color. Theme color, shade and tint never take part in
 * comparison, equality or the hash, so borders differing only in those compare equal.
 */
namespace Telerik.WinForms.Documents.Model {
public class Border : System.IComparable<Border> {
  private readonly float thickness;
  private readonly BorderStyle style;
  private readonly Telerik.WinControls.RichTextEditor.UI.Color color;
  private readonly Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum themeColor;
  private readonly string themeColorShade;
  private readonly string themeColorTint;
  /// <summary>
  /// Leaves every field at its default: thickness 0, with null shade and tint.
  /// </summary>
  public Border() {
  }

  public Border(Border border) {
    this.thickness = border.Thickness;
    this.style = border.Style;
    this.color = border.Color;
    this.themeColor = border.ThemeColor;
    this.themeColorShade = border.ThemeColorShade;
    this.themeColorTint = border.ThemeColorTint;
  }

  /// <summary>
  /// The style-only and style-and-color overloads fix thickness at 1 and theme color at none; the
  /// style-only one uses black.
  /// </summary>
  public Border(BorderStyle style) {
    this.thickness = 1;
    this.style = style;
    this.color = Telerik.WinControls.RichTextEditor.UI.Colors.Black;
    this.themeColor = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.none;
  }

  public Border(BorderStyle style, Telerik.WinControls.RichTextEditor.UI.Color color) {
    this.thickness = 1;
    this.style = style;
    this.color = color;
    this.themeColor = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.none;
  }

  public Border(float thickness, BorderStyle style, Telerik.WinControls.RichTextEditor.UI.Color color) {
    this.style = style;
    this.color = color;
    this.themeColor = Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum.none;
    this.thickness = thickness;
  }

  public Border(float thickness, BorderStyle style, Telerik.WinControls.RichTextEditor.UI.Color color, Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum themeColor, string themeColorShade, string themeColorTint) {
    this.style = style;
    this.color = color;
    this.themeColor = themeColor;
    this.themeColorShade = themeColorShade;
    this.themeColorTint = themeColorTint;
    this.thickness = thickness;
  }

  public float Thickness {
    get {
      return this.thickness;
    }
  }

  public BorderStyle Style {
    get {
      return this.style;
    }
  }

  public Telerik.WinControls.RichTextEditor.UI.Color Color {
    get {
      return this.color;
    }
  }

  public Telerik.WinForms.Documents.Model.Themes.ThemeColorsEnum ThemeColor {
    get {
      return this.themeColor;
    }
  }

  internal string ThemeColorShade {
    get {
      return this.themeColorShade;
    }
  }

  internal string ThemeColorTint {
    get {
      return this.themeColorTint;
    }
  }

  /// <summary>
  /// A non-Border argument becomes null, and CompareTo ranks null below any border, so Equals
  /// returns false.
  /// </summary>
  public override bool Equals(object obj)
  {
    return this.CompareTo(obj as Border) == 0;
  }

  public override int GetHashCode() {
    return this.Style.GetHashCode() ^ this.Color.GetHashCode() ^ this.Thickness.GetHashCode();
  }

  public int CompareTo(Border other) {
    if (other == null) {
      return 1;
    }

    int thicknessCompare = this.Thickness.CompareTo(other.Thickness);
    if (thicknessCompare != 0) {
      return thicknessCompare;
    }

    int stylesCompare = (int)this.Style - (int)other.Style;
    if (stylesCompare != 0) {
      return stylesCompare;
    }

    // Colors compare by R + B + 2G, then B + 2G, then G, which together tell any two RGB triples
    // apart; alpha is not compared. Example: (R 10, G 20, B 30) and (30, 20, 10) both give 80,
    // then 70 against 50 makes the first greater.
    int colorCompare = (this.Color.R + this.Color.B + 2 * this.Color.G) - (other.Color.R + other.Color.B + 2 * other.Color.G);
    if (colorCompare != 0) {
      return colorCompare;
    }

    colorCompare = (this.Color.B + 2 * this.Color.G) - (other.Color.B + 2 * other.Color.G);
    if (colorCompare != 0) {
      return colorCompare;
    }

    colorCompare = this.Color.G - other.Color.G;
    if (colorCompare != 0) {
      return colorCompare;
    }

    return 0;
  }

  /// <summary>
  /// Two null references are equal; a single null side is unequal without calling CompareTo.
  /// </summary>
  public static bool operator ==(Border first, Border second) {
    if (object.ReferenceEquals(first, second)) {
      return true;
    }

    if (object.ReferenceEquals(first, null) || object.ReferenceEquals(second, null)) {
      return false;
    }

    return first.CompareTo(second) == 0;
  }

  public static bool operator !=(Border first, Border second) {
    return !(first == second);
  }

  /// <summary>
  /// A null side yields the other one; on a tie y is returned.
  /// </summary>
  internal static Border Max(Border x, Border y) {
    if (x == null) {
      return y;
    }

    if (y == null) {
      return x;
    }

    return x.CompareTo(y) > 0 ? x : y;
  }

  public override string ToString() {
    return string.Format(
        "{0} {1} {2} {3} {4} {5}",
        this.Thickness.ToString(),
        this.Style.ToString(),
        this.Color.ToString(),
        this.ThemeColor.ToString(),
        this.ThemeColorShade,
        this.ThemeColorTint);
  }
}
}
