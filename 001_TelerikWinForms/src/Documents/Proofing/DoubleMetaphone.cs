/*
 * Computes phonetic keys by walking an uppercased copy of the word from left to right. Build
 * resets the shared fields, skips certain silent opening letters, and then calls Step repeatedly;
 * Step codes most letters itself and hands C, G, J, S, T and W to their own handlers. Each call
 * returns the index of the next letter to read, consuming one to four letters, and records sounds
 * through Add into the primary key, the alternate key or both. The loop stops once both keys reach
 * four characters or the word runs out, and Build then cuts both keys to four.
 */
using System;
using System.Text;

namespace Telerik.WinForms.Documents.Proofing
{
    /// <summary>
    /// The Double Metaphone phonetic key of a word (Lawrence Philips' algorithm): words that sound alike get the same
    /// key, which is how the dictionaries find spelling suggestions. Each word has a primary key and an alternate
    /// one (for names of other origins); keys are at most four characters long.
    /// </summary>
    public class DoubleMetaphone
    {
        private const int MaxLength = 4;

        /// <summary>
        /// Per-call state shared by every helper: the keys being built, the uppercased word padded
        /// with five spaces, its unpadded length, and the index of its last letter. Each Encode
        /// call replaces this state, so one instance encodes one word at a time.
        /// </summary>
        private StringBuilder primary;
        private StringBuilder alternate;
        private string word;
        private int length;
        private int last;

        public string Encode(string value)
        {
            return this.Encode(value, false);
        }

        /// <summary>
        /// Both keys are built in one pass and alternateKey only chooses which is returned; a null
        /// or empty value gives an empty key.
        /// </summary>
        public string Encode(string value, bool alternateKey)
        {
            this.Build(value);
            return alternateKey ? this.alternate.ToString() : this.primary.ToString();
        }

        private void Add(string main)
        {
            this.Add(main, main);
        }

        /// <summary>
        /// A null part leaves that key unchanged and an empty string adds nothing, so
        /// Add(string.Empty, "R") sounds a letter in the alternate key only.
        /// </summary>
        private void Add(string main, string alt)
        {
            if (main != null)
            {
                this.primary.Append(main);
            }

            if (alt != null)
            {
                this.alternate.Append(alt);
            }
        }

        private char At(int index)
        {
            // Out-of-range indexes read as '\0', so rules can look before the start or past the
            // padding without bounds checks; IsVowel returns false for '\0'.
            return index >= 0 && index < this.word.Length ? this.word[index] : '\0';
        }

        private bool IsVowel(int index)
        {
            return "AEIOUY".IndexOf(this.At(index)) >= 0 && this.At(index) != '\0';
        }

        private bool StringAt(int start, int count, params string[] options)
        {
            // Returns true when the count letters at start exactly equal any option. A range that
            // starts before 0 or runs past the padded word gives false, and an option whose length
            // differs from count never matches.
            if (start < 0 || start + count > this.word.Length)
            {
                return false;
            }

            string part = this.word.Substring(start, count);
            foreach (string option in options)
            {
                if (option == part)
                {
                    return true;
                }
            }

            return false;
        }

        private bool IsSlavoGermanic()
        {
            // Searches the whole word for W, K, CZ or WITZ; a true result turns off several
            // alternate spellings below.
            return this.word.Contains("W") || this.word.Contains("K") || this.word.Contains("CZ") || this.word.Contains("WITZ");
        }

        private void Build(string value)
        {
            this.primary = new StringBuilder();
            this.alternate = new StringBuilder();
            // The five trailing spaces let lookahead patterns such as "IER " or " C" match at the
            // end of the word, while length and last still describe the unpadded word, so the main
            // loop stops before the padding.
            this.word = (value ?? string.Empty).ToUpperInvariant() + "     ";
            this.length = (value ?? string.Empty).Length;
            this.last = this.length - 1;
            if (this.length < 1)
            {
                return;
            }

            int current = 0;
            // A word opening with GN, KN, PN, WR or PS is coded from its second letter, so KNIGHT
            // starts at the N.
            if (this.StringAt(0, 2, "GN", "KN", "PN", "WR", "PS"))
            {
                current++;
            }

            // An opening X is coded as S and skipped, so XAVIER starts both keys with S.
            if (this.At(0) == 'X')
            {
                this.Add("S");
                current++;
            }

            // The loop runs while either key is short, so one key can grow past four while the
            // other catches up. One step can also add two characters, such as KS, taking a key
            // from 3 to 5; that is why both keys are truncated afterwards.
            while ((this.primary.Length < MaxLength || this.alternate.Length < MaxLength) && current < this.length)
            {
                current = this.Step(current);
            }

            if (this.primary.Length > MaxLength)
            {
                this.primary.Length = MaxLength;
            }

            if (this.alternate.Length > MaxLength)
            {
                this.alternate.Length = MaxLength;
            }
        }

        /// <summary>
        /// Returns the index where the next step starts, which is always past current, so Build's
        /// loop ends; doubled consonants such as BB, FF or NN are read as one.
        /// </summary>
        private int Step(int current)
        {
            char c = this.At(current);
            switch (c)
            {
                case 'A':
                case 'E':
                case 'I':
                case 'O':
                case 'U':
                case 'Y':
                    // A vowel is coded, as A, only when it opens the word. For SMITH the steps
                    // give S/X, then M, nothing for I, then 0/T for TH, so the primary key is SM0
                    // and the alternate is XMT.
                    if (current == 0)
                    {
                        this.Add("A");
                    }

                    return current + 1;

                case 'B':
                    this.Add("P");
                    return this.At(current + 1) == 'B' ? current + 2 : current + 1;

                case 'Ç':
                    this.Add("S");
                    return current + 1;

                case 'C':
                    return this.HandleC(current);

                case 'D':
                    if (this.StringAt(current, 2, "DG"))
                    {
                        if (this.StringAt(current + 2, 1, "I", "E", "Y"))
                        {
                            this.Add("J");
                            return current + 3;
                        }

                        this.Add("TK");
                        return current + 2;
                    }

                    this.Add("T");
                    return this.StringAt(current, 2, "DT", "DD") ? current + 2 : current + 1;

                case 'F':
                    this.Add("F");
                    return this.At(current + 1) == 'F' ? current + 2 : current + 1;

                case 'G':
                    return this.HandleG(current);

                case 'H':
                    // H counts only at the start or after a vowel, and only before a vowel, which
                    // it then skips; HOUSE gives H, while the H in JOHN adds nothing.
                    if ((current == 0 || this.IsVowel(current - 1)) && this.IsVowel(current + 1))
                    {
                        this.Add("H");
                        return current + 2;
                    }

                    return current + 1;

                case 'J':
                    return this.HandleJ(current);

                case 'K':
                    this.Add("K");
                    return this.At(current + 1) == 'K' ? current + 2 : current + 1;

                case 'L':
                    if (this.At(current + 1) == 'L')
                    {
                        // In CABRILLO the LL sits at length - 3 = 5 with ILLO starting at index 4,
                        // so only the primary key gets L.
                        if ((current == this.length - 3 && this.StringAt(current - 1, 4, "ILLO", "ILLA", "ALLE")) ||
                            ((this.StringAt(this.last - 1, 2, "AS", "OS") || this.StringAt(this.last, 1, "A", "O")) && this.StringAt(current - 1, 4, "ALLE")))
                        {
                            this.Add("L", string.Empty);
                            return current + 2;
                        }

                        this.Add("L");
                        return current + 2;
                    }

                    this.Add("L");
                    return current + 1;

                case 'M':
                    this.Add("M");
                    // M swallows a following B in UMB at the word's end or before ER: in THUMB the
                    // M is at 3 and last is 4, so the B is skipped.
                    if ((this.StringAt(current - 1, 3, "UMB") && (current + 1 == this.last || this.StringAt(current + 2, 2, "ER"))) || this.At(current + 1) == 'M')
                    {
                        return current + 2;
                    }

                    return current + 1;

                case 'N':
                    this.Add("N");
                    return this.At(current + 1) == 'N' ? current + 2 : current + 1;

                case 'Ñ':
                    this.Add("N");
                    return current + 1;

                case 'P':
                    if (this.At(current + 1) == 'H')
                    {
                        this.Add("F");
                        return current + 2;
                    }

                    this.Add("P");
                    return this.StringAt(current + 1, 1, "P", "B") ? current + 2 : current + 1;

                case 'Q':
                    this.Add("K");
                    return this.At(current + 1) == 'Q' ? current + 2 : current + 1;

                case 'R':
                    // A final R after IE, not preceded by ME or MA and in a word IsSlavoGermanic
                    // rejects, goes to the alternate key only, as in ROGIER (IE at 3, OG at 1).
                    if (current == this.last && !this.IsSlavoGermanic() && this.StringAt(current - 2, 2, "IE") &&
                        !this.StringAt(current - 4, 2, "ME", "MA"))
                    {
                        this.Add(string.Empty, "R");
                    }
                    else
                    {
                        this.Add("R");
                    }

                    return this.At(current + 1) == 'R' ? current + 2 : current + 1;

                case 'S':
                    return this.HandleS(current);

                case 'T':
                    return this.HandleT(current);

                case 'V':
                    this.Add("F");
                    return this.At(current + 1) == 'V' ? current + 2 : current + 1;

                case 'W':
                    return this.HandleW(current);

                case 'X':
                    // A final X after IAU, EAU, AU or OU adds nothing, as in BREAUX; otherwise X
                    // is KS, and a following C or X is consumed with it.
                    if (!(current == this.last && (this.StringAt(current - 3, 3, "IAU", "EAU") || this.StringAt(current - 2, 2, "AU", "OU"))))
                    {
                        this.Add("KS");
                    }

                    return this.StringAt(current + 1, 1, "C", "X") ? current + 2 : current + 1;

                case 'Z':
                    if (this.At(current + 1) == 'H')
                    {
                        this.Add("J");
                        return current + 2;
                    }

                    // ZO, ZI or ZA after the Z, or a Z past index 0 and not after T in a word
                    // IsSlavoGermanic accepts, gives S in the primary key and TS in the alternate.
                    if (this.StringAt(current + 1, 2, "ZO", "ZI", "ZA") || (this.IsSlavoGermanic() && current > 0 && this.At(current - 1) != 'T'))
                    {
                        this.Add("S", "TS");
                    }
                    else
                    {
                        this.Add("S");
                    }

                    return this.At(current + 1) == 'Z' ? current + 2 : current + 1;

                default:
                    return current + 1;
            }
        }

        private int HandleC(int current)
        {
            // The C rules are tried in order and the first match wins, so the narrower patterns
            // come first: a C in ACH not after a vowel, CAESAR, and CHIA are handled before the
            // general CH, CZ, CIA, CC, CK/CG/CQ and CI/CE/CY groups; any other C is K.
            if (current > 1 && !this.IsVowel(current - 2) && this.StringAt(current - 1, 3, "ACH") &&
                this.At(current + 2) != 'I' && (this.At(current + 2) != 'E' || this.StringAt(current - 2, 6, "BACHER", "MACHER")))
            {
                this.Add("K");
                return current + 2;
            }

            if (current == 0 && this.StringAt(current, 6, "CAESAR"))
            {
                this.Add("S");
                return current + 2;
            }

            if (this.StringAt(current, 4, "CHIA"))
            {
                this.Add("K");
                return current + 2;
            }

            if (this.StringAt(current, 2, "CH"))
            {
                // CHAE past the start gives K and X, as in MICHAEL at index 2; an opening CH
                // followed by HARAC, HARIS, HOR, HYM, HIA or HEM, as in CHARACTER, is K unless the
                // word starts with CHORE.
                if (current > 0 && this.StringAt(current, 4, "CHAE"))
                {
                    this.Add("K", "X");
                    return current + 2;
                }

                if (current == 0 && (this.StringAt(current + 1, 5, "HARAC", "HARIS") || this.StringAt(current + 1, 3, "HOR", "HYM", "HIA", "HEM")) &&
                    !this.StringAt(0, 5, "CHORE"))
                {
                    this.Add("K");
                    return current + 2;
                }

                // CH is K in words starting "VAN ", "VON " or SCH, in ORCHES, ARCHIT or ORCHID,
                // before T or S, or before a listed consonant or a space when it comes after A, O,
                // U or E or at the start. Otherwise it is X, with K as the alternate inside a word
                // unless the word starts with MC. CHURCH matches none of these at index 0, so its
                // first CH is X.
                if (this.StringAt(0, 4, "VAN ", "VON ") || this.StringAt(0, 3, "SCH") ||
                    this.StringAt(current - 2, 6, "ORCHES", "ARCHIT", "ORCHID") || this.StringAt(current + 2, 1, "T", "S") ||
                    ((this.StringAt(current - 1, 1, "A", "O", "U", "E") || current == 0) &&
                     this.StringAt(current + 2, 1, "L", "R", "N", "M", "B", "H", "F", "V", "W", " ")))
                {
                    this.Add("K");
                }
                else if (current > 0)
                {
                    if (this.StringAt(0, 2, "MC"))
                    {
                        this.Add("K");
                    }
                    else
                    {
                        this.Add("X", "K");
                    }
                }
                else
                {
                    this.Add("X");
                }

                return current + 2;
            }

            if (this.StringAt(current, 2, "CZ") && !this.StringAt(current - 2, 4, "WICZ"))
            {
                this.Add("S", "X");
                return current + 2;
            }

            // This looks one letter ahead: at the first C of CCIA, as in FOCACCIA at index 4, the
            // whole CCI is coded X and skipped.
            if (this.StringAt(current + 1, 3, "CIA"))
            {
                this.Add("X");
                return current + 3;
            }

            // Outside words starting MCC, a CC before I, E or H (but not HU) is KS at index 1
            // after A, as in ACCIDENT, or in UCCEE and UCCES, and X otherwise; before any other
            // letter CC is K.
            if (this.StringAt(current, 2, "CC") && !(current == 1 && this.At(0) == 'M'))
            {
                if (this.StringAt(current + 2, 1, "I", "E", "H") && !this.StringAt(current + 2, 2, "HU"))
                {
                    if ((current == 1 && this.At(current - 1) == 'A') || this.StringAt(current - 1, 5, "UCCEE", "UCCES"))
                    {
                        this.Add("KS");
                    }
                    else
                    {
                        this.Add("X");
                    }

                    return current + 3;
                }

                this.Add("K");
                return current + 2;
            }

            if (this.StringAt(current, 2, "CK", "CG", "CQ"))
            {
                this.Add("K");
                return current + 2;
            }

            if (this.StringAt(current, 2, "CI", "CE", "CY"))
            {
                if (this.StringAt(current, 3, "CIO", "CIE", "CIA"))
                {
                    this.Add("S", "X");
                }
                else
                {
                    this.Add("S");
                }

                return current + 2;
            }

            this.Add("K");
            // The fallback K also consumes a following space plus C, Q or G, or a following C, K
            // or Q unless that letter starts CE or CI, which is left for its own S rule.
            if (this.StringAt(current + 1, 2, " C", " Q", " G"))
            {
                return current + 3;
            }

            if (this.StringAt(current + 1, 1, "C", "K", "Q") && !this.StringAt(current + 1, 2, "CE", "CI"))
            {
                return current + 2;
            }

            return current + 1;
        }

        private int HandleG(int current)
        {
            if (this.At(current + 1) == 'H')
            {
                if (current > 0 && !this.IsVowel(current - 1))
                {
                    this.Add("K");
                    return current + 2;
                }

                if (current == 0)
                {
                    if (this.At(current + 2) == 'I')
                    {
                        this.Add("J");
                    }
                    else
                    {
                        this.Add("K");
                    }

                    return current + 2;
                }

                if ((current > 1 && this.StringAt(current - 2, 1, "B", "H", "D")) ||
                    (current > 2 && this.StringAt(current - 3, 1, "B", "H", "D")) ||
                    (current > 3 && this.StringAt(current - 4, 1, "B", "H")))
                {
                    return current + 2;
                }

                if (current > 2 && this.At(current - 1) == 'U' && this.StringAt(current - 3, 1, "C", "G", "L", "R", "T"))
                {
                    this.Add("F");
                }
                else if (current > 0 && this.At(current - 1) != 'I')
                {
                    this.Add("K");
                }

                return current + 2;
            }

            if (this.At(current + 1) == 'N')
            {
                // GN at index 1 after an opening vowel gives KN and N, as in AGNES. Elsewhere it
                // is N with KN as the alternate, unless EY follows or the word IsSlavoGermanic, in
                // which case both keys get KN.
                if (current == 1 && this.IsVowel(0) && !this.IsSlavoGermanic())
                {
                    this.Add("KN", "N");
                }
                else if (!this.StringAt(current + 2, 2, "EY") && this.At(current + 1) != 'Y' && !this.IsSlavoGermanic())
                {
                    this.Add("N", "KN");
                }
                else
                {
                    this.Add("KN");
                }

                return current + 2;
            }

            if (this.StringAt(current + 1, 2, "LI") && !this.IsSlavoGermanic())
            {
                this.Add("KL", "L");
                return current + 2;
            }

            if (current == 0 && (this.At(current + 1) == 'Y' ||
                this.StringAt(current + 1, 2, "ES", "EP", "EB", "EL", "EY", "IB", "IL", "IN", "IE", "EI", "ER")))
            {
                this.Add("K", "J");
                return current + 2;
            }

            if ((this.StringAt(current + 1, 2, "ER") || this.At(current + 1) == 'Y') &&
                !this.StringAt(0, 6, "DANGER", "RANGER", "MANGER") && !this.StringAt(current - 1, 1, "E", "I") &&
                !this.StringAt(current - 1, 3, "RGY", "OGY"))
            {
                this.Add("K", "J");
                return current + 2;
            }

            if (this.StringAt(current + 1, 1, "E", "I", "Y") || this.StringAt(current - 1, 4, "AGGI", "OGGI"))
            {
                if (this.StringAt(0, 4, "VAN ", "VON ") || this.StringAt(0, 3, "SCH") || this.StringAt(current + 1, 2, "ET"))
                {
                    this.Add("K");
                }
                else if (this.StringAt(current + 1, 4, "IER "))
                {
                    this.Add("J");
                }
                else
                {
                    this.Add("J", "K");
                }

                return current + 2;
            }

            this.Add("K");
            return this.At(current + 1) == 'G' ? current + 2 : current + 1;
        }

        private int HandleJ(int current)
        {
            // For JOSE, or any J in a word starting "SAN ", the result is H when JOSE opens the
            // word and a space follows it (padding counts), and J with H as the alternate
            // otherwise. Only one letter is consumed, so the rest of JOSE goes through the normal
            // rules.
            if (this.StringAt(current, 4, "JOSE") || this.StringAt(0, 4, "SAN "))
            {
                if ((current == 0 && this.At(current + 4) == ' ') || this.StringAt(0, 4, "SAN "))
                {
                    this.Add("H");
                }
                else
                {
                    this.Add("J", "H");
                }

                return current + 1;
            }

            // An opening J is J with A as the alternate. After a vowel and before A or O, in a
            // word IsSlavoGermanic rejects, it is J with H. A final J puts a space character into
            // the alternate key. Elsewhere J is silent before L, T, K, S, N, M, B or Z, or after
            // S, K or L.
            if (current == 0 && !this.StringAt(current, 4, "JOSE"))
            {
                this.Add("J", "A");
            }
            else if (this.IsVowel(current - 1) && !this.IsSlavoGermanic() && (this.At(current + 1) == 'A' || this.At(current + 1) == 'O'))
            {
                this.Add("J", "H");
            }
            else if (current == this.last)
            {
                this.Add("J", " ");
            }
            else if (!this.StringAt(current + 1, 1, "L", "T", "K", "S", "N", "M", "B", "Z") && !this.StringAt(current - 1, 1, "S", "K", "L"))
            {
                this.Add("J");
            }

            return this.At(current + 1) == 'J' ? current + 2 : current + 1;
        }

        private int HandleS(int current)
        {
            // S in ISL or YSL is silent, as in ISLAND.
            if (this.StringAt(current - 1, 3, "ISL", "YSL"))
            {
                return current + 1;
            }

            if (current == 0 && this.StringAt(current, 5, "SUGAR"))
            {
                this.Add("X", "S");
                return current + 1;
            }

            // SH is X, except before HEIM, HOEK, HOLM or HOLZ, where it stays S.
            if (this.StringAt(current, 2, "SH"))
            {
                if (this.StringAt(current + 1, 4, "HEIM", "HOEK", "HOLM", "HOLZ"))
                {
                    this.Add("S");
                }
                else
                {
                    this.Add("X");
                }

                return current + 2;
            }

            // SIO, SIA and SIAN give S with X as the alternate unless the word IsSlavoGermanic; in
            // both cases three letters are consumed.
            if (this.StringAt(current, 3, "SIO", "SIA") || this.StringAt(current, 4, "SIAN"))
            {
                if (!this.IsSlavoGermanic())
                {
                    this.Add("S", "X");
                }
                else
                {
                    this.Add("S");
                }

                return current + 3;
            }

            // An opening S before M, N, L or W, or any S before Z, is S with X as the alternate;
            // SMITH starts this way, and SZ is consumed as one.
            if ((current == 0 && this.StringAt(current + 1, 1, "M", "N", "L", "W")) || this.StringAt(current + 1, 1, "Z"))
            {
                this.Add("S", "X");
                return this.StringAt(current + 1, 1, "Z") ? current + 2 : current + 1;
            }

            // SCH before ER or EN is X with SK as the alternate, and before OO, UY, ED or EM it is
            // SK in both keys. An opening SCH followed by a consonant other than W, as in SCHMIDT
            // (M at index 3), is X with S, and any other SCH is X. SC before I, E or Y is S and
            // otherwise SK; each case consumes three letters.
            if (this.StringAt(current, 2, "SC"))
            {
                if (this.At(current + 2) == 'H')
                {
                    if (this.StringAt(current + 3, 2, "OO", "ER", "EN", "UY", "ED", "EM"))
                    {
                        if (this.StringAt(current + 3, 2, "ER", "EN"))
                        {
                            this.Add("X", "SK");
                        }
                        else
                        {
                            this.Add("SK");
                        }

                        return current + 3;
                    }

                    if (current == 0 && !this.IsVowel(3) && this.At(3) != 'W')
                    {
                        this.Add("X", "S");
                    }
                    else
                    {
                        this.Add("X");
                    }

                    return current + 3;
                }

                if (this.StringAt(current + 2, 1, "I", "E", "Y"))
                {
                    this.Add("S");
                    return current + 3;
                }

                this.Add("SK");
                return current + 3;
            }

            // A final S after AI or OI goes to the alternate key only, and a following S or Z is
            // consumed with it.
            if (current == this.last && this.StringAt(current - 2, 2, "AI", "OI"))
            {
                this.Add(string.Empty, "S");
            }
            else
            {
                this.Add("S");
            }

            return this.StringAt(current + 1, 1, "S", "Z") ? current + 2 : current + 1;
        }

        private int HandleT(int current)
        {
            // TION, TIA and TCH give X and move three letters on.
            if (this.StringAt(current, 4, "TION") || this.StringAt(current, 3, "TIA", "TCH"))
            {
                this.Add("X");
                return current + 3;
            }

            if (this.StringAt(current, 2, "TH") || this.StringAt(current, 3, "TTH"))
            {
                // TH and TTH give the character 0 in the primary key and T in the alternate. The
                // exceptions are TH before OM or AM, as in THOMAS, and words starting "VAN ", "VON
                // " or SCH, where both keys get T.
                if (this.StringAt(current + 2, 2, "OM", "AM") || this.StringAt(0, 4, "VAN ", "VON ") || this.StringAt(0, 3, "SCH"))
                {
                    this.Add("T");
                }
                else
                {
                    this.Add("0", "T");
                }

                return current + 2;
            }

            this.Add("T");
            // Any other T is T and swallows a following T or D.
            return this.StringAt(current + 1, 1, "T", "D") ? current + 2 : current + 1;
        }

        private int HandleW(int current)
        {
            // WR is R. An opening W before a vowel adds A with F as the alternate, and an opening
            // WH adds A; neither of these returns, so the rules below still run on the same W.
            if (this.StringAt(current, 2, "WR"))
            {
                this.Add("R");
                return current + 2;
            }

            if (current == 0 && (this.IsVowel(current + 1) || this.StringAt(current, 2, "WH")))
            {
                if (this.IsVowel(current + 1))
                {
                    this.Add("A", "F");
                }
                else
                {
                    this.Add("A");
                }
            }

            // A final W after a vowel, a W in EWSKI, EWSKY, OWSKI or OWSKY, or any W in a word
            // starting SCH adds F to the alternate key only. WICZ and WITZ give TS and FX and
            // consume all four letters, and any other W is silent.
            if ((current == this.last && this.IsVowel(current - 1)) || this.StringAt(current - 1, 5, "EWSKI", "EWSKY", "OWSKI", "OWSKY") ||
                this.StringAt(0, 3, "SCH"))
            {
                this.Add(string.Empty, "F");
                return current + 1;
            }

            if (this.StringAt(current, 4, "WICZ", "WITZ"))
            {
                this.Add("TS", "FX");
                return current + 4;
            }

            return current + 1;
        }
    }
}
