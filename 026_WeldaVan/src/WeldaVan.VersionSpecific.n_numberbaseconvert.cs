/*
 * Converts between whole numbers and digit strings in base 26, where the letters A to Z stand for
 * the digits 0 to 25, or in base 2, and can left-pad the output to a multiple of a given width.
 * Reading a string goes through of_convertbasetonum, which turns each character into a digit with
 * of_deconvertdigit. Writing a number goes through of_convertnumtobase, which sizes the output
 * with of_getnumdec and turns each digit into a character with of_convertdigit. The
 * alpha-to-binary and binary-to-alpha methods chain the two, with a plain number in between. Only
 * bases 2 and 26 have digit mappings, and the only shared state is the constant alphabet.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Sybase.PowerBuilder;

[Sybase.PowerBuilder.PBGroupAttribute("n_numberbaseconvert", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 jdo 2. full build\\intnlobj.pbl", (string)null, "dotnetxmlapi")]
partial class c__n_numberbaseconvert : Sybase.PowerBuilder.PBNonVisualObject
{
    /// <summary>
    /// Digit alphabet for base 26, where a character's zero-based position is its digit value, so A
    /// is 0 and Z is 25.
    /// </summary>
    [Sybase.PowerBuilder.PBVariableAttribute((Sybase.PowerBuilder.VariableTypeKind)2, "is_alphachars", (string)null, "n_numberbaseconvert", (object)"ABCDEFGHIJKLMNOPQRSTUVWXYZ", typeof(Sybase.PowerBuilder.PBString), (Sybase.PowerBuilder.PBModifier)2, "= \"ABCDEFGHIJKLMNOPQRSTUVWXYZ\"")]
    [Sybase.PowerBuilder.PBConstant]
    protected static Sybase.PowerBuilder.PBString is_alphachars = new Sybase.PowerBuilder.PBString("ABCDEFGHIJKLMNOPQRSTUVWXYZ");

    [Sybase.PowerBuilder.PBFunction("of_convertnumbertoalpha", new String[] { "long", "long" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
    public virtual Sybase.PowerBuilder.PBString of_convertnumbertoalpha(Sybase.PowerBuilder.PBLong al_number, Sybase.PowerBuilder.PBLong al_padto)
    {
        // Writes the number in base 26 and pads it with leading A characters to a multiple of
        // al_padto, so 30 with al_padto 1 gives "BE".
        return (Sybase.PowerBuilder.PBSystemFunctions.String((Sybase.PowerBuilder.PBAny)(of_convertnumtobase(al_number, al_padto, (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(26)))));
    }

    [Sybase.PowerBuilder.PBFunction("of_convertalphatobinary", new String[] { "string" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
    public virtual Sybase.PowerBuilder.PBString of_convertalphatobinary(Sybase.PowerBuilder.PBString as_alpha)
    {
        // Reads the letters as base 26 and writes the value as binary padded to a multiple of 28
        // characters, so "BE" becomes 30 and then 23 zeros followed by "11110".
        Sybase.PowerBuilder.PBLong al_number = Sybase.PowerBuilder.PBLong.DefaultValue;

        al_number = (Sybase.PowerBuilder.PBLong)(of_convertbasetonum(as_alpha, (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(26)));
        return (Sybase.PowerBuilder.PBSystemFunctions.String((Sybase.PowerBuilder.PBAny)(of_convertnumtobase(al_number, (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(28), (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(2)))));
    }

    /// <summary>
    /// The inverse of the binary conversion: reads base-2 text and writes it as base-26 letters
    /// padded to a multiple of al_padto, so "11110" with al_padto 4 gives "AABE".
    /// </summary>
    [Sybase.PowerBuilder.PBFunction("of_convertbinarytoalpha", new String[] { "string", "long" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
    public virtual Sybase.PowerBuilder.PBString of_convertbinarytoalpha(Sybase.PowerBuilder.PBString as_binary, Sybase.PowerBuilder.PBLong al_padto)
    {
        Sybase.PowerBuilder.PBLong al_number = Sybase.PowerBuilder.PBLong.DefaultValue;

        al_number = (Sybase.PowerBuilder.PBLong)(of_convertbasetonum(as_binary, (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(2)));
        return (Sybase.PowerBuilder.PBSystemFunctions.String((Sybase.PowerBuilder.PBAny)(of_convertnumtobase(al_number, al_padto, (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(26)))));
    }

    /// <summary>
    /// Counts the digits of ad_temp in al_base and, when al_padto is above 1, rounds that count up
    /// to the next multiple of al_padto; of_convertnumtobase uses the result as the number of digit
    /// positions to emit.
    /// </summary>
    [Sybase.PowerBuilder.PBFunction("of_getnumdec", new String[] { "double", "long", "long" }, (Sybase.PowerBuilder.PBModifier)1, (Sybase.PowerBuilder.PBFunctionType)4)]
    public virtual Sybase.PowerBuilder.PBLong of_getnumdec(Sybase.PowerBuilder.PBDouble ad_temp, Sybase.PowerBuilder.PBLong al_padto, Sybase.PowerBuilder.PBLong al_base)
    {
        Sybase.PowerBuilder.PBLong al_dec = Sybase.PowerBuilder.PBLong.DefaultValue;
        Sybase.PowerBuilder.PBDouble ld_fraction = Sybase.PowerBuilder.PBDouble.DefaultValue;

        // Zero is special-cased because its logarithm is undefined, and it still needs one digit.
        if ((bool)(ad_temp == (Sybase.PowerBuilder.PBDouble)new Sybase.PowerBuilder.PBInt(0)))
        {
            al_dec = (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1);
        }
        else
        {
            // The digit count is the truncated base-al_base logarithm plus one: 30 in base 26
            // gives log ratio 1.04, so 2 digits, and 30 in base 2 gives 4.9, so 5 digits.
            al_dec = (Sybase.PowerBuilder.PBLong)(Sybase.PowerBuilder.PBSystemFunctions.Truncate((Sybase.PowerBuilder.PBDecimal)(Sybase.PowerBuilder.PBSystemFunctions.Log(ad_temp) / Sybase.PowerBuilder.PBSystemFunctions.Log((Sybase.PowerBuilder.PBDouble)al_base)), new Sybase.PowerBuilder.PBInt(0))) + (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBDecimal(new decimal(1));
        }
        // A pad width of 1 or less leaves the count unchanged.
        if ((bool)(al_padto > (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1)))
        {
            ld_fraction = (Sybase.PowerBuilder.PBDouble)al_dec / Sybase.PowerBuilder.PBSystemFunctions.Double((Sybase.PowerBuilder.PBAny)al_padto);
            if ((bool)(ld_fraction > (Sybase.PowerBuilder.PBDouble)(Sybase.PowerBuilder.PBSystemFunctions.Truncate((Sybase.PowerBuilder.PBDecimal)ld_fraction, new Sybase.PowerBuilder.PBInt(0)))))
            {
                // When the count is not a whole multiple of al_padto, this adds the missing part
                // of a block: with count 5 and al_padto 28, 5/28 is about 0.18, then 1 - 0.18 is
                // 0.82, times 28 is 23, so the count becomes 28.
                ld_fraction = (Sybase.PowerBuilder.PBDouble)new Sybase.PowerBuilder.PBInt(1) + ((Sybase.PowerBuilder.PBDouble)(Sybase.PowerBuilder.PBSystemFunctions.Truncate((Sybase.PowerBuilder.PBDecimal)ld_fraction, new Sybase.PowerBuilder.PBInt(0))) - ld_fraction);
                ld_fraction *= (Sybase.PowerBuilder.PBDouble)al_padto;
                al_dec = (Sybase.PowerBuilder.PBLong)((Sybase.PowerBuilder.PBDouble)al_dec + ld_fraction);
            }
        }
        return (Sybase.PowerBuilder.PBLong)(al_dec);
    }

    /// <summary>
    /// Maps one character to its digit value in al_base; a character with no mapping, or any base
    /// other than 2 or 26, leaves the result at its default.
    /// </summary>
    [Sybase.PowerBuilder.PBFunction("of_deconvertdigit", new String[] { "string", "long" }, (Sybase.PowerBuilder.PBModifier)1, (Sybase.PowerBuilder.PBFunctionType)4)]
    public virtual Sybase.PowerBuilder.PBLong of_deconvertdigit(Sybase.PowerBuilder.PBString as_digit, Sybase.PowerBuilder.PBLong al_base)
    {
        Sybase.PowerBuilder.PBLong al_idigit = Sybase.PowerBuilder.PBLong.DefaultValue;
        Sybase.PowerBuilder.PBLong al_number = Sybase.PowerBuilder.PBLong.DefaultValue;

        if ((bool)(al_base == (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(2)))
        {
            // In base 2 the character must read as a number below the base to count; any other
            // text falls through to the default.
            if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.IsNumber(as_digit)))
            {
                al_idigit = (Sybase.PowerBuilder.PBLong)(Sybase.PowerBuilder.PBSystemFunctions.Long((Sybase.PowerBuilder.PBAny)as_digit));
                if ((bool)(al_idigit < al_base))
                {
                    al_number = (Sybase.PowerBuilder.PBLong)al_idigit;
                }
            }
        }
        else
        {
            if ((bool)(al_base == (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(26)))
            {
                // Upper makes the lookup case-insensitive, and Pos returns a one-based position,
                // so subtracting 1 gives the digit: "c" is at position 3 and becomes 2.
                al_idigit = (Sybase.PowerBuilder.PBLong)(Sybase.PowerBuilder.PBSystemFunctions.Pos(is_alphachars, Sybase.PowerBuilder.PBSystemFunctions.Upper(as_digit)));
                if ((bool)(al_idigit > (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(0)))
                {
                    al_number = (Sybase.PowerBuilder.PBLong)(al_idigit - (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1));
                }
            }
        }
        return (Sybase.PowerBuilder.PBLong)(al_number);
    }

    /// <summary>
    /// Emits digits from the most significant down, one per position counted by of_getnumdec, so
    /// padding positions come out as leading zero digits ("A" in base 26, "0" in base 2).
    /// </summary>
    [Sybase.PowerBuilder.PBFunction("of_convertnumtobase", new String[] { "long", "long", "long" }, (Sybase.PowerBuilder.PBModifier)1, (Sybase.PowerBuilder.PBFunctionType)4)]
    public virtual Sybase.PowerBuilder.PBString of_convertnumtobase(Sybase.PowerBuilder.PBLong al_number, Sybase.PowerBuilder.PBLong al_padto, Sybase.PowerBuilder.PBLong al_base)
    {
        Sybase.PowerBuilder.PBDouble ld_remainder = Sybase.PowerBuilder.PBDouble.DefaultValue;
        Sybase.PowerBuilder.PBLong al_dec_count = Sybase.PowerBuilder.PBLong.DefaultValue;
        Sybase.PowerBuilder.PBLongLong li_digit = Sybase.PowerBuilder.PBLongLong.DefaultValue;
        Sybase.PowerBuilder.PBDouble ld_reversedigitval = Sybase.PowerBuilder.PBDouble.DefaultValue;
        Sybase.PowerBuilder.PBString ls_newnumber = Sybase.PowerBuilder.PBString.DefaultValue;

        // The working value is a double so it can be compared with and reduced by powers of the
        // base.
        ld_remainder = (Sybase.PowerBuilder.PBSystemFunctions.Double((Sybase.PowerBuilder.PBAny)al_number));
        al_dec_count = (Sybase.PowerBuilder.PBLong)(of_getnumdec(ld_remainder, al_padto, al_base));
        if ((bool)(al_dec_count == (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(0)))
        {
            ls_newnumber += (new Sybase.PowerBuilder.PBString("0"));
        }
        else
        {
            // Each pass handles the next lower position, with al_dec_count as its exponent after
            // the decrement.
            while ((bool)!(al_dec_count == (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(0)))
            {
                al_dec_count -= (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1);
                ld_reversedigitval = (Sybase.PowerBuilder.PBDouble)(Sybase.PowerBuilder.PBSystemFunctions.Pow((Sybase.PowerBuilder.PBDouble)al_base, (Sybase.PowerBuilder.PBDouble)al_dec_count));
                li_digit = (Sybase.PowerBuilder.PBLongLong)new Sybase.PowerBuilder.PBInt(0);
                // The digit is found by repeated subtraction rather than division: for 30 in base
                // 26, position 1 subtracts 26 once (digit 1, remainder 4), then position 0
                // subtracts 1 four times (digit 4).
                while ((bool)(ld_remainder >= ld_reversedigitval))
                {
                    li_digit += (Sybase.PowerBuilder.PBLongLong)(new Sybase.PowerBuilder.PBInt(1));
                    ld_remainder -= (Sybase.PowerBuilder.PBDouble)(ld_reversedigitval);
                }
                // Digits are appended in order, so the string reads most significant first.
                ls_newnumber += (of_convertdigit((Sybase.PowerBuilder.PBLong)li_digit, (Sybase.PowerBuilder.PBLong)(al_base)));
            }
        }
        return (Sybase.PowerBuilder.PBString)(ls_newnumber);
    }

    /// <summary>
    /// Turns a digit value back into a character: base 2 uses the number's text, and base 26 takes
    /// the character at one-based position al_digit + 1, so 0 gives "A" and 25 gives "Z".
    /// </summary>
    [Sybase.PowerBuilder.PBFunction("of_convertdigit", new String[] { "long", "long" }, (Sybase.PowerBuilder.PBModifier)1, (Sybase.PowerBuilder.PBFunctionType)4)]
    public virtual Sybase.PowerBuilder.PBString of_convertdigit(Sybase.PowerBuilder.PBLong al_digit, Sybase.PowerBuilder.PBLong al_base)
    {
        Sybase.PowerBuilder.PBString ls_digit = Sybase.PowerBuilder.PBString.DefaultValue;

        if ((bool)(al_base == (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(2)))
        {
            ls_digit = (Sybase.PowerBuilder.PBSystemFunctions.String((Sybase.PowerBuilder.PBAny)al_digit));
        }
        else
        {
            if ((bool)(al_base == (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(26)))
            {
                ls_digit = (Sybase.PowerBuilder.PBSystemFunctions.Mid(is_alphachars, (Sybase.PowerBuilder.PBLong)(al_digit + (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1)), (Sybase.PowerBuilder.PBLong)(new Sybase.PowerBuilder.PBInt(1))));
            }
        }
        return (Sybase.PowerBuilder.PBString)(ls_digit);
    }

    /// <summary>
    /// Parses the string one character at a time with Horner's rule, multiplying the running total
    /// by the base before adding each digit; "BE" in base 26 gives 0*26+1 = 1, then 1*26+4 = 30.
    /// </summary>
    [Sybase.PowerBuilder.PBFunction("of_convertbasetonum", new String[] { "string", "long" }, (Sybase.PowerBuilder.PBModifier)1, (Sybase.PowerBuilder.PBFunctionType)4)]
    public virtual Sybase.PowerBuilder.PBDouble of_convertbasetonum(Sybase.PowerBuilder.PBString as_number, Sybase.PowerBuilder.PBLong al_base)
    {
        Sybase.PowerBuilder.PBDouble al_number = Sybase.PowerBuilder.PBDouble.DefaultValue;
        Sybase.PowerBuilder.PBString ls_tmp = Sybase.PowerBuilder.PBString.DefaultValue;
        Sybase.PowerBuilder.PBLongLong li_rdigit = Sybase.PowerBuilder.PBLongLong.DefaultValue;
        Sybase.PowerBuilder.PBLong al_sd = Sybase.PowerBuilder.PBLong.DefaultValue;
        Sybase.PowerBuilder.PBLong al_dp = Sybase.PowerBuilder.PBLong.DefaultValue;
        Sybase.PowerBuilder.PBLong al_d = Sybase.PowerBuilder.PBLong.DefaultValue;
        Sybase.PowerBuilder.PBLong al_ref = Sybase.PowerBuilder.PBLong.DefaultValue;

        // al_ref is the length of each slice read from the string, here a single character, and
        // al_d is the one-based read position.
        al_ref = (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1);
        al_dp = (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(0);
        al_sd = (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1);
        al_d = (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1);
        while ((bool)!(al_d > (Sybase.PowerBuilder.PBSystemFunctions.Len(as_number))))
        {
            ls_tmp = (Sybase.PowerBuilder.PBSystemFunctions.Mid(as_number, al_d, al_ref));
            al_d += (Sybase.PowerBuilder.PBLong)(al_ref);
            li_rdigit = (Sybase.PowerBuilder.PBLongLong)(of_deconvertdigit(ls_tmp, al_base));
            // Characters that of_deconvertdigit cannot map still shift the total by one place, as
            // if they were a default digit.
            al_number = (Sybase.PowerBuilder.PBDouble)((Sybase.PowerBuilder.PBDouble)((Sybase.PowerBuilder.PBDouble)(al_number * (Sybase.PowerBuilder.PBDouble)(al_base)) + (Sybase.PowerBuilder.PBDouble)(li_rdigit)));
            al_dp *= (Sybase.PowerBuilder.PBLong)(al_base);
        }
        if ((bool)(al_dp > (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1)))
        {
            return (Sybase.PowerBuilder.PBDouble)((Sybase.PowerBuilder.PBSystemFunctions.Double((Sybase.PowerBuilder.PBAny)al_sd)) * ((Sybase.PowerBuilder.PBDouble)(al_number) / (Sybase.PowerBuilder.PBSystemFunctions.Double((Sybase.PowerBuilder.PBAny)al_dp))));
        }
        // al_sd is set to 1 above and never changed, so the result is the accumulated value; for
        // an empty string the loop never runs and the starting value is returned.
        return (Sybase.PowerBuilder.PBDouble)((Sybase.PowerBuilder.PBSystemFunctions.Double((Sybase.PowerBuilder.PBAny)al_sd)) * (al_number));
    }

    [Sybase.PowerBuilder.PBFunction("of_convertalphatonumber", new String[] { "string" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
    public virtual Sybase.PowerBuilder.PBLong of_convertalphatonumber(Sybase.PowerBuilder.PBString as_alpha)
    {
        // Reads the letters as base 26 and narrows the double result to a long.
        return (Sybase.PowerBuilder.PBLong)((Sybase.PowerBuilder.PBLong)(of_convertbasetonum(as_alpha, (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(26))));
    }

    [Sybase.PowerBuilder.PBEvent("create")]
    public override void create()
    {
        // The constructor event fires only after the base object has been created, so handlers see
        // a fully built object.
        base.create();
        this.TriggerEvent(new Sybase.PowerBuilder.PBString("constructor"));
    }

    [Sybase.PowerBuilder.PBEvent("destroy")]
    public override void destroy()
    {
        // The destructor event fires before base teardown, while the object is still usable.
        this.TriggerEvent(new Sybase.PowerBuilder.PBString("destructor"));
        base.destroy();
    }

    public c__n_numberbaseconvert()
    {
        _init();
    }

    /// <summary>
    /// Converts a PowerBuilder any value to this type: an unbounded any array is unpacked into a
    /// new instance, and anything else is cast directly.
    /// </summary>
    public static explicit operator c__n_numberbaseconvert(Sybase.PowerBuilder.PBAny v)
    {
        if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray)
        {
            Sybase.PowerBuilder.PBUnboundedAnyArray a = (Sybase.PowerBuilder.PBUnboundedAnyArray)(object)v.Value;
            c__n_numberbaseconvert o = new c__n_numberbaseconvert();
            // A result of zero or less from FromUnboundedAnyArray yields null instead of a partly
            // filled object.
            if (o.FromUnboundedAnyArray(a) > 0)
                return o;
            else
                return null;
        }
        // A direct C# cast throws InvalidCastException when the held value is of another type.
        return (c__n_numberbaseconvert)((object)v.Value);
    }

}
