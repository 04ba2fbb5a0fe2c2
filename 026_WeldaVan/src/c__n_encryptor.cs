/*
 * Encodes and decodes strings with a repeating-key character shift. encrypt adds the code of each
 * key character to the code of the matching input character, and decrypt subtracts it. Both then
 * wrap the result into the code range 42 to 122 by steps of 80 before appending the character, and
 * the key restarts from its first character when it runs out. The two methods keep no shared
 * state, so decrypt must be given the same key that encrypt used. A null input or key yields an
 * empty string.
 */
using System;
using Sybase.PowerBuilder;

[PBGroup("n_encryptor" , PBGroupType.UserObject , "" , @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 pelradex 2. full build\intnlobj.pbl" , null , "dotnetxmlapi")]
[PBAutoInstantiate()]
internal partial class c__n_encryptor : PBNonVisualObject
{
    [PBEvent("activate") , PBEventToken(PBEventTokens._ACTIVATE)]

    [PBNoImplement()]
    virtual public PBLong activate ()
    {
        return PBLong.NullValue;
    }


    [PBEvent("deactivate") , PBEventToken(PBEventTokens._DEACTIVATE)]

    [PBNoImplement()]
    virtual public PBLong deactivate ()
    {
        return PBLong.NullValue;
    }


    [PBFunction("decrypt" , new string[] {"string","string"} , PBModifier.Public , PBFunctionType.PBFUNC)]
    virtual public PBString decrypt (PBString inputstring , PBString key)
    {

        PBString retVal = PBString.DefaultValue;
        PBString ls_inputstring = PBString.DefaultValue;
        PBString ls_workchar = PBString.DefaultValue;
        PBString ls_outputstring = PBString.DefaultValue;
        PBInt li_loop = PBInt.DefaultValue;
        PBInt li_key = PBInt.DefaultValue;
        PBInt li_keylen = PBInt.DefaultValue;
        PBInt li_length = PBInt.DefaultValue;
        PBInt li_chari = PBInt.DefaultValue;
        PBInt li_keychari = PBInt.DefaultValue;

        // A null argument gives an empty string. An empty input or an empty key also gives one,
        // through the final else branch.
        if (PBSystemFunctions.IsNull(inputstring) || PBSystemFunctions.IsNull(key))
        {
            return (new PBString(""));
        }
        else if (PBSystemFunctions.Len(inputstring) > new PBInt(0) && PBSystemFunctions.Len(key) > new PBInt(0))
        {
            li_key = new PBInt(1);
            li_keylen = (PBInt)PBSystemFunctions.Len(key);
            li_length = (PBInt)PBSystemFunctions.Len(inputstring);
            ls_outputstring = new PBString("");

            for (li_loop = new PBInt(1); li_loop <= li_length; li_loop += 1)
            {
                // Right with length Len - i + 1 yields the suffix starting at position i, and Asc
                // reads its first character, so this is the code of the i-th character. The key
                // lookup on the next line works the same way with li_key.
                li_chari = (PBInt)PBSystemFunctions.Asc(PBSystemFunctions.Right(inputstring , PBSystemFunctions.Len(inputstring) - li_loop + new PBInt(1)));
                li_keychari = (PBInt)PBSystemFunctions.Asc(PBSystemFunctions.Right(key , PBSystemFunctions.Len(key) - li_key + new PBInt(1)));

                li_chari -= li_keychari;

                // Wrapping by 80 keeps the result between 42 and 122. Example: encrypted '3' (51)
                // with key 'B' (66) gives -15, and adding 80 gives 65, 'A'.
                while (li_chari < new PBInt(42))
                {
                    li_chari += new PBInt(80);
                }
                while (li_chari > new PBInt(122))
                {
                    li_chari -= new PBInt(80);
                }

                ls_workchar = PBSystemFunctions.Char(li_chari);
                ls_outputstring += ls_workchar;

                // The key position advances once per character and restarts at 1 past the key's
                // end, so key 'AB' is applied as A, B, A, B and so on.
                li_key += 1;

                if (li_key > PBSystemFunctions.Len(key))
                {
                    li_key = new PBInt(1);
                }
            }

            retVal = ls_outputstring;
            return retVal;
        }
        else
        {
            return (new PBString(""));
        }

    }


    [PBFunction("encrypt" , new string[] {"string","string"} , PBModifier.Public , PBFunctionType.PBFUNC)]
    virtual public PBString encrypt (PBString inputstring , PBString key)
    {

        PBString ls_inputstring = PBString.DefaultValue;
        PBString ls_key = PBString.DefaultValue;
        PBString ls_workchar = PBString.DefaultValue;
        PBString ls_outputstring = PBString.DefaultValue;
        PBInt li_loop = PBInt.DefaultValue;
        PBInt li_key = PBInt.DefaultValue;
        PBInt li_keylen = PBInt.DefaultValue;
        PBInt li_length = PBInt.DefaultValue;
        PBInt li_chari = PBInt.DefaultValue;
        PBInt li_keychari = PBInt.DefaultValue;

        if (PBSystemFunctions.IsNull(inputstring) || PBSystemFunctions.IsNull(key))
        {
            return (new PBString(""));
        }
        else if (PBSystemFunctions.Len(inputstring) > new PBInt(0) || PBSystemFunctions.Len(key) > new PBInt(0))
        {
            li_key = new PBInt(1);
            li_keylen = (PBInt)PBSystemFunctions.Len(key);
            li_length = (PBInt)PBSystemFunctions.Len(inputstring);
            ls_outputstring = new PBString("");

            for (li_loop = new PBInt(1); li_loop <= li_length; li_loop += 1)
            {
                // Same position lookup as in decrypt, here using the lengths cached before the
                // loop.
                li_chari = (PBInt)PBSystemFunctions.Asc(PBSystemFunctions.Right(inputstring , li_length - li_loop + new PBInt(1)));
                li_keychari = (PBInt)PBSystemFunctions.Asc(PBSystemFunctions.Right(key , li_keylen - li_key + new PBInt(1)));

                // Example: 'A' (65) plus key 'B' (66) is 131. That is above 122, so 80 is removed,
                // giving 51, '3', which decrypt maps back to 'A'.
                li_chari += li_keychari;

                // Every output code lands in 42 to 122 whatever the input code was, so decrypt can
                // only return characters from that range.
                while (li_chari < new PBInt(42))
                {
                    li_chari += new PBInt(80);
                }
                while (li_chari > new PBInt(122))
                {
                    li_chari -= new PBInt(80);
                }

                ls_workchar = PBSystemFunctions.Char(li_chari);
                ls_outputstring += ls_workchar;

                // The key index cycles exactly as in decrypt; the two must stay in step for the
                // shifts to cancel.
                li_key += 1;

                if (li_key > PBSystemFunctions.Len(key))
                {
                    li_key = new PBInt(1);
                }
            }

            return ls_outputstring;
        }
        else
        {
            return new PBString("");
        }

    }


    [PBEvent("create")]
    public override void create ()
    {
        base.create();

        // The constructor event fires after ancestor setup, and destroy fires the destructor event
        // before ancestor teardown, so handlers see a fully built object.
        this.TriggerEvent(new PBString("constructor"));

    }

    [PBEvent("destroy")]
    public override void destroy ()
    {
        this.TriggerEvent(new PBString("destructor"));

        base.destroy();
    }

    public override object Clone()
    {
        c__n_encryptor clone = (c__n_encryptor)base.Clone();

        return clone;
    }

    public c__n_encryptor()
    {
        this._init();
    }

    /// <summary>
    /// An unbounded any array is unpacked into a new instance, or null when FromUnboundedAnyArray
    /// returns 0 or less; any other value is cast directly.
    /// </summary>
    public static explicit operator c__n_encryptor(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray anyArray = (PBUnboundedAnyArray)v.Value;
            c__n_encryptor instance = new c__n_encryptor();
            if (instance.FromUnboundedAnyArray(anyArray) > 0)
            {
                return instance;
            }
            return null;
        }
        return (c__n_encryptor)v.Value;
    }

}
