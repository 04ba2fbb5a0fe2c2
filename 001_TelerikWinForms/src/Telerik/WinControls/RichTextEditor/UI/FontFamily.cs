using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// Describes a group of Font objects that have a similar design, but may have different sizes and styles.
    /// </summary>
	[TypeConverter(typeof(FontFamilyConverter))]
	public class FontFamily
	{
        /// <summary>
        /// This field is unset when the parameterless constructor is used, and then Source, Equals,
        /// GetHashCode and ToString throw NullReferenceException.
        /// </summary>
        private global::System.Drawing.FontFamily dFontFamily;

        /// <summary>
        /// Gets a value identifying the font family. 
        /// </summary>
        public string Source
		{
			get { return dFontFamily.Name; }
		}

		/// <summary>
        /// Converts the specified font family to a System.Drawing.FontFamily.
		/// </summary>
		/// <param name="family">Font Family</param>
		public static implicit operator global::System.Drawing.FontFamily(FontFamily family)
		{
            return family.dFontFamily;
		}
        
		/// <summary>
		/// Initializes a new instance of the <see cref="FontFamily"/> class.
		/// </summary>
		/// <param name="familyName">A string identifying the font family</param>
		public FontFamily(string familyName)
			: this(null, familyName)
		{
		}

        private FontFamily(Uri baseUri, string familyName)
		{
			if (familyName == null)
				throw new ArgumentNullException("familyName");
			if (baseUri != null && !baseUri.IsAbsoluteUri)
				throw new ArgumentException("UriNotAbsolute", "baseUri");

			// The name "Portable User Interface" maps to the font family of the Windows Forms
			// default font.
			if (familyName == "Portable User Interface")
			{
                this.dFontFamily = Control.DefaultFont.FontFamily;
			}
			else
			{
                // A name that GDI+ cannot resolve falls back to Verdana, so the Source of this
                // object can differ from the name that was asked for.
                try
                {
                    this.dFontFamily = new global::System.Drawing.FontFamily(familyName);
                }
                catch
                {
                    this.dFontFamily = new global::System.Drawing.FontFamily("Verdana");
                }	
			}
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="FontFamily"/> class.
		/// </summary>
		public FontFamily()
		{
		}
        
		/// <summary>
		/// Determines whether the specified <see cref="Object"/> is equal to the current <see cref="FontFamily"/>.
		/// </summary>
        /// <param name="o">The <see cref="Object" /> to compare with the current <see cref="FontFamily" />.</param>
		/// <returns>true if the specified <see cref="Object"/> is a FontFamily and is equal to the current FontFamily, false if otherwise</returns>
		public override bool Equals(object o)
		{
			FontFamily other = o as FontFamily;
			if (other == null)
				return false;
            // Equality and the hash code are taken from the wrapped System.Drawing.FontFamily.
            return this.dFontFamily.Equals(other.dFontFamily);
		}

		/// <summary>
		/// Serves as a hash function for a particular type.
		/// </summary>
		/// <returns>
		/// A hash code for the current <see cref="T:System.Object"/>.
		/// </returns>
		public override int GetHashCode()
		{
            return this.dFontFamily.GetHashCode();
		}

		/// <summary>
        /// Returns a System.String that represents the current System.Object.
		/// </summary>
        /// <returns>A System.String that represents the current System.Object.</returns>
		public override string ToString()
		{
			return dFontFamily.Name;
		}
	}
}
