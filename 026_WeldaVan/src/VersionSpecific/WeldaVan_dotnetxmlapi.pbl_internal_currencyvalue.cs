    /*
     * Stores one currency amount together with the conversion rate, multiply flag, display symbol,
     * numeric mask and decimal count used to read and print it. setcurrencymask splits a display
     * mask into a leading symbol and a numeric mask. setcurrencydecimals and setbaseconversionrate
     * set the precision and rate. All three should be called before setcurrencyvalue, which reads
     * is_symbol and ii_displaydecimals to parse a formatted string into id_value and then
     * snapshots the current settings into the orig fields. getcurrencyvalue later converts that
     * value from the snapshotted rate to the current rate, rounds it and formats it with the mask
     * built by getcurrencymask. A separate query looks up payment GL and currency codes for an
     * opco, ISO code and payment type.
     */
    using NVOCS;
    using Sybase.PowerBuilder;
    using Sybase.PowerBuilder.DB;
    using Sybase.PowerBuilder.Win;
    using Sybase.PowerBuilder.WinWeb.Control;
    using Sybase.PowerBuilder.WinWeb.DW;
    using System;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;
    
    
    [PBGroupAttribute(@"n_internal_currencyvalue", PBGroupType.NonVisualType, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", null, @"dotnetxmlapi")]
    internal partial class c__n_internal_currencyvalue : c__n_internalobject {
        
        /// <summary>
        /// Current conversion rate, defaulting to 1.0000 (unscaled 10000 with scale 4).
        /// getcurrencyvalue divides by it when ib_multiply is true and multiplies by it otherwise;
        /// setbaseconversionrate never lets it become zero.
        /// </summary>
        [PBVariableAttribute(VariableTypeKind.kInstanceVar, "id_rate", null, "n_internal_currencyvalue", 1d, typeof(PBDecimal), PBModifier.Protected, "= 1.0000")]
        protected PBDecimal id_rate = new PBDecimal(new decimal(10000, 0, 0, false, 4));
        
        /// <summary>
        /// Direction flag paired with id_rate: true means a base amount is obtained by multiplying
        /// a stored value by the rate, so getcurrencyvalue divides by the rate to leave base.
        /// </summary>
        [PBVariableAttribute(VariableTypeKind.kInstanceVar, "ib_multiply", null, "n_internal_currencyvalue", true, typeof(PBBoolean), PBModifier.Protected, "= true")]
        protected PBBoolean ib_multiply = new PBBoolean(true);
        
        /// <summary>
        /// The parsed amount in major units (for example 12.34 rather than 1234), written only by
        /// setcurrencyvalue.
        /// </summary>
        [PBVariableAttribute(VariableTypeKind.kInstanceVar, "id_value", null, "n_internal_currencyvalue", null, null, PBModifier.Protected, "")]
        protected PBDouble id_value = PBDouble.DefaultValue;
        
        /// <summary>
        /// Non-mask characters that lead the mask, such as "$" or "$ ", split off by
        /// setcurrencymask; setcurrencyvalue strips them from input and getcurrencymask can prepend
        /// them to the output mask.
        /// </summary>
        [PBVariableAttribute(VariableTypeKind.kInstanceVar, "is_symbol", null, "n_internal_currencyvalue", null, null, PBModifier.Protected, "")]
        protected PBString is_symbol = PBString.DefaultValue;
        
        /// <summary>
        /// Mask characters that follow the symbol, such as "#,##0.00"; getcurrencymask uses them
        /// for format style 1 and falls back to a generated mask when they are empty.
        /// </summary>
        [PBVariableAttribute(VariableTypeKind.kInstanceVar, "is_rawmask", null, "n_internal_currencyvalue", null, null, PBModifier.Protected, "")]
        protected PBString is_rawmask = PBString.DefaultValue;
        
        /// <summary>
        /// Number of decimals used for rounding, for scaling minor-unit (style 0) values, and for
        /// the zeros appended to generated masks; set only through setcurrencydecimals.
        /// </summary>
        [PBVariableAttribute(VariableTypeKind.kInstanceVar, "ii_displaydecimals", null, "n_internal_currencyvalue", null, null, PBModifier.Protected, "")]
        protected PBInt ii_displaydecimals = PBInt.DefaultValue;
        
        /// <summary>
        /// The orig fields hold the rate, flag, value, symbol and decimals as they stood at the
        /// last successful setcurrencyvalue, so that getcurrencyvalue can tell whether the rate has
        /// changed since the value was entered.
        /// </summary>
        [PBVariableAttribute(VariableTypeKind.kInstanceVar, "id_origrate", null, "n_internal_currencyvalue", 1d, typeof(PBDecimal), PBModifier.Protected, "= 1.0000")]
        protected PBDecimal id_origrate = new PBDecimal(new decimal(10000, 0, 0, false, 4));
        
        [PBVariableAttribute(VariableTypeKind.kInstanceVar, "ib_origmultiply", null, "n_internal_currencyvalue", null, null, PBModifier.Protected, "")]
        protected PBBoolean ib_origmultiply = PBBoolean.DefaultValue;
        
        [PBVariableAttribute(VariableTypeKind.kInstanceVar, "id_origvalue", null, "n_internal_currencyvalue", null, null, PBModifier.Protected, "")]
        protected PBDouble id_origvalue = PBDouble.DefaultValue;
        
        [PBVariableAttribute(VariableTypeKind.kInstanceVar, "is_origsymbol", null, "n_internal_currencyvalue", null, null, PBModifier.Protected, "")]
        protected PBString is_origsymbol = PBString.DefaultValue;
        
        [PBVariableAttribute(VariableTypeKind.kInstanceVar, "is_origrawmask", null, "n_internal_currencyvalue", null, null, PBModifier.Protected, "")]
        protected PBString is_origrawmask = PBString.DefaultValue;
        
        [PBVariableAttribute(VariableTypeKind.kInstanceVar, "ii_origdisplaydecimals", null, "n_internal_currencyvalue", null, null, PBModifier.Protected, "")]
        protected PBInt ii_origdisplaydecimals = PBInt.DefaultValue;
        
        /// <summary>
        /// _init is called here so the object is ready to use as soon as it is constructed.
        /// </summary>
        public c__n_internal_currencyvalue() {
            _init();
        }
        
        [PBFunctionAttribute("setcurrencyvalue", new string[] {
                "string",
                "integer",
                "integer"})]
        public virtual PBInt setcurrencyvalue(PBString formattedcurrency, PBInt formatstyle, PBInt roundingstyle) {
            // Parses a formatted amount into id_value and returns 1 on success or -1 for an
            // unknown format style or unparseable text. The sign is detected twice, before and
            // after the symbol is removed, so both "-$5" and "$-5" count as negative. Trace with
            // is_symbol "$" and input "($12.50)": the first test sees "(" and ")", so the value is
            // negative; the symbol test fails because the text starts with "("; the loop strips
            // "(" and "$" to leave "12.50)"; the trailing ")" is dropped; "12.50" passes IsNumber
            // and becomes "-12.50".
            PBBoolean lb_negative = new PBBoolean(false);
            PBInt return_value = new PBInt(1);
            formattedcurrency = PBSystemFunctions.Trim(formattedcurrency);
            // A leading "-" alone marks a negative value, but "(" counts only when the text also
            // ends with ")".
            if ((bool)(((bool)(PBSystemFunctions.Left(formattedcurrency, ((PBLong)(new PBInt(1))))
                             == (new PBString("-")))) 
                        | (((bool)(PBSystemFunctions.Left(formattedcurrency, ((PBLong)(new PBInt(1))))
                             == (new PBString("(")))) 
                        & ((bool)(PBSystemFunctions.Right(formattedcurrency, ((PBLong)(new PBInt(1))))
                             == (new PBString(")"))))))) {
                lb_negative = new PBBoolean(true);
            }
            // The Len check keeps an empty symbol from matching every input; the symbol is removed
            // only when it is an exact prefix.
            if ((bool)(((bool)((PBSystemFunctions.Len(is_symbol)) 
                        > (new PBInt(0))))
                        & ((bool)((PBSystemFunctions.Left(formattedcurrency, PBSystemFunctions.Len(is_symbol)))
                         == is_symbol)))) {
                formattedcurrency = PBSystemFunctions.Mid(formattedcurrency, ((PBLong)((PBSystemFunctions.Len(is_symbol)) 
                                + (new PBInt(1)))), ((PBLong)(PBSystemFunctions.Len(formattedcurrency))));
                formattedcurrency = PBSystemFunctions.Trim(formattedcurrency);
                if ((bool)(((bool)(PBSystemFunctions.Left(formattedcurrency, ((PBLong)(new PBInt(1))))
                             == (new PBString("-")))) 
                            | (((bool)(PBSystemFunctions.Left(formattedcurrency, ((PBLong)(new PBInt(1))))
                             == (new PBString("(")))) 
                            & ((bool)(PBSystemFunctions.Right(formattedcurrency, ((PBLong)(new PBInt(1))))
                             == (new PBString(")"))))))) {
                    lb_negative = new PBBoolean(true);
                }
            }
            // Drops leading characters until one is a digit, which removes the sign, the
            // parenthesis and any prefix that did not match is_symbol. The Len test ends the loop
            // once the text is empty.
            while (((bool)((!PBSystemFunctions.IsNumber(PBSystemFunctions.Left(formattedcurrency, ((PBLong)(new PBInt(1)))))) 
                        & ((PBSystemFunctions.Len(formattedcurrency)) 
                        > (new PBInt(0)))))) {
                formattedcurrency = PBSystemFunctions.Right(formattedcurrency, PBSystemFunctions.Len(formattedcurrency) - ((PBLong)(new PBInt(1))));
            }
            // The closing parenthesis is still present after the leading strip. It is removed only
            // for values already judged negative, so "12)" keeps its ")" and later fails IsNumber.
            if ((bool)(((bool)(lb_negative)) 
                        & ((bool)(PBSystemFunctions.Right(formattedcurrency, ((PBLong)(new PBInt(1))))
                         == (new PBString(")")))))) {
                formattedcurrency = PBSystemFunctions.Trim(PBSystemFunctions.Left(formattedcurrency, PBSystemFunctions.Len(formattedcurrency) - ((PBLong)(new PBInt(1)))));
            }
            // The sign was stripped above, so it is put back here before conversion.
            if ((bool)(PBSystemFunctions.IsNumber(formattedcurrency))) {
                if ((bool)(lb_negative)) {
                    formattedcurrency = new PBString("-") + formattedcurrency;
                }
                PBInt switch_0 = formatstyle;
                // Style 0 input is in minor units and is scaled down by 0.1 raised to the decimal
                // count: "1234" with 2 decimals gives 1234 * 0.01 = 12.34, then rounded to 2
                // places.
                if ((bool)(switch_0 == new PBInt(0))) {
// Case formatstyle = 0
                    id_value = ((PBDouble)(PBSystemFunctions.Round((PBSystemFunctions.Double(formattedcurrency) 
                                * PBSystemFunctions.Pow(((PBDouble)(new PBDecimal(new decimal(1, 0, 0, false, 1)))), ii_displaydecimals)), ii_displaydecimals)));
                }
                else if ((bool)(switch_0 == new PBInt(1))) {
// Case formatstyle = 1
                    id_value = PBSystemFunctions.Double(formattedcurrency);
                    // Roundingstyle 0 truncates, 1 rounds, and 2 adds half a unit of the last
                    // shown decimal before rounding. For example, 12.341 with 2 decimals becomes
                    // 12.346 and then 12.35, so any fraction beyond the shown places moves the
                    // value up in magnitude. Any other roundingstyle keeps the parsed value
                    // unrounded.
                    PBInt switch_1 = roundingstyle;
                    if ((bool)(switch_1 == new PBInt(0))) {
// Case roundingstyle = 0
                        id_value = ((PBDouble)(PBSystemFunctions.Truncate(id_value, ii_displaydecimals)));
                    }
                    else if ((bool)(switch_1 == new PBInt(1))) {
// Case roundingstyle = 1
                        id_value = ((PBDouble)(PBSystemFunctions.Round(id_value, ii_displaydecimals)));
                    }
                    else if ((bool)(switch_1 == new PBInt(2))) {
// Case roundingstyle = 2
                        id_value = ((PBDouble)(PBSystemFunctions.Round(id_value 
                                        + (((PBDouble)(new PBDecimal(new decimal(5, 0, 0, false, 1))))
                                         * PBSystemFunctions.Pow(((PBDouble)(new PBDecimal(new decimal(1, 0, 0, false, 1)))), ii_displaydecimals)), ii_displaydecimals)));
                    }
                }
                else if ((bool)(switch_0 == new PBInt(2))) {
// Case formatstyle = 2
                    id_value = PBSystemFunctions.Double(formattedcurrency);
                    // Style 2 parses and rounds the input exactly as style 1 does; the two styles
                    // differ only in the mask that getcurrencymask builds.
                    PBInt switch_2 = roundingstyle;
                    if ((bool)(switch_2 == new PBInt(0))) {
// Case roundingstyle = 0
                        id_value = ((PBDouble)(PBSystemFunctions.Truncate(id_value, ii_displaydecimals)));
                    }
                    else if ((bool)(switch_2 == new PBInt(1))) {
// Case roundingstyle = 1
                        id_value = ((PBDouble)(PBSystemFunctions.Round(id_value, ii_displaydecimals)));
                    }
                    else if ((bool)(switch_2 == new PBInt(2))) {
// Case roundingstyle = 2
                        id_value = ((PBDouble)(PBSystemFunctions.Round(id_value 
                                        + (((PBDouble)(new PBDecimal(new decimal(5, 0, 0, false, 1))))
                                         * PBSystemFunctions.Pow(((PBDouble)(new PBDecimal(new decimal(1, 0, 0, false, 1)))), ii_displaydecimals)), ii_displaydecimals)));
                    }
                }
                else {
// Case else
                    return_value = new PBInt(-1);
                }
                
            }
            else {
                // Text that is null or blank after stripping is accepted as a zero amount and
                // returns success; any other non-numeric text returns -1 and leaves id_value
                // unchanged.
                if ((bool)(((bool)PBSystemFunctions.IsNull(formattedcurrency)) 
                            | ((bool)((PBSystemFunctions.Trim(formattedcurrency))
                             == (new PBString("")))))) {
                    id_value = ((PBDouble)(new PBInt(0)));
                }
                else {
                    return_value = new PBInt(-1);
                }
            }
            // The snapshot is taken only after a successful parse, so a rejected string leaves
            // both the stored value and the rate it was entered under intact.
            if ((bool)(((PBInt)(return_value)) > ((PBInt)(new PBInt(0))))) {
                id_origrate.AssignFrom(id_rate);
                ib_origmultiply = ib_multiply;
                id_origvalue = id_value;
                is_origsymbol = is_symbol;
                ii_origdisplaydecimals = ii_displaydecimals;
            }
            return return_value;
        }
        
        /// <summary>
        /// Returns id_value as text under the current rate, style and rounding. When the current
        /// rate differs from the one in force at entry, the value is first converted to base with
        /// the original rate and direction, then to the current rate. Example: value 10 entered at
        /// rate 2 with multiply true gives base 20; a current rate of 4 with multiply true gives 20
        /// / 4 = 5. Only the rates are compared, so a change in the multiply flag alone leaves the
        /// value as stored.
        /// </summary>
        [PBFunctionAttribute("getcurrencyvalue", new string[] {
                "integer",
                "integer",
                "boolean"})]
        public virtual PBString getcurrencyvalue(PBInt formatstyle, PBInt roundingstyle, PBBoolean includesymbol) {
            PBString formattedcurrency = PBString.DefaultValue;
            PBString ls_mask = PBString.DefaultValue;
            PBDouble ld_convertedvalue = PBDouble.DefaultValue;
            PBDecimal ld_convertedvaluedec = new PBDecimal(new decimal(0));
            if ((bool)(id_rate == id_origrate)) {
                ld_convertedvalue = id_value;
            }
            else {
                if ((bool)(ib_origmultiply)) {
                    ld_convertedvalue = ((PBDouble)(id_value 
                                * ((PBDouble)(id_origrate))));
                }
                else {
                    ld_convertedvalue = ((PBDouble)(id_value 
                                / ((PBDouble)(id_origrate))));
                }
                if ((bool)(ib_multiply)) {
                    ld_convertedvalue /= ((PBDouble)(id_rate));
                }
                else {
                    ld_convertedvalue *= ((PBDouble)(id_rate));
                }
            }
            // Style 0 output is in minor units, the reverse of setcurrencyvalue: 12.34 with 2
            // decimals becomes 1234, and the mask "#0" prints it without a decimal point.
            if ((bool)(formatstyle == new PBInt(0))) {
                ld_convertedvalue *= PBSystemFunctions.Pow(((PBDouble)(new PBInt(10))), ii_displaydecimals);
            }
            PBInt switch_3 = roundingstyle;
            // Before truncating, the double is rounded to 6 places as a decimal, so a product such
            // as 1234.9999999 becomes 1235 instead of being truncated to 1234.
            if ((bool)(switch_3 == new PBInt(0))) {
// Case roundingstyle = 0
                ld_convertedvaluedec.AssignFrom(PBSystemFunctions.Round(((PBDecimal)ld_convertedvalue), new PBInt(6)));
                ld_convertedvalue = ((PBDouble)(PBSystemFunctions.Truncate(ld_convertedvaluedec.ToPBDecimal(-1), ii_displaydecimals)));
            }
            else if ((bool)(switch_3 == new PBInt(1))) {
// Case roundingstyle = 1
                ld_convertedvalue = ((PBDouble)(PBSystemFunctions.Round(ld_convertedvalue, ii_displaydecimals)));
            }
            else if ((bool)(switch_3 == new PBInt(2))) {
// Case roundingstyle = 2
                ld_convertedvalue = ((PBDouble)(PBSystemFunctions.Round(ld_convertedvalue 
                                + (((PBDouble)(new PBDecimal(new decimal(5, 0, 0, false, 1))))
                                 * PBSystemFunctions.Pow(((PBDouble)(new PBDecimal(new decimal(1, 0, 0, false, 1)))), ii_displaydecimals)), ii_displaydecimals)));
            }
            // An out-of-range formatstyle yields an empty mask here, and that mask is passed
            // straight to String.
            ls_mask = getcurrencymask(formatstyle, includesymbol);
            formattedcurrency = PBSystemFunctions.String(ld_convertedvalue, ls_mask);
            return formattedcurrency;
        }
        
        [PBFunctionAttribute("setcurrencydecimals", new string[] {
                "integer"})]
        public virtual PBInt setcurrencydecimals(PBInt decimalplaces) {
            // The count is stored without validation. It takes effect in later parses and formats
            // only; a value already stored is not re-rounded.
            ii_displaydecimals = decimalplaces;
            return new PBInt(1);
        }
        
        [PBFunctionAttribute("setbaseconversionrate", new string[] {
                "decimal",
                "boolean"})]
        public virtual PBInt setbaseconversionrate(PBDecimal rate, PBBoolean multiply) {
            // A null rate or null flag resets both to the neutral rate 1 with multiply true.
            if ((bool)(((bool)PBSystemFunctions.IsNull(rate)) 
                        | ((bool)PBSystemFunctions.IsNull(multiply)))) {
                rate.AssignFrom(new PBDecimal(new decimal(1)));
                multiply = new PBBoolean(true);
            }
            // A zero rate is replaced by 1 because getcurrencyvalue divides by the current or
            // original rate depending on the flags.
            if ((bool)(rate == new PBDecimal(new decimal(0)))) {
                rate.AssignFrom(new PBDecimal(new decimal(1)));
            }
            id_rate.AssignFrom(rate);
            ib_multiply = multiply;
            return new PBInt(1);
        }
        
        [PBFunctionAttribute("setcurrencymask", new string[] {
                "string"})]
        public virtual PBInt setcurrencymask(PBString mask) {
            // Splits the mask in two passes: leading non-mask characters become the symbol, and
            // the run of mask characters after them becomes the raw mask. "$#,##0.00" gives symbol
            // "$" and raw mask "#,##0.00". A mask that has anything after the numeric part, such
            // as "#,##0.00 EUR", leaves text behind and returns -1 without changing either field.
            // An empty mask clears both fields and returns 1.
            PBString ls_leftchars = PBString.DefaultValue;
            PBString ls_rightchars = PBString.DefaultValue;
            while ((bool)(((bool)((PBSystemFunctions.Len(mask)) 
                        > (new PBInt(0)))) 
                        & ((bool)(!(of_ismaskchar(((PBChar)(PBSystemFunctions.Left(mask, ((PBLong)(new PBInt(1)))))))))))) {
                ls_leftchars += PBSystemFunctions.Left(mask, ((PBLong)(new PBInt(1))));
                mask = PBSystemFunctions.Mid(mask, ((PBLong)(new PBInt(2))));
            }
            while ((bool)(((bool)((PBSystemFunctions.Len(mask)) 
                        > (new PBInt(0)))) 
                        & ((bool)(of_ismaskchar(((PBChar)(PBSystemFunctions.Left(mask, ((PBLong)(new PBInt(1))))))))))) {
                ls_rightchars += PBSystemFunctions.Left(mask, ((PBLong)(new PBInt(1))));
                mask = PBSystemFunctions.Mid(mask, ((PBLong)(new PBInt(2))));
            }
            if ((bool)((PBSystemFunctions.Len(mask)) != (new PBInt(0)))) {
                return new PBInt(-1);
            }
            is_symbol = ls_leftchars;
            is_rawmask = ls_rightchars;
            return new PBInt(1);
        }
        
        [PBFunctionAttribute("of_ismaskchar", new string[] {
                "character"})]
        public virtual PBBoolean of_ismaskchar(PBChar as_char) {
            if ((bool)PBSystemFunctions.IsNull(as_char)) {
                return new PBBoolean(false);
            }
            PBUInt ll_asc = PBSystemFunctions.Asc(((PBString)(as_char)));
            if ((bool)(ll_asc == ((PBUInt)(new PBInt(35))))) {
                return new PBBoolean(true);
            }
            if ((bool)(ll_asc == ((PBUInt)(new PBInt(44))))) {
                return new PBBoolean(true);
            }
            if ((bool)(ll_asc == ((PBUInt)(new PBInt(46))))) {
                return new PBBoolean(true);
            }
            // The chained checks are a multi-value case for the digit codes 48 to 57: each test
            // runs only while no earlier one has matched.
            PBBoolean switch_4 = ll_asc == ((PBUInt)(new PBInt(48)));
            if ((bool)(!(bool)switch_4)) {
                switch_4 = switch_4 | ll_asc == ((PBUInt)(new PBInt(49)));
            }
            if ((bool)(!(bool)switch_4)) {
                switch_4 = switch_4 | ll_asc == ((PBUInt)(new PBInt(50)));
            }
            if ((bool)(!(bool)switch_4)) {
                switch_4 = switch_4 | ll_asc == ((PBUInt)(new PBInt(51)));
            }
            if ((bool)(!(bool)switch_4)) {
                switch_4 = switch_4 | ll_asc == ((PBUInt)(new PBInt(52)));
            }
            if ((bool)(!(bool)switch_4)) {
                switch_4 = switch_4 | ll_asc == ((PBUInt)(new PBInt(53)));
            }
            if ((bool)(!(bool)switch_4)) {
                switch_4 = switch_4 | ll_asc == ((PBUInt)(new PBInt(54)));
            }
            if ((bool)(!(bool)switch_4)) {
                switch_4 = switch_4 | ll_asc == ((PBUInt)(new PBInt(55)));
            }
            if ((bool)(!(bool)switch_4)) {
                switch_4 = switch_4 | ll_asc == ((PBUInt)(new PBInt(56)));
            }
            if ((bool)(!(bool)switch_4)) {
                switch_4 = switch_4 | ll_asc == ((PBUInt)(new PBInt(57)));
            }
            if ((bool)(switch_4)) {
                return new PBBoolean(true);
            }
            return new PBBoolean(false);
        }
        
        [PBFunctionAttribute("getcurrencymask", new string[] {
                "integer",
                "boolean"})]
        public virtual PBString getcurrencymask(PBInt formatstyle, PBBoolean includesymbol) {
            // Chooses the display mask for a format style, or returns an empty string when the
            // style is outside 0 to 2. Style 0 always uses "#0". Style 1 uses the stored raw mask,
            // prefixed by the symbol when includesymbol is true. Style 2 and an unset style 1 mask
            // fall through to the generated masks below.
            PBInt li_count = PBInt.DefaultValue;
            PBString ls_mask = PBString.DefaultValue;
            c__n_cst_string ln_stringservices = ((c__n_cst_string)(((IPBSession)(PBSessionBase.GetCurrentSession())).CreateInstance(typeof(c__n_cst_string))));
            if ((bool)(((PBLong)(formatstyle) < (PBLong)(new PBInt(0))) | ((PBLong)(formatstyle) > (PBLong)(new PBInt(2))))) {
                return new PBString("");
            }
            if ((bool)(formatstyle == new PBInt(0))) {
                ls_mask = new PBString("#0");
            }
            else if ((bool)(formatstyle == new PBInt(2))) {
                ls_mask = new PBString("");
            }
            else {
                ls_mask = is_rawmask;
                if ((bool)(includesymbol)) {
                    ls_mask = is_symbol + is_rawmask;
                }
            }
            // The generated mask is the base pattern followed by one "0" per display decimal.
            // Style 1 with 2 decimals gives "#,###,##0.00", and style 2 gives "#0.00". With 0
            // decimals the mask ends in a bare ".".
            if ((bool)((PBSystemFunctions.Len(ls_mask)) == (new PBInt(0)))) {
                if ((bool)(formatstyle == new PBInt(1))) {
                    ls_mask = new PBString("#,###,##0.");
                }
                else {
                    ls_mask = new PBString("#0.");
                }
                li_count = new PBInt(1);
                while ((bool)(li_count <= ((PBInt)(ii_displaydecimals)))) {
                    ls_mask += new PBString("0");
                    li_count += ((PBInt)(((short)(1))));
                }
            }
            return ls_mask;
        }
        
        [PBFunctionAttribute("getpaymentinfo_by_opco_isocode", new string[] {
                "string",
                "string",
                "string",
                "ref string",
                "ref string",
                "ref string"})]
        public virtual PBInt getpaymentinfo_by_opco_isocode(PBString opco, PBString isocode, PBString paymenttype, ref PBString glcode, ref PBString gltype, ref PBString fcurrcode) {
            // Looks up the payment type, currency code, GL code and GL type for the given opco,
            // ISO code and payment type. Currency rows whose fcurrcode is blank are matched to the
            // opco's home currency. The select runs on the system connection and repeats for as
            // long as f_validateconnection reports that connection as invalid. The method returns
            // 1 whatever the query finds.
            do {
                // The four slots match the selected columns in order: type, fcurrcode, glcode,
                // gltype. They start with the callers' current values and are copied back into the
                // parameters after the select.
                IPBValue[] rval = new IPBValue[4];
                rval[0] = paymenttype;
                rval[1] = fcurrcode;
                rval[2] = glcode;
                rval[3] = gltype;
                PBSQL.Select(((PBSessionBase)(Sybase.PowerBuilder.Win.PBSession.CurrentSession)).RTThis,
                    new Sybase.PowerBuilder.DB.DBStatement(
                      new Sybase.PowerBuilder.DB.DBStatement(
                        new string[] {
                        "select \"type\",ptc.fcurrcode,glcode,gltype " +
                        " from dba.paymenttypecurrency ptc " +
                        "   left outer join dba.fcurrency f on f.opco_code = ptc.opco_code and (f.fcurrcode = ptc.fcurrcode or (ptc.fcurrcode ='' and f.homecurrency = 1)) " +
                        "  where f.opco_code = ",
                        " and f.isocode = ",
                        " and \"type\" = ",
                        "    ",
                        },
                        new IPBValue[] {opco, isocode, paymenttype}),
                      new Sybase.PowerBuilder.DB.DBOutputVarInfo[] {
                        new Sybase.PowerBuilder.DB.DBOutputVarInfo(false),
                        new Sybase.PowerBuilder.DB.DBOutputVarInfo(false),
                        new Sybase.PowerBuilder.DB.DBOutputVarInfo(false),
                        new Sybase.PowerBuilder.DB.DBOutputVarInfo(false)}), new IPBValue[]{opco,isocode,paymenttype}, rval, new PBDataType[]{PBDataType.StringType,PBDataType.StringType,PBDataType.StringType,PBDataType.StringType}, (PBTransaction)(getappobj().getconnectionmanager().getsystemconnection()) );
                paymenttype = ((PBString)(rval[0]));
                fcurrcode = ((PBString)(rval[1]));
                glcode = ((PBString)(rval[2]));
                gltype = ((PBString)(rval[3]));
            } while ((bool)(!c__f_validateconnection.f_validateconnection(((PBTransaction)(getappobj().getconnectionmanager().getsystemconnection())))));
            return new PBInt(1);
        }
        
        [PBEventAttribute("create")]
        public override void create() {
            // Creation and destruction add nothing beyond the base object's handling.
            base.create();
        }
        
        [PBEventAttribute("destroy")]
        public override void destroy() {
            base.destroy();
        }
        
        /// <summary>
        /// Converts a PB any value to this type. An unbounded any array is loaded into a fresh
        /// instance, and the result is null when FromUnboundedAnyArray does not report a positive
        /// count. Any other value is cast directly.
        /// </summary>
        public static explicit operator c__n_internal_currencyvalue(PBAny v) {
            if (v.Value is PBUnboundedAnyArray) {
                PBUnboundedAnyArray unboundedAnyArray = ((PBUnboundedAnyArray)(v.Value));
                c__n_internal_currencyvalue result = new c__n_internal_currencyvalue();
                if (result.FromUnboundedAnyArray(unboundedAnyArray) > 0) {
                    return result;
                }
                else {
                    return null;
                }
            }
            else {
                return ((c__n_internal_currencyvalue)(v.Value));
            }
        }
    }

