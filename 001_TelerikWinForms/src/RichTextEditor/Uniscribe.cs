using System;
using System.Runtime.InteropServices;

namespace Telerik.WinForms.RichTextEditor
{
    /// <summary>
    ///     This class wraps the native uniscribe library
    /// </summary>
    /// <remarks>
    ///     This class wraps the native uniscribe library (usp10.dll), which provides
    ///     services for rendering international text (as opposed to ASCII). For more
    ///     information see the <a href="http://msdn.microsoft.com/library/en-us/intl/unicode_21li.asp">
    ///     Uniscribe documentation on MSDN</a>.
    /// </remarks>
    internal class Uniscribe
    {
        /// <summary>
        /// Whether the text needs shaping (drawn as a whole instead of letter by letter): right-to-
        /// left scripts, Indic and South-East Asian scripts, combining marks and surrogate pairs.
        /// </summary>
        public static bool ContainsComplexScript(string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return false;
            }

            foreach (char c in text)
            {
                if ((c >= '\u0300' && c <= '\u036F')
                    || (c >= '\u0590' && c <= '\u08FF')
                    || (c >= '\u0900' && c <= '\u109F')
                    || (c >= '\u1780' && c <= '\u18AF')
                    || (c >= '\uFB1D' && c <= '\uFDFF')
                    || (c >= '\uFE70' && c <= '\uFEFF')
                    || char.IsSurrogate(c))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Initial capacity of the item buffer; it grows by half on each retry.
        /// </summary>
        private const int MAX_ITEMS = 16;

        #region External code

        /// <summary>
        /// With PreserveSig false, a failing HRESULT is thrown as an exception. ScriptControl and
        /// ScriptState are classes, so they marshal as pointers and null can be passed for the
        /// defaults.
        /// </summary>
        [DllImport("usp10.dll", CharSet = CharSet.Unicode, PreserveSig = false)]
        static extern void ScriptItemize(
            [In] string pwcInChars,
            [In] int cInChars,
            [In] int cMaxItems,
            [In] ScriptControl psControl,
            [In] ScriptState psState,
            [Out] ScriptItem[] pItems,
            out int pcItems
            );

        /// <summary>
        /// Receives a pointer to a native array of pointers to ScriptProperties, and the array's
        /// length.
        /// </summary>
        [DllImport("usp10.dll", CharSet = CharSet.Unicode, PreserveSig = false)]
        static extern unsafe void ScriptGetProperties(ScriptProperties*** ppSp, int* piNumScripts);

        #endregion External code

        #region Structures from Uniscribe

        /// <summary>
        ///     Contains glyph and script information for a particular script.
        /// </summary>
        public struct ScriptProperties
        {
            /// <summary>
            ///     Returns whether the particular script requires complex rendering.
            /// </summary>
            public bool fComplex => ((this.data1.Value & 0x20000) != 0);

            /// <summary>
            /// fComplex reads bit 17 (0x20000) of this word.
            /// </summary>
            private DWORD data1;

            private DWORD data2;
        }

        /// <summary>
        ///     Specifies cotrol factors that affect ScriptItemize.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class ScriptControl
        {
            /// <summary>
            /// Low 16 bits hold the default language and the flags start at bit 16: a value of
            /// 0x00010007 gives uDefaultLanguage 7 and fContextDigits true.
            /// </summary>
            public int uDefaultLanguage => unchecked((int)(this.data.Value & 0xffff));

            public bool fContextDigits => ((this.data.Value & 0x10000) != 0);

            public bool fInvertPreBoundDir => ((this.data.Value & 0x20000) != 0);

            public bool fInvertPostBoundDir => ((this.data.Value & 0x40000) != 0);

            public bool fLinkStringBefore => ((this.data.Value & 0x80000) != 0);

            public bool fLinkStringAfter => ((this.data.Value & 0x100000) != 0);

            public bool fNeutralOverride => ((this.data.Value & 0x200000) != 0);

            public bool fNumericOverride => ((this.data.Value & 0x400000) != 0);

            public bool fLegacyBidiClass => ((this.data.Value & 0x800000) != 0);

            public bool fMergeNeutralItems => ((this.data.Value & 0x1000000) != 0);

            private DWORD data;
        }

        /// <summary>
        ///     Specifies certain overrides that can affect itemization.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class ScriptState
        {
            /// <summary>
            /// Bits 0 to 4 hold the bidi level (0 to 31) and the flags start at bit 5: Data 0x25
            /// gives uBidiLevel 5 and fOverrideDirection true.
            /// </summary>
            public WORD Data;

            public int uBidiLevel => unchecked((this.Data.Value & 0x1F));

            public bool fOverrideDirection => ((this.Data.Value & 0x20) != 0);

            public bool fInhibitSymSwap => ((this.Data.Value & 0x40) != 0);

            public bool fCharShape => ((this.Data.Value & 0x80) != 0);

            public bool fDigitSubstitute => ((this.Data.Value & 0x100) != 0);

            public bool fInhibitLigate => ((this.Data.Value & 0x200) != 0);

            public bool fDisplayZWG => ((this.Data.Value & 0x400) != 0);

            public bool fArabicNumContext => ((this.Data.Value & 0x800) != 0);

            public bool fGcpClusters => ((this.Data.Value & 0x1000) != 0);
        }

        /// <summary>
        ///     Analysis of individual itemized runs. You can choose
        ///     to pass in a <seealso cref="ScriptState"/> to help with output.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class ScriptAnalysis
        {
            /// <summary>
            /// The data.
            /// </summary>
            public WORD Data;
            /// <summary>
            /// Holds the state word exposed through s.
            /// </summary>
            private WORD sdata;

            /// <summary>
            /// Low 10 bits, so script numbers range 0 to 1023; the flags occupy bits 10 to 15.
            /// </summary>
            public int eScript => this.Data.Value & 0x3ff;

            public bool fRTL => ((this.Data.Value & 0x400) != 0);

            public bool fLayoutRTL => ((this.Data.Value & 0x800) != 0);

            public bool fLinkBefore => ((this.Data.Value & 0x1000) != 0);

            public bool fLinkAfter => ((this.Data.Value & 0x2000) != 0);

            public bool fLogicalOrder => ((this.Data.Value & 0x4000) != 0);

            public bool fNoGlyphIndex => ((this.Data.Value & 0x8000) != 0);

            public ScriptState s
            {
                get
                {
                    // Returns a new ScriptState each time; changing it does not change this
                    // analysis unless it is assigned back through the setter.
                    var r = new ScriptState
                    {
                        Data = this.sdata
                    };
                    return r;
                }

                set => this.sdata = value.Data;
            }
        }

        /// <summary>
        ///     An itemized run: its starting character position and its analysis.
        /// </summary>
        public struct ScriptItem
        {
            public int iCharPos;
            private WORD aData;

            public ScriptAnalysis a
            {
                get
                {
                    // Likewise a copy: a changed analysis must be assigned back through a to be
                    // kept.
                    var r = new ScriptAnalysis
                    {
                        Data = this.aData
                    };
                    return r;
                }

                set => this.aData = value.Data;
            }
        }

        #endregion Structures from Uniscribe

        #region Helpers to convert local type defs to public structures

        /// <summary>
        ///     Wrapper method for ScriptItemize.
        /// </summary>
        /// <param name="s">The string to itemize.</param>
        /// <param name="control">The control conditions for the itemization, or null for defaults.</param>
        /// <param name="state">The input state for the itemization, or null for defaults.</param>
        /// <returns>An array of analyzed itemized runs, including the terminal one.</returns>
        /// <remarks>
        /// <p>
        /// This manages itemizing an entire string contained in memory.
        /// </p>
        /// </remarks>
        public static ScriptItem[] ScriptItemize(string s, ScriptControl control, ScriptState state)
        {
            // What we pass in...
            var itemArray = new ScriptItem[MAX_ITEMS];

            // What we get back
            int outItems = 0; // how many we got
            // Bounds retries: capacities go 16, 24, 36, 54 and so on, and after 1000 failures an
            // ApplicationException is thrown.
            int loopMax = 1000; // max times we will get here.

            while (loopMax > 0)
            {
                try
                {
                    // s must not be null. ScriptItemize reports a buffer too small for the runs as
                    // E_OUTOFMEMORY, which arrives here as OutOfMemoryException; any other failure
                    // propagates to the caller.
                    Uniscribe.ScriptItemize(s, s.Length, itemArray.Length - 1, control, state, itemArray, out outItems);
                    // The returned count excludes the closing item that marks the end of the last
                    // run, so three runs give four entries.
                    outItems += 1; // It's the terminal one, we need it too.
                    var build = new ScriptItem[outItems];
                    Array.Copy(itemArray, build, outItems);
                    return build;
                }
                catch (OutOfMemoryException)
                {
                    // This means that the array passed to ScriptItemize wasn't big
                    // enough.  We need to try again, but with more items.
                    itemArray = new ScriptItem[itemArray.Length * 3 / 2]; // *1.5, since every two would be minimal.
                }

                loopMax--;
            }

            throw new ApplicationException("Infinite loop detected -- was trying to turn a " + itemArray.Length.ToString() + " length string into (at most) " + itemArray.Length.ToString() + " items at last attempt.");
        }

        #endregion Helpers to convert local type defs to public structures

        #region Native types

        /// <summary>
        ///     A 32 bit unsigned datatype (represents ULONG)
        /// </summary>
        public struct DWORD
        {
            /// <summary>
            ///     Value of this virtualized type.
            /// </summary>
            public uint Value;
        }

        /// <summary>
        ///     A 16 bit unsigned datatype (represtents USHORT)
        /// </summary>
        public struct WORD
        {
            /// <summary>
            ///     Value of this virtualized type.
            /// </summary>
            public ushort Value;
        }


        #endregion Native types
    }
}
