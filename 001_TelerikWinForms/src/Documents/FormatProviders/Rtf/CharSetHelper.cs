using System.Collections.Generic;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf
{
    /// <summary>
    /// Provides helper methods for working with various character-set related information.
    /// </summary>
    internal static class CharSetHelper
    {
        /// <summary>
        /// Gets the code page of the system common ANSI character set.
        /// </summary>
        public static readonly int AnsiCodePage = 1252;

        /// <summary>
        /// Keys are RTF character set numbers and values are Windows code pages. A value of 0 marks
        /// a character set with no fixed code page.
        /// </summary>
        private static Dictionary<int, int> CharSetToCodepage;

        /// <summary>
        /// Static field initializers run before this body, so AnsiCodePage is already 1252 when
        /// entry 0 is filled.
        /// </summary>
        static CharSetHelper()
        {
            CharSetToCodepage = new Dictionary<int, int>();
            CharSetToCodepage[0] = AnsiCodePage; //"ANSI"            
            CharSetToCodepage[1] = 0; //DEFAULT, Windows Default,
            CharSetToCodepage[2] = 42; //SYMBOL, Symbol Info
            CharSetToCodepage[77] = 10000; //MAC_ROMAN, Mac Roman,
            CharSetToCodepage[78] = 10001; //MAC_SHIFT_JIS, Mac Shift JIS,
            CharSetToCodepage[79] = 10003; //MAC_HANGUL, Mac Hangul,
            CharSetToCodepage[80] = 10008; //MAC_GB2312, Mac GB2312Chim,
            CharSetToCodepage[81] = 10002; //MAC_BIG5, Mac Big Five,
            CharSetToCodepage[82] = 0; //MAC_JHOHAB Mac Korean Johab
            CharSetToCodepage[83] = 10005; //MAC_HEBREW Mac Hebrew
            CharSetToCodepage[84] = 10004; //MAC_ARABIC Mac Arabic
            CharSetToCodepage[85] = 10006; //MAC_GREEK Mac Greek
            CharSetToCodepage[86] = 10081; //MAC_TURKISH Mac Turkish
            CharSetToCodepage[87] = 10021; //MAC_THAI Mac Thai
            CharSetToCodepage[88] = 10029; //MAC_E_E Mac East Europe
            CharSetToCodepage[89] = 10007; //MAC_RUSSIAN Mac Cyrillic
            CharSetToCodepage[128] = 932; //SHIFTJIS, SHIFT JIS
            CharSetToCodepage[129] = 949; //HANGUL, Hangul,
            CharSetToCodepage[130] = 1361; //JOHAB, Johab,
            CharSetToCodepage[134] = 936; //GB2312, GB2312,
            CharSetToCodepage[136] = 950; //CHINESEBIG5, CHINESE BIG FIVE,
            CharSetToCodepage[161] = 1253; //GREEK, Greek,
            CharSetToCodepage[162] = 1254; //TURKISH, Turkish,
            CharSetToCodepage[163] = 1258; //VIETNAMESE, Vietnamese,
            CharSetToCodepage[177] = 1255; //HEBREW, Hebrew,
            CharSetToCodepage[178] = 1256; //ARABIC, Arabic,
            CharSetToCodepage[179] = 0; //ARABIC_TRADITIONAL, Arabic Traditional,
            CharSetToCodepage[180] = 0; //ARABIC_USER, Arabic user,
            CharSetToCodepage[181] = 0; //HEBREW_USER, Hebrew user,
            CharSetToCodepage[186] = 1257; //BALTIC, Baltic,
            CharSetToCodepage[204] = 1251; //RUSSIAN, Russian,
            CharSetToCodepage[222] = 874; //THAI, Thai,
            CharSetToCodepage[238] = 1250; //EE, Eastern European,
            CharSetToCodepage[254] = 437; //PC 437, OEM -- United States,
            CharSetToCodepage[255] = 850; //OEM, OEM -- Multilingual Latin I,
        }

        /// <summary>
        /// Gets the codepage of the specified character set if such is available.
        /// </summary>
        /// <param name="charSet">The character set for which to get the corresponding code page.</param>
        /// <returns>The code page of the specified character set. 0 if character set is unknown.</returns>
        public static int GetCodePage(int charSet)
        {
            // A set mapped to 0 and a set not in the table both return 0, so callers cannot tell
            // them apart. For example, 204 gives 1251, while 179 and 3 both give 0.
            int result = 0;
            if (CharSetToCodepage.TryGetValue(charSet, out result))
            {
                return result;
            }

            return 0;
        }
    }
}
