/*
 * Static helpers for PDF export. They map a comma-separated font family list to a concrete font
 * name, turn layout box bounds into coordinates relative to the enclosing section's box, choose an
 * image compression mode from a file extension and map it to a PDF filter name, and blend a
 * translucent color onto a background.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Pdf
{
	using System;
	using System.Linq;
	using Model;
	using RadPdf;
	using Telerik.WinControls.RichTextEditor.UI;
	using Telerik.WinForms.Documents.Layout;

	internal static class PdfHelper
	{
		/// <summary>
		/// Only the first entry counts, because every switch branch returns. "Arial, sans-serif"
		/// gives "Arial", and "serif, Arial" gives "Times New Roman".
		/// </summary>
		public static string GetFontName(FontFamily fontFamily)
		{
			string[] fonts = fontFamily.Source.Split(',');

			var trimmedFonts = fonts.Select(s => s.Trim());

			foreach (var font in trimmedFonts)
			{
				switch (font)
				{
					case "serif":
						return "Times New Roman";
					case "sans-serif":
						return "Verdana";
					case "monospace":
						return "Courier New";
					default:
						return font;
				}
			}
			return "Verdana";
		}

		public static SectionLayoutBox GetParentSectionLayoutBox(LayoutBox box)
		{
			LayoutBox currentBox = box;
			// Returns the box itself if it is a section box. Callers must pass a box nested in a
			// section, because the loop has no other exit.
			while (!(currentBox is SectionLayoutBox))
				currentBox = currentBox.Parent;

			return (SectionLayoutBox)currentBox;
		}

		public static RectangleF GetPageRelativeRectangle(LayoutBox box)
		{
			SectionLayoutBox sectionLayoutBox = PdfHelper.GetParentSectionLayoutBox(box);

			// RectangleF is a struct, so Offset changes only this copy. A box at (120, 340) in a
			// section at (20, 300) gives (100, 40).
			RectangleF pageRelativeCoordinates = box.ControlBoundingRectangle;
			pageRelativeCoordinates.Offset(-sectionLayoutBox.ControlBoundingRectangle.X, -sectionLayoutBox.ControlBoundingRectangle.Y);
			return pageRelativeCoordinates;
		}

		public static string FixImageExtension(string extension)
		{
			if (!extension.StartsWith("."))
			{
				extension = "." + extension;
			}
			return extension;
		}

		public static PdfImagesCompressionMode GetImagesCompressionModeByExtension(string extension)
		{
			extension = FixImageExtension(extension);

			// Matching is case-sensitive, so ".JPG" falls through to Deflate.
			switch (extension)
			{
				case ".jpeg":
				case ".jpg":
					return PdfImagesCompressionMode.Jpeg;
			}

			return PdfImagesCompressionMode.Deflate;
		}

		public static PdfName GetFilterNameByImagesCompressionMode(PdfImagesCompressionMode compressionMode)
		{
			switch (compressionMode)
			{
				case PdfImagesCompressionMode.None:
					// Null means no filter. FlateDecode and DCTDecode are the standard PDF filters
					// for zlib and JPEG data.
					return null;
				case PdfImagesCompressionMode.Deflate:
					return new PdfName("FlateDecode");
				case PdfImagesCompressionMode.Jpeg:
					return new PdfName("DCTDecode");
				default:
					throw new NotSupportedException();
			}
		}

		public static Color Blend(Color background, Color foreground)
		{
			// With foreground alpha 128 the weight is about 0.5, so black over white gives about
			// 127 per channel. Background alpha is ignored and the result is always opaque.
			double foregroundAlpha = foreground.A / 255.0;
			double backgroundAlpha = 1 - foregroundAlpha;

			return Color.FromArgb(255,
				(byte)(backgroundAlpha * background.R + foregroundAlpha * foreground.R),
				(byte)(backgroundAlpha * background.G + foregroundAlpha * foreground.G),
				(byte)(backgroundAlpha * background.B + foregroundAlpha * foreground.B));
		}
	}
}
