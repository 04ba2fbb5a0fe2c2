/*
 * Pairs a font family with a display name while still being a FontFamily of the same family name,
 * so it can be used wherever a FontFamily is expected. Equality needs both the display name and
 * the wrapped family to match. The hash mixes the base family, the wrapped family and the name, so
 * equal instances hash alike.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Layout
{
    public class FontFamilyInfo : FontFamily
    {
        private readonly FontFamily fontFamily;
        private readonly string displayName;
        
        public string DisplayName
        {
            get { return displayName; }
        }

        public FontFamilyInfo(FontFamily fontFamily, string displayName = null)
            : base(fontFamily.Source)
        {
            Guard.ThrowExceptionIfNull(fontFamily, "fontFamily");
            this.fontFamily = fontFamily;
            // Without a display name the family name is used, so FontFamilyInfo(f) and
            // FontFamilyInfo(f, f.Source) compare equal.
            this.displayName = displayName ?? fontFamily.Source;
        }
        public bool Equals(FontFamilyInfo value)
        {
            if (ReferenceEquals(null, value))
            {
                return false;
            }
            if (ReferenceEquals(this, value))
            {
                return true;
            }
            // The wrapped families are compared through FontFamily.Equals, which compares the
            // underlying System.Drawing families.
            return this.displayName == value.displayName && object.Equals(this.fontFamily, value.fontFamily);
        }

        public override bool Equals(object obj)
        {
            FontFamilyInfo value = obj as FontFamilyInfo;
            if (value == null)
            {
                return false;
            }
            return this.Equals(value);
        }

        public override int GetHashCode()
        {
            int hashCode = 17;
            hashCode = (hashCode * 23) + base.GetHashCode();
            hashCode = (hashCode * 23) + (this.fontFamily == null ? 0 : this.fontFamily.GetHashCode());
            hashCode = (hashCode * 23) + (this.displayName == null ? 0 : this.displayName.GetHashCode());
            return hashCode;
        }

        public override string ToString()
        {
            return this.DisplayName;
        }
    }
}
