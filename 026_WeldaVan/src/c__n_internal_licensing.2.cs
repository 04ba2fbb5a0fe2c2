/*
 * Turns encoded license characters into a year-month-day string, and builds salted hex digests of
 * installation and usage values for licensing checks. of_getexpirydatefromchars maps two letter
 * pairs to a day and a month through fixed tables and delegates the three year characters to
 * in_baseconvert. of_hashwithwinapi is the single hashing routine; each of_gethashed* method takes
 * one value, wraps it in a fixed prefix and suffix, and returns that routine's output. The request
 * and login variants first read a datetime through the system connection from getappobj's
 * connection manager and format it with of_formatdatetimeasstring before hashing.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;

[PBGroup("n_internal_licensing", PBGroupType.NonVisual, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_internal_licensing : c__n_internalobject
{
    /// <summary>
    /// Returns 0 and sets as_datevalue to "&lt;year&gt;-&lt;MM&gt;-&lt;DD&gt;", or returns -1 if
    /// either letter pair is not in its table; on -1 as_datevalue is left as the caller passed it.
    /// </summary>
    [PBFunction(nameof(of_getexpirydatefromchars), new string[] { "string", "string", "string", "string", "string", "string", "string", "ref string" }, PBModifier.Protected, PBFunctionType.Transaction)]
    public virtual PBLong of_getexpirydatefromchars(PBString as_daychar1, PBString as_daychar2, PBString as_monthchar1, PBString as_monthchar2, PBString as_yearchar1, PBString as_yearchar2, PBString as_yearchar3, ref PBString as_datevalue)
    {
        PBString ls_daychar = PBString.DefaultValue;
        PBString ls_monthchar = PBString.DefaultValue;
        // Holds the numeric year; it is converted back to text only when the result string is
        // assembled.
        PBLong ll_yearchar = PBLong.DefaultValue;

        // The first day letter picks a branch and the second letter must match one of the pairs
        // listed under it; each day 01 to 31 has exactly one pair, for example "A" then "M" gives
        // "20" and "D" then "S" gives "18".
        if (as_daychar1 == "A")
        {
            if (as_daychar2 == "M")
            {
                ls_daychar = "20";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "B")
        {
            if (as_daychar2 == "S")
            {
                ls_daychar = "08";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "C")
        {
            if (as_daychar2 == "Z")
            {
                ls_daychar = "09";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "D")
        {
            if (as_daychar2 == "K")
            {
                ls_daychar = "02";
            }
            else if (as_daychar2 == "S")
            {
                ls_daychar = "18";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "H")
        {
            if (as_daychar2 == "A")
            {
                ls_daychar = "15";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "I")
        {
            if (as_daychar2 == "I")
            {
                ls_daychar = "10";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "J")
        {
            if (as_daychar2 == "M")
            {
                ls_daychar = "24";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "K")
        {
            if (as_daychar2 == "R")
            {
                ls_daychar = "19";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "L")
        {
            if (as_daychar2 == "E")
            {
                ls_daychar = "29";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "M")
        {
            if (as_daychar2 == "B")
            {
                ls_daychar = "05";
            }
            else if (as_daychar2 == "X")
            {
                ls_daychar = "28";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "N")
        {
            if (as_daychar2 == "J")
            {
                ls_daychar = "31";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "O")
        {
            if (as_daychar2 == "H")
            {
                ls_daychar = "25";
            }
            else if (as_daychar2 == "C")
            {
                ls_daychar = "30";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "P")
        {
            if (as_daychar2 == "H")
            {
                ls_daychar = "03";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "Q")
        {
            if (as_daychar2 == "T")
            {
                ls_daychar = "21";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "R")
        {
            if (as_daychar2 == "W")
            {
                ls_daychar = "01";
            }
            else if (as_daychar2 == "J")
            {
                ls_daychar = "17";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "S")
        {
            if (as_daychar2 == "Y")
            {
                ls_daychar = "14";
            }
            else if (as_daychar2 == "P")
            {
                ls_daychar = "27";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "T")
        {
            if (as_daychar2 == "F")
            {
                ls_daychar = "07";
            }
            else if (as_daychar2 == "O")
            {
                ls_daychar = "23";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "U")
        {
            if (as_daychar2 == "Q")
            {
                ls_daychar = "22";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "V")
        {
            if (as_daychar2 == "Z")
            {
                ls_daychar = "06";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "W")
        {
            if (as_daychar2 == "Y")
            {
                ls_daychar = "13";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "X")
        {
            if (as_daychar2 == "U")
            {
                ls_daychar = "04";
            }
            else if (as_daychar2 == "Y")
            {
                ls_daychar = "11";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "Y")
        {
            if (as_daychar2 == "L")
            {
                ls_daychar = "12";
            }
            else if (as_daychar2 == "T")
            {
                ls_daychar = "26";
            }
            else
            {
                return -1;
            }
        }
        else if (as_daychar1 == "Z")
        {
            if (as_daychar2 == "O")
            {
                ls_daychar = "16";
            }
            else
            {
                return -1;
            }
        }
        else
        {
            // A first day letter with no branch, such as "E" or "F", rejects the whole input
            // before the month or year is looked at.
            return -1;
        }

        // Month pairs follow the same scheme with twelve pairs, one for each month 01 to 12; for
        // example "A" then "T" gives "01" and "V" then "J" gives "12". The month is checked on its
        // own, with no check against the day already chosen.
        if (as_monthchar1 == "A")
        {
            if (as_monthchar2 == "T")
            {
                ls_monthchar = "01";
            }
            else
            {
                return -1;
            }
        }
        else if (as_monthchar1 == "B")
        {
            if (as_monthchar2 == "X")
            {
                ls_monthchar = "07";
            }
            else
            {
                return -1;
            }
        }
        else if (as_monthchar1 == "D")
        {
            if (as_monthchar2 == "O")
            {
                ls_monthchar = "08";
            }
            else
            {
                return -1;
            }
        }
        else if (as_monthchar1 == "E")
        {
            if (as_monthchar2 == "R")
            {
                ls_monthchar = "04";
            }
            else
            {
                return -1;
            }
        }
        else if (as_monthchar1 == "H")
        {
            if (as_monthchar2 == "F")
            {
                ls_monthchar = "11";
            }
            else
            {
                return -1;
            }
        }
        else if (as_monthchar1 == "I")
        {
            if (as_monthchar2 == "D")
            {
                ls_monthchar = "10";
            }
            else
            {
                return -1;
            }
        }
        else if (as_monthchar1 == "L")
        {
            if (as_monthchar2 == "C")
            {
                ls_monthchar = "05";
            }
            else
            {
                return -1;
            }
        }
        else if (as_monthchar1 == "O")
        {
            if (as_monthchar2 == "M")
            {
                ls_monthchar = "06";
            }
            else
            {
                return -1;
            }
        }
        else if (as_monthchar1 == "S")
        {
            if (as_monthchar2 == "K")
            {
                ls_monthchar = "02";
            }
            else
            {
                return -1;
            }
        }
        else if (as_monthchar1 == "V")
        {
            if (as_monthchar2 == "J")
            {
                ls_monthchar = "12";
            }
            else
            {
                return -1;
            }
        }
        else if (as_monthchar1 == "W")
        {
            if (as_monthchar2 == "G")
            {
                ls_monthchar = "09";
            }
            else
            {
                return -1;
            }
        }
        else if (as_monthchar1 == "X")
        {
            if (as_monthchar2 == "H")
            {
                ls_monthchar = "03";
            }
            else
            {
                return -1;
            }
        }
        else
        {
            return -1;
        }

        // The three year characters are joined in order and converted as one string; nothing here
        // checks the resulting range.
        ll_yearchar = in_baseconvert.of_convertalphatonumber(as_yearchar1 + as_yearchar2 + as_yearchar3);

        // Day and month are already two-digit strings, but the year is printed without padding, so
        // pairs "A","M" and "A","T" with a converted year Y give "Y-01-20".
        as_datevalue = PBSystemFunctions.String(ll_yearchar) + "-" + ls_monthchar + "-" + ls_daychar;

        return 0;
    }
    /// <summary>
    /// Returns the 16-byte digest of as_text as 32 lowercase hex characters, or a message naming
    /// the failed step followed by the Windows error code. Callers get a string in both cases, so
    /// an error is recognisable only by its text.
    /// </summary>
    [PBFunction(nameof(of_hashwithwinapi), new string[] { "string" }, PBModifier.Public, PBFunctionType.Transaction)]
    public virtual PBString of_hashwithwinapi(PBString as_text)
    {
        // These values match the CryptoAPI constants PROV_RSA_FULL, CRYPT_VERIFYCONTEXT, CALG_MD5
        // and HP_HASHVAL; the verify-context flag means no stored key container is needed just to
        // hash.
        PBULong li_prov_rsa_full = (PBULong)1;
        PBULong li_crypt_verifycontext = new PBULong(4026531840u);
        PBULong li_calg_md5 = (PBULong)32771;
        PBULong li_hash_val = (PBULong)2;
        // An MD5 digest is always 16 bytes, which sizes lblob_Digest and bounds the hex loop
        // below.
        PBULong li_hash_size = (PBULong)16;
        PBULong hProv = PBULong.DefaultValue, hHash = PBULong.DefaultValue, ll_lasterror = PBULong.DefaultValue;
        PBString digbuf = PBString.DefaultValue, ls_null = PBString.DefaultValue;
        PBULong ll_Digest = (PBULong)0;
        // The table is re-bounded from 1..16 to 0..15 so that a nibble value 0 to 15 can index it
        // directly.
        PBBoundedCharArray hex_table = (PBBoundedCharArray)new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] { 1, 16 }, false), new PBString[] { new PBString("0"), new PBString("1"), new PBString("2"), new PBString("3"), new PBString("4"), new PBString("5"), new PBString("6"), new PBString("7"), new PBString("8"), new PBString("9"), new PBString("a"), new PBString("b"), new PBString("c"), new PBString("d"), new PBString("e"), new PBString("f") }).ToBounded(typeof(PBChar), new PBArray.ArrayBounds(new int[] { 0, 15 }, false));
        PBInt ll_byte_cnt = PBInt.DefaultValue;
        PBInt ll_hex_val_1 = PBInt.DefaultValue;
        PBInt ll_hex_val_2 = PBInt.DefaultValue;
        PBBlob lblob_Digest = new PBBlob(16);
        PBBlob lblob_char = new PBBlob(1);
        PBBlob lblob_text = PBBlob.DefaultValue;
        PBULong ll_DataLen = PBULong.DefaultValue;
        PBByte lbyte_char = PBByte.DefaultValue;
        // Null container and provider names are passed so the default provider for the RSA full
        // type is used.
        ls_null.SetNull();
        // No handle exists yet on this path, so nothing is released before returning the error.
        if (!cryptacquirecontexta(ref hProv, ref ls_null, ref ls_null, li_prov_rsa_full, li_crypt_verifycontext))
        {
            ll_lasterror = getlasterror();

            return "acquire context failed " + PBSystemFunctions.String(ll_lasterror);
        }

        // The provider context must be released here because hash creation failed after it was
        // acquired.
        if (!cryptcreatehash(hProv, (PBUInt)li_calg_md5, (PBULong)0, (PBULong)0, ref hHash))
        {
            ll_lasterror = getlasterror();
            cryptreleasecontext(hProv, (PBULong)0);

            return "create hash failed " + PBSystemFunctions.String(ll_lasterror);
        }

        // The text is hashed as ANSI bytes, so the same string hashed as UTF-16 would give a
        // different digest; ll_DataLen is the byte count of that blob.
        lblob_text.AssignFrom(PBSystemFunctions.Blob(as_text, new PBEncodingValue(PBEncoding.EncodingANSI)));
        ll_DataLen = (PBULong)PBSystemFunctions.Len(lblob_text.ToPBBlob(-1));
        // Both the hash and the context are released on failure, hash first, since the hash was
        // created from the context.
        if (!crypthashdata(hHash, ref lblob_text, ll_DataLen, (PBULong)0))
        {
            ll_lasterror = getlasterror();
            cryptdestroyhash(hHash);
            cryptreleasecontext(hProv, (PBULong)0);

            return "hashdata failed " + PBSystemFunctions.String(ll_lasterror);
        }

        // ll_Digest is in/out: it tells the API the buffer size and receives the number of bytes
        // written.
        ll_Digest = li_hash_size;
        if (cryptgethashparam(hHash, li_hash_val, ref lblob_Digest, ref ll_Digest, (PBULong)0))
        {
            // Blob positions in PowerBuilder start at 1, so bytes 1 to 16 cover the whole digest.
            for (ll_byte_cnt = (PBInt)1; ll_byte_cnt <= (PBInt)16; ll_byte_cnt = (ll_byte_cnt + (PBInt)(short)1))
            {
                lblob_char.AssignFrom(PBSystemFunctions.BlobMid(lblob_Digest.ToPBBlob(-1), (PBULong)ll_byte_cnt, (PBULong)1));
                PBSystemFunctions.GetByte(lblob_Digest.ToPBBlob(-1), (PBULong)ll_byte_cnt, ref lbyte_char);
                // Each byte becomes two hex digits: the low nibble is byte mod 16 and the high
                // nibble is the byte divided by 16, truncated. For 171, 171/16 truncates to 10
                // giving "a", and 171 mod 16 is 11 giving "b", so "ab" is appended, high nibble
                // first.
                ll_hex_val_2 = (PBInt)PBSystemFunctions.Mod((PBDouble)lbyte_char, (PBDouble)16);
                ll_hex_val_1 = (PBInt)PBSystemFunctions.Truncate((PBDecimal)((PBDouble)lbyte_char / (PBDouble)16), new PBInt(0));
                digbuf += (PBString)(PBChar)hex_table[(PBLong)ll_hex_val_1] + (PBString)(PBChar)hex_table[(PBLong)ll_hex_val_2];
            }
        }
        else
        {
            ll_lasterror = getlasterror();
            return "gethashparam failed " + PBSystemFunctions.String(ll_lasterror);
        }

        // Handles are released only after the digest has been read out.
        cryptdestroyhash(hHash);
        cryptreleasecontext(hProv, (PBULong)0);
        return digbuf;
    }
    /// <summary>
    /// Hashes the current request datetime stored for this customer in the licenserenewal table,
    /// read through the system connection and formatted by of_formatdatetimeasstring.
    /// </summary>
    [PBFunction(nameof(of_gethashedcurrentrequest), new string[] {  }, PBModifier.Protected, PBFunctionType.Transaction)]
    public virtual PBString of_gethashedcurrentrequest()
    {
        c__n_tr lnv_sqlca = null;
        PBLong ll_customerid = PBLong.DefaultValue;
        PBDateTime ldt_currentrequest = PBDateTime.DefaultValue;
        PBString ls_returnvalue = PBString.DefaultValue;
        lnv_sqlca = getappobj().getconnectionmanager().getsystemconnection();
        // The customer id is bound into the WHERE clause, so the select reads that customer's row.
        ll_customerid = of_getcustomerid();
        // The select runs again for as long as f_validateconnection returns false for the system
        // connection, so a failed check leads to another attempt rather than an early return.
        do
        {
            // The output array is rebuilt on each pass; the select writes into element 0, which is
            // then copied back to the local datetime.
            IPBValue[] lv_output = new IPBValue[] { ldt_currentrequest };
            PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select \"licenserenewal\".\"currentrequest\"  from \"dba\".\"licenserenewal\" WHERE    \"licenserenewal\".\"customerid\" = ", " " }, new IPBValue[] { ll_customerid }), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), new IPBValue[] { ll_customerid }, lv_output, new PBDataType[] { (PBDataType)4 }, lnv_sqlca);
            ldt_currentrequest = (PBDateTime)lv_output[0];
        } while (!c__f_validateconnection.f_validateconnection(lnv_sqlca));

        // The datetime is hashed as formatted text, so any change to of_formatdatetimeasstring
        // changes every hash this method returns.
        ls_returnvalue = of_formatdatetimeasstring(ldt_currentrequest);
        return of_hashwithwinapi("<REQUEST_SALT_PREFIX>" + ls_returnvalue + "<REQUEST_SALT_SUFFIX>");
    }
    /// <summary>
    /// Hashes the database host name from of_getdbhostname, wrapped in its own prefix and suffix so
    /// it cannot give the same digest as the other hashed values.
    /// </summary>
    [PBFunction(nameof(of_gethasheddbhostname), new string[] {  }, PBModifier.Protected, PBFunctionType.Transaction)]
    public virtual PBString of_gethasheddbhostname()
    {
        return this.of_hashwithwinapi("<DBHOST_SALT_PREFIX>" + this.of_getdbhostname() + "<DBHOST_SALT_SUFFIX>");
    }
    /// <summary>
    /// Hashes the disk serial number from in_sysinfo, using a prefix and suffix distinct from the
    /// other hashed values.
    /// </summary>
    [PBFunction(nameof(of_gethasheddiskserialno), new string[] {  }, PBModifier.Public, PBFunctionType.Transaction)]
    public virtual PBString of_gethasheddiskserialno()
    {
        return this.of_hashwithwinapi("<DISK_SALT_PREFIX>" + this.in_sysinfo.of_getdiskserialno() + "<DISK_SALT_SUFFIX>");
    }
    /// <summary>
    /// Hashes the first-login datetime of the DBA user, read through the system connection with the
    /// same validate-and-retry loop as the request hash.
    /// </summary>
    [PBFunction(nameof(of_gethashedlogindetails), new string[] {  }, PBModifier.Public, PBFunctionType.Transaction)]
    public virtual PBString of_gethashedlogindetails()
    {
        c__n_tr lnv_sqlca = null;
        PBDateTime ldt_firstlogin = PBDateTime.DefaultValue;
        PBString ls_returnvalue = PBString.DefaultValue;
        lnv_sqlca = getappobj().getconnectionmanager().getsystemconnection();
        do
        {
            IPBValue[] lv_output = new IPBValue[] { ldt_firstlogin };
            // The user code is fixed in the SQL text, so there are no bound inputs and the input
            // array is null.
            PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select \"user\".\"firstlogin\"  from \"dba\".\"user\" WHERE    \"user\".\"usercode\" ='DBA' " }, null), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), null, lv_output, new PBDataType[] { (PBDataType)4 }, lnv_sqlca);
            ldt_firstlogin = (PBDateTime)lv_output[0];
        } while (!c__f_validateconnection.f_validateconnection(lnv_sqlca));

        // The formatted datetime is salted and hashed in the same way as the request time, but
        // with the login prefix and suffix.
        ls_returnvalue = of_formatdatetimeasstring(ldt_firstlogin);
        return of_hashwithwinapi("<LOGIN_SALT_PREFIX>" + ls_returnvalue + "<LOGIN_SALT_SUFFIX>");
    }
}
