using System;
using System.Collections.Generic;
using System.ComponentModel;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model.Styles
{
	/// <summary>   
	/// Defines style properties affecting the formatting of inline document elements.
	/// </summary>
	public class SpanProperties : DocumentElementPropertiesBase
	{
		/// <summary>
		/// Setting FontSize below this value stores this value instead. For example, a request of 0
		/// or a negative size becomes 2pt expressed in device-independent units.
		/// </summary>
		static readonly double MinFontSize = Unit.PointToDip(2); // 2pt is the minimum allowed value for FontSize
		
		internal StyleProperty<FontFamily, SpanProperties> fontFamilyProperty;
		internal StyleProperty<ThemeFontsEnum?, SpanProperties> themeFontFamilyProperty;
		internal StyleProperty<FontStyle?, SpanProperties> fontStyleProperty;
		internal StyleProperty<FontWeight?, SpanProperties> fontWeightProperty;
		internal StyleProperty<double?, SpanProperties> fontSizeProperty;
		internal StyleProperty<Color?, SpanProperties> foreColorProperty;
		internal StyleProperty<ThemeColorsEnum?, SpanProperties> themeForeColorProperty;
		internal StyleProperty<string, SpanProperties> themeForeColorShadeProperty;
		internal StyleProperty<string, SpanProperties> themeForeColorTintProperty;
		internal StyleProperty<Color?, SpanProperties> underlineColorProperty;
		internal StyleProperty<ThemeColorsEnum?, SpanProperties> themeUnderlineColorProperty;
		internal StyleProperty<string, SpanProperties> themeUnderlineColorShadeProperty;
		internal StyleProperty<string, SpanProperties> themeUnderlineColorTintProperty;
		internal StyleProperty<Color?, SpanProperties> highlightColorProperty;
		internal StyleProperty<BaselineAlignment?, SpanProperties> baselineAlignmentProperty;
		internal StyleProperty<FlowDirection?, SpanProperties> flowDirectionProperty;
		internal StyleProperty<bool?, SpanProperties> strikethroughProperty;
		
		/// <summary>
		/// <para>Gets or sets the FontFamily of Span.</para>
		/// <para>Use the FontFamilyConverter type to convert a font family such as "Arial" or "Times New Roman" 
		/// into an instance of the FontFamily class.</para>
		/// </summary>
		[XamlSerializable]
		public FontFamily FontFamily
		{
			get
			{
				return this.fontFamilyProperty.GetValueOrDefault();
			}
			set
			{
				// The old value is read before the store so that only a real change drops the
				// theme font below.
				FontFamily oldValue = this.FontFamily;
				this.fontFamilyProperty.SetValue(value);

				// An explicit font family replaces any theme font. Without this reset the theme
				// font would stay set next to a family that no longer matches it. Reassigning the
				// same family leaves the theme font in place.
				if (oldValue != value && this.ThemeFontFamily != ThemeFontsEnum.none)
				{
					this.ThemeFontFamily = ThemeFontsEnum.none;
				}
			}
		}

		/// <summary>
		///  Gets or sets the theme font family of Span.
		/// </summary>
		[XamlSerializable(ThemeFontsEnum.none)]
		public ThemeFontsEnum ThemeFontFamily
		{
			get
			{
				// Value is read without a null check. Every property here relies on
				// GetValueOrDefault yielding a value through the style chain.
				return this.themeFontFamilyProperty.GetValueOrDefault().Value;
			}
			set
			{
				this.themeFontFamilyProperty.SetValue(value);
			}
		}

		/// <summary>
		///  Gets or sets a value that determines the font style of the Span.
		/// </summary>
		[XamlSerializable]
		public FontStyle FontStyle
		{
			get
			{
				return this.fontStyleProperty.GetValueOrDefault().Value;
			}
			set
			{
				this.fontStyleProperty.SetValue(value);
			}
		}

		/// <summary>
		///  Gets or sets a value that determines the font weight of the Span.
		/// </summary>
		[XamlSerializable]
		public FontWeight FontWeight
		{
			get
			{
				return this.fontWeightProperty.GetValueOrDefault().Value;
			}
			set
			{
				this.fontWeightProperty.SetValue(value);
			}
		}

		/// <summary>
		///  Gets or sets the font size of Span. Must be greater than zero.
		/// </summary>
		[XamlSerializable]
		public double FontSize
		{
			get
			{
				return this.fontSizeProperty.GetValueOrDefault().Value;
			}
			set
			{
				// Values are clamped rather than rejected, so this setter never throws on small,
				// zero or negative input.
				double fontSize = Math.Max(value, MinFontSize);
				this.fontSizeProperty.SetValue(fontSize);
			}
		}

		/// <summary>
		///  Gets or sets foreground color of the Span.
		///  Use the ColorConverter type to convert names of colors such as "Yellow" or "Blue" to their respective Color instances.
		/// </summary>
		[XamlSerializable]
		public Color ForeColor
		{
			get
			{
				return this.foreColorProperty.GetValueOrDefault().Value;
			}
			set
			{
				// As with FontFamily, the previous colour is captured first so that the comparison
				// sees the value before the change.
				Color oldValue = this.ForeColor;
				this.foreColorProperty.SetValue(value);

				// A concrete colour that differs from the current one detaches the span from the
				// theme colour. The shade and tint strings are left as they are.
				if (oldValue != value && this.ThemeForeColor != ThemeColorsEnum.none)
				{
					this.ThemeForeColor = ThemeColorsEnum.none;
				}
			}
		}

		/// <summary>
		///  Gets or sets the theme foreground color of the Span.
		/// </summary>
		[XamlSerializable(ThemeColorsEnum.none)]
		public ThemeColorsEnum ThemeForeColor
		{
			get
			{
				return this.themeForeColorProperty.GetValueOrDefault().Value;
			}
			set
			{
				this.themeForeColorProperty.SetValue(value);
			}
		}

		/// <summary>
		///  Gets or sets the HEX value shade of the theme color indicated by the ThemeForeColor property.
		/// </summary>
		[XamlSerializable]
		public string ThemeForeColorShade
		{
			get
			{
				return this.themeForeColorShadeProperty.GetValueOrDefault();
			}
			set
			{
				this.themeForeColorShadeProperty.SetValue(value);
			}
		}

		/// <summary>
		///  Gets or sets the HEX value tint of the theme color indicated by the ThemeForeColor property.
		/// </summary>
		[XamlSerializable]
		public string ThemeForeColorTint
		{
			get
			{
				return this.themeForeColorTintProperty.GetValueOrDefault();
			}
			set
			{
				this.themeForeColorTintProperty.SetValue(value);
			}
		}

		/// <summary>
		///  Gets or sets foreground underline color of the Span.
		///  Use the ColorConverter type to convert names of colors such as "Yellow" or "Blue" to their respective Color instances.
		/// </summary>
		[XamlSerializable]
		public Color UnderlineColor
		{
			get
			{
				return this.underlineColorProperty.GetValueOrDefault().Value;
			}
			set
			{
				Color oldValue = this.UnderlineColor;
				this.underlineColorProperty.SetValue(value);

				// This follows the same rule as ForeColor. Changing the explicit underline colour
				// clears ThemeUnderlineColor, and setting the same colour does not.
				if (oldValue != value && this.ThemeUnderlineColor != ThemeColorsEnum.none)
				{
					this.ThemeUnderlineColor = ThemeColorsEnum.none;
				}
			}
		}

		/// <summary>
		///  Gets or sets the theme underline color of the Span.
		/// </summary>
		[XamlSerializable(ThemeColorsEnum.none)]
		public ThemeColorsEnum ThemeUnderlineColor
		{
			get
			{
				return this.themeUnderlineColorProperty.GetValueOrDefault().Value;
			}
			set
			{
				this.themeUnderlineColorProperty.SetValue(value);
			}
		}

		/// <summary>
		///  Gets or sets the HEX value shade of the theme color indicated by the ThemeUnderlineColor property.
		/// </summary>
		[XamlSerializable]
		public string ThemeUnderlineColorShade
		{
			get
			{
				return this.themeUnderlineColorShadeProperty.GetValueOrDefault();
			}
			set
			{
				this.themeUnderlineColorShadeProperty.SetValue(value);
			}
		}

		/// <summary>
		///  Gets or sets the HEX value tint of the theme color indicated by the ThemeUnderlineColor property.
		/// </summary>
		[XamlSerializable]
		public string ThemeUnderlineColorTint
		{
			get
			{
				return this.themeUnderlineColorTintProperty.GetValueOrDefault();
			}
			set
			{
				this.themeUnderlineColorTintProperty.SetValue(value);
			}
		}

		/// <summary>
		///  Gets or sets highlight color of the Span.
		///  Use the ColorConverter type to convert names of colors such as "Yellow" or "Blue" to their respective Color instances.
		/// </summary>
		[XamlSerializable]
		public Color HighlightColor
		{
			get
			{
				return this.highlightColorProperty.GetValueOrDefault().Value;
			}
			set
			{
				this.highlightColorProperty.SetValue(value);
			}
		}

		/// <summary>
		///  Gets or sets baseline alignment of Span.
		/// </summary>
		[XamlSerializable]
		public BaselineAlignment BaselineAlignment
		{
			get
			{
				return this.baselineAlignmentProperty.GetValueOrDefault().Value;
			}
			set
			{
				this.baselineAlignmentProperty.SetValue(value);
			}
		}

		/// <summary>
		///  Gets or sets flow direction of Span.
		///  Use the FlowDirectionConverter type to convert flow direction such as "LeftToRight" or "RightToLeft" to their respective values.
		/// </summary>
		[XamlSerializable]
		public FlowDirection FlowDirection
		{
			get
			{
				return this.flowDirectionProperty.GetValueOrDefault().Value;
			}
			set
			{
				this.flowDirectionProperty.SetValue(value);
			}
		}

		/// <summary>
		/// Gets or sets a value which specifies if the Text of Span is identified as deleted text 
		/// in the document and how it should be displayed.
		/// </summary>
		[XamlSerializable]
		public bool Strikethrough
		{
			get
			{
				return this.strikethroughProperty.GetValueOrDefault().Value;
			}
			set
			{
				this.strikethroughProperty.SetValue(value);
			}
		}

		/// <summary>
		/// Gets or sets a value which specifies the text underline settings of Span.
		/// The value is IUnderlineUIDecorationProvider which generates text decoration units 
		/// for underlined text.
		/// </summary>
		[XamlSerializable]
		public IUnderlineUIDecorationProvider UnderlineDecoration
		{
			get
			{
				return this.underlineDecorationProperty.GetValueOrDefault();
			}
			set
			{
				this.underlineDecorationProperty.SetValue(value);
			}
		}

		/// <summary>
		/// This field is declared here but is still created in InitProperties together with the
		/// others.
		/// </summary>
		internal StyleProperty<IUnderlineUIDecorationProvider, SpanProperties> underlineDecorationProperty;

		/// <summary>
		/// Gets or sets the name of the style applied to the Paragraph mark's formatting; 
		/// otherwise, the run contents directly define the attribute values.
		/// </summary>
		/// <value>The name of the <see cref="Style" />applied 
		/// to the paragraph mark's formatting or null reference value (<c>Nothing</c> in Visual Basic) if this property is not set.</value>
		[XamlSerializable("")]
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string ParagraphSymbolStyleName
		{
			get
			{
				// Only a Paragraph owner exposes its StyleName as the paragraph mark's style. Any
				// other owner reports null here, even though the setter always writes StyleName.
				if (this.OwnerDocumentElement != null && this.OwnerDocumentElement is Paragraph)
				{
					return this.StyleName;
				}

				return null;
			}

			set
			{
				this.StyleName = value;
			}
		}

		/// <summary>
		/// This is a LocalStyleProperty and is read with GetValue rather than GetValueOrDefault,
		/// unlike the other fields.
		/// </summary>
		internal LocalStyleProperty<string, SpanProperties> tagProperty;

		/// <summary>
		/// Gets or sets the tag of the Span.
		/// </summary>
		[XamlSerializable("")]
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string Tag
		{
			get
			{
				return this.tagProperty.GetValue();
			}
			set
			{
				this.tagProperty.SetValue(value);
			}
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SpanProperties" /> class.
		/// </summary>
		public SpanProperties(StyleDefinition owner)
			: base(owner)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SpanProperties" /> class.
		/// </summary>
		public SpanProperties(DocumentElement owner)
			: base(owner)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SpanProperties" /> class.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public SpanProperties()
			: base()
		{
		}

		/// <summary>
		/// Initializes the properties.
		/// </summary>
		protected override void InitProperties()
		{
			// Each field binds to the matching Span property definition. This method must assign
			// every field that the accessors dereference, or those accessors will throw on first
			// use.
			this.fontFamilyProperty =
				new StyleProperty<FontFamily, SpanProperties>(this, Span.FontFamilyProperty);

			this.themeFontFamilyProperty =
				new StyleProperty<ThemeFontsEnum?, SpanProperties>(this, Span.ThemeFontFamilyProperty);

			this.fontStyleProperty =
				new StyleProperty<FontStyle?, SpanProperties>(this, Span.FontStyleProperty);

			this.fontWeightProperty =
				new StyleProperty<FontWeight?, SpanProperties>(this, Span.FontWeightProperty);

			this.fontSizeProperty =
				new StyleProperty<double?, SpanProperties>(this, Span.FontSizeProperty);

			this.foreColorProperty =
				new StyleProperty<Color?, SpanProperties>(this, Span.ForeColorProperty);

			this.themeForeColorProperty =
				new StyleProperty<ThemeColorsEnum?, SpanProperties>(this, Span.ThemeForeColorProperty);

			this.themeForeColorShadeProperty =
				new StyleProperty<string, SpanProperties>(this, Span.ThemeForeColorShadeProperty);

			this.themeForeColorTintProperty =
				new StyleProperty<string, SpanProperties>(this, Span.ThemeForeColorTintProperty);

			this.underlineColorProperty =
				new StyleProperty<Color?, SpanProperties>(this, Span.UnderlineColorProperty);

			this.themeUnderlineColorProperty =
				new StyleProperty<ThemeColorsEnum?, SpanProperties>(this, Span.ThemeUnderlineColorProperty);

			this.themeUnderlineColorShadeProperty =
				new StyleProperty<string, SpanProperties>(this, Span.ThemeUnderlineColorShadeProperty);

			this.themeUnderlineColorTintProperty =
				new StyleProperty<string, SpanProperties>(this, Span.ThemeUnderlineColorTintProperty);

			this.highlightColorProperty =
				new StyleProperty<Color?, SpanProperties>(this, Span.HighlightColorProperty);

			this.baselineAlignmentProperty =
				new StyleProperty<BaselineAlignment?, SpanProperties>(this, Span.BaselineAlignmentProperty);

			this.flowDirectionProperty =
				new StyleProperty<FlowDirection?, SpanProperties>(this, Span.FlowDirectionProperty);

			this.strikethroughProperty =
				new StyleProperty<bool?, SpanProperties>(this, Span.StrikethroughProperty);

			this.underlineDecorationProperty =
				new StyleProperty<IUnderlineUIDecorationProvider, SpanProperties>(this, Span.UnderlineDecorationProperty);

			this.tagProperty =
				new LocalStyleProperty<string, SpanProperties>(this, Span.TagProperty);
		}

		/// <summary>
		/// Only character styles may be applied to a Span. A null style is accepted and clears the
		/// style.
		/// </summary>
		protected override void ValidateStyleType(StyleDefinition value)
		{
			if (value != null && value.Type != StyleType.Character)
			{
				throw new InvalidOperationException("Unsupported Style type for Span: " + value.Type.ToString());
			}
		}

		protected override DocumentElementPropertiesBase CreateInstance()
		{
			// The copy keeps the same owner element but does not copy the owner's style
			// definition.
			return new SpanProperties(this.OwnerDocumentElement);
		}
	}
}
