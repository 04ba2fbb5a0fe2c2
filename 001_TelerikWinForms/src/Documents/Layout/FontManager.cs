/*
 * Holds a process-wide list of registered font families and a per-name cache of the characters
 * each font covers. The list is built on first use from the fonts installed on the system, sorted
 * by name, and afterwards changes only through RegisterFont and UnregisterFont. The character
 * cache is filled on demand: the font's Unicode ranges are read from the native text renderer and
 * expanded into single characters, and lockObject guards each cache read and write.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows;
using Telerik.WinControls;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Utils;
using FontStyle = System.Drawing.FontStyle;
using FontFamily = Telerik.WinControls.RichTextEditor.UI.FontFamily;

namespace Telerik.WinForms.Documents.Layout
{ 
    public static class FontManager
    {
        private static object lockObject = new object();

        /// <summary>
        /// Keyed by family name (Source), so two FontFamily objects for the same name share one
        /// cached array.
        /// </summary>
        private static Dictionary<string, char[]> supportedFontCharacters;

        private static RegisteredFonts registeredFontFamilies;

        internal static readonly List<FontFamily> FONTS_NOT_SUPPORTING_RTL = new List<FontFamily>() { new FontFamily("Calibri"), new FontFamily("Lucida Sans Unicode") };
        internal static readonly FontFamily DEFAULT_FONTFAMILY = new FontFamily("Arial");

        public static RegisteredFonts GetRegisteredFonts()
        {
            EnsureDefautFontsAreRegistered();
            return registeredFontFamilies;
        }

        public static FontFamilyInfo GetRegisteredFontFamilyInfo(FontFamily fontFamily)
        {
            if (fontFamily == null)
            {
                return null;
            }
            
            EnsureDefautFontsAreRegistered();
            // Matches by name only, so the first registered entry with that Source is returned
            // whatever its display name.
            return registeredFontFamilies.FirstOrDefault(fontFamilyInfo => fontFamilyInfo.Source == fontFamily.Source);
        }

        public static bool HasRegisteredFontFamily(FontFamily fontFamily)
        {
            return GetRegisteredFontFamilyInfo(fontFamily) != null;
        }

        public static void RegisterFont(FontFamily fontFamily)
        {
            Guard.ThrowExceptionIfNull(fontFamily, "fontFamily");
            RegisterFont(new FontFamilyInfo(fontFamily));
        }

        public static void RegisterFont(FontFamilyInfo fontFamilyInfo)
        {
            Guard.ThrowExceptionIfNull(fontFamilyInfo, "fontFamilyInfo");
            EnsureDefautFontsAreRegistered();
            registeredFontFamilies.Add(fontFamilyInfo);
        }

        /// <summary>
        /// The temporary FontFamilyInfo uses the family name as its display name, so only an entry
        /// registered without a custom display name (or with one equal to the name) compares equal
        /// and is removed.
        /// </summary>
        public static bool UnregisterFont(FontFamily fontFamily)
        {
            EnsureDefautFontsAreRegistered();
            return UnregisterFont(new FontFamilyInfo(fontFamily));
        }

        public static bool UnregisterFont(FontFamilyInfo fontFamilyInfo)
        {
            EnsureDefautFontsAreRegistered();
            return registeredFontFamilies.Remove(fontFamilyInfo);
        }
        
        private static void EnsureDefautFontsAreRegistered()
        {
            if (registeredFontFamilies == null)
            {
                // Each installed family is wrapped with no display name, so its label is its
                // Source, and the list is sorted by that name.
                registeredFontFamilies = new RegisteredFonts(System.Drawing.FontFamily.Families.Select(f => new FontFamilyInfo(new FontFamily(f.Name))).OrderBy(f => f.Source));
            }
        }

        /// <summary>
        /// Caches each font's supported characters by Source. Lookups and writes to the Dictionary
        /// are made under the lock.
        /// </summary>
        public static ICollection<char> GetSupportedCharacters(FontFamily fontFamily)
        {
            // On the first call, the dictionary is created and the requested font is computed
            // inside the same lock, then returned at once.
            if (FontManager.supportedFontCharacters == null)
            {
                lock (FontManager.lockObject)
                {
                    if (FontManager.supportedFontCharacters == null)
                    {
                        FontManager.supportedFontCharacters = new Dictionary<string, char[]>();
                        char[] result = FontManager.GetSupportedCharactersInternal(fontFamily);
                        FontManager.supportedFontCharacters[fontFamily.Source] = result;
                        return result;
                    }
                }
            }

            char[] supportedCharacters;
            lock (FontManager.lockObject)
            {
                // On a miss, the characters are computed while the lock is held, and the result is
                // stored before it is returned.
                if (!FontManager.supportedFontCharacters.TryGetValue(fontFamily.Source, out supportedCharacters))
                {
                    char[] result = FontManager.GetSupportedCharactersInternal(fontFamily);
                    FontManager.supportedFontCharacters[fontFamily.Source] = result;
                    return result;
                }
            }

            // The cached array itself is returned, so every caller for one Source shares it; as an
            // array it is fixed-size, and Add or Remove through ICollection throws
            // NotSupportedException.
            return supportedCharacters;
        }

        private static char[] GetSupportedCharactersInternal(FontFamily fontFamily)
        {
            List<char> supportedCharacters = new List<char>();

            // A style the family actually has is requested, so the Font constructor accepts the
            // family even when it lacks a regular face.
            List<FontRange> rangesList = NativeTextRenderer.GetUnicodeRangesForFont(new Font(fontFamily, 12, FontManager.GetFontSupportedStyle(fontFamily)));

            foreach (FontRange range in rangesList)
            {
                // An int counter is used here, so a range ending at 0xFFFF does not wrap to
                // zero and the loop ends.
                for (int i = range.Low; i <= range.High; i++)
                {
                    // Each range is expanded inclusively; for example, Low=65 and High=67 add
                    // three characters.
                    supportedCharacters.Add(Convert.ToChar(i));
                }
            }

            return supportedCharacters.ToArray();
        }

        /// <summary>
        /// Tries Regular, then Bold, Italic and Underline in that order, and falls back to
        /// Strikeout without checking it. The cast uses FontFamily's implicit conversion to the
        /// wrapped System.Drawing family.
        /// </summary>
        public static FontStyle GetFontSupportedStyle(FontFamily fontFamily)
        {
            System.Drawing.FontFamily currentFontFamily = (System.Drawing.FontFamily)fontFamily;
            FontStyle fontStyle = currentFontFamily.IsStyleAvailable(FontStyle.Regular) ? FontStyle.Regular :
                                    currentFontFamily.IsStyleAvailable(FontStyle.Bold) ? FontStyle.Bold :
                                        currentFontFamily.IsStyleAvailable(FontStyle.Italic) ? FontStyle.Italic :
                                            currentFontFamily.IsStyleAvailable(FontStyle.Underline) ? FontStyle.Underline :
                                                FontStyle.Strikeout;

            return fontStyle;
        }
    }
}
