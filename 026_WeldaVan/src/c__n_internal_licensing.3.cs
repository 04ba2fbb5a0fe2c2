/*
 * Decodes a licence key string into its separate settings: the normal and temporary expiry dates,
 * the licensed modules, the user counts for four user types, and two verification switches. Each
 * method reads characters from fixed 1-based positions of the key with Mid, then hands them to a
 * helper: of_getexpirydatefromchars for dates, in_baseconvert for numbers and module bits, and
 * of_convertbinarydigittoboolean for flags. The methods share no state, so they can be called in
 * any order, except that of_retrievelicensedmodulesfromkey sets the instance ib_moduleavailable_*
 * fields.
 */
using Sybase.PowerBuilder;


[PBGroup("n_internal_licensing", PBGroupType.pbdynamiclibrary, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_internal_licensing : c__n_internalobject
{
    #region Methods

    [PBFunction("of_retrieveexpirydatefromkey", new string[] {"string", "ref date", "ref string", "ref string", "ref string", "ref string", "ref string", "ref string", "ref string"}, PBModifier.unknown, PBFunctionType.function)]
    public virtual PBLong of_retrieveexpirydatefromkey(PBString as_key, ref PBDate ad_expirydate, ref PBString as_day1, ref PBString as_day2, ref PBString as_month1, ref PBString as_month2, ref PBString as_year1, ref PBString as_year2, ref PBString as_year3)
    {
        PBString ls_expirydate = PBString.DefaultValue;
        PBLong li_return = PBLong.DefaultValue;
        // The seven date characters come from scattered positions and are not in key order; the
        // raw characters are also returned through the ref parameters, so callers see them even
        // when decoding fails.
        as_day1 = PBSystemFunctions.Mid(as_key, 55, 1);
        as_day2 = PBSystemFunctions.Mid(as_key, 23, 1);
        as_month1 = PBSystemFunctions.Mid(as_key, 61, 1);
        as_month2 = PBSystemFunctions.Mid(as_key, 41, 1);
        as_year1 = PBSystemFunctions.Mid(as_key, 51, 1);
        as_year2 = PBSystemFunctions.Mid(as_key, 13, 1);
        as_year3 = PBSystemFunctions.Mid(as_key, 57, 1);
        li_return = of_getexpirydatefromchars(as_day1, as_day2, as_month1, as_month2, as_year1, as_year2, as_year3, ref ls_expirydate);
        // On failure ad_expirydate keeps whatever value the caller passed in, so callers must
        // check the return value before using it.
        if (li_return == -1)
        {
            return -1;
        }
        // The date is only parsed here, after the helper has accepted the characters and filled in
        // ls_expirydate.
        ad_expirydate = PBSystemFunctions.Date(ls_expirydate);
        return 0;
    }

    [PBFunction("of_retrievelicensedmodulesfromkey", new string[] {"string", "ref string"}, PBModifier.unknown, PBFunctionType.function)]
    public virtual PBLong of_retrievelicensedmodulesfromkey(PBString as_key, ref PBString as_modules)
    {
        PBString ls_firstpart = PBString.DefaultValue;
        PBString ls_secondpart = PBString.DefaultValue;
        PBString ls_firstpartbinary = PBString.DefaultValue;
        PBString ls_secondpartbinary = PBString.DefaultValue;
        PBString ls_modulebinary = PBString.DefaultValue;
        // Twelve characters are gathered from scattered positions into one string, which is also
        // returned to the caller through as_modules.
        as_modules = PBSystemFunctions.Mid(as_key, 46, 1) + PBSystemFunctions.Mid(as_key, 60, 1) + PBSystemFunctions.Mid(as_key, 10, 1) + PBSystemFunctions.Mid(as_key, 37, 1) + PBSystemFunctions.Mid(as_key, 19, 1) + PBSystemFunctions.Mid(as_key, 64, 1) + PBSystemFunctions.Mid(as_key, 66, 1) + PBSystemFunctions.Mid(as_key, 7, 1) + PBSystemFunctions.Mid(as_key, 28, 1) + PBSystemFunctions.Mid(as_key, 48, 1) + PBSystemFunctions.Mid(as_key, 76, 1) + PBSystemFunctions.Mid(as_key, 15, 1);
        ls_firstpart = PBSystemFunctions.Left(as_modules, 6);
        // as_modules holds at most 12 characters, so this Mid yields only characters 7 to 12, the
        // second six-character half.
        ls_secondpart = PBSystemFunctions.Mid(as_modules, 7, 12);
        ls_firstpartbinary = this.in_baseconvert.of_convertalphatobinary(ls_firstpart);
        ls_secondpartbinary = this.in_baseconvert.of_convertalphatobinary(ls_secondpart);
        // The two binary strings are interleaved into one bit string: positions 1-6 are bits 1-6
        // of the first half and 7-12 are bits 1-6 of the second, 13-17 and 18-22 are bits 24-28 of
        // each half, 23-39 are bits 7-23 of the first half, and 40-56 are bits 7-23 of the second.
        // The positions assume each binary string has at least 28 characters; a shorter one makes
        // Mid return less and shifts every later position.
        ls_modulebinary = PBSystemFunctions.Left(ls_firstpartbinary, 6) + PBSystemFunctions.Left(ls_secondpartbinary, 6) + PBSystemFunctions.Mid(ls_firstpartbinary, 24, 5) + PBSystemFunctions.Mid(ls_secondpartbinary, 24, 5) + PBSystemFunctions.Mid(ls_firstpartbinary, 7, 17) + PBSystemFunctions.Mid(ls_secondpartbinary, 7, 17);
        // Flags 1 to 22 map one-to-one onto the first 22 positions of the interleaved bit string.
        this.ib_moduleavailable_b2bcontact = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 1, 1));
        this.ib_moduleavailable_b2ccontact = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 2, 1));
        this.ib_moduleavailable_telephony = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 3, 1));
        this.ib_moduleavailable_documentmanager = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 4, 1));
        this.ib_moduleavailable_campaignmanager = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 5, 1));
        this.ib_moduleavailable_salesledgerintegration = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 6, 1));
        this.ib_moduleavailable_saleshistory = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 7, 1));
        this.ib_moduleavailable_purchaseledgerintegration = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 8, 1));
        this.ib_moduleavailable_purchasehistory = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 9, 1));
        this.ib_moduleavailable_productsandpricing = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 10, 1));
        this.ib_moduleavailable_salesleadtracker = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 11, 1));
        this.ib_moduleavailable_quotationengine = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 12, 1));
        this.ib_moduleavailable_salesorderprocessing = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 13, 1));
        this.ib_moduleavailable_problemtracker = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 14, 1));
        this.ib_moduleavailable_infobasesearching = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 15, 1));
        this.ib_moduleavailable_problemanalysismatrix = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 16, 1));
        this.ib_moduleavailable_servicecontracts = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 17, 1));
        this.ib_moduleavailable_advancedrelationships = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 18, 1));
        this.ib_moduleavailable_screencustomiser = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 19, 1));
        this.ib_moduleavailable_rtdt = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 20, 1));
        this.ib_moduleavailable_xmlapi = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 21, 1));
        this.ib_moduleavailable_reportwriter = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 22, 1));
        // Position 39 is the last of the first half's bits 7-23, that is, bit 23 of the first
        // half's binary.
        this.ib_moduleavailable_inventory = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 39, 1));
        // Position 41 is the second of the second half's bits 7-23, that is, bit 8 of the second
        // half's binary.
        this.ib_moduleavailable_eventsandtrainingmanager = this.of_convertbinarydigittoboolean(PBSystemFunctions.Mid(ls_modulebinary, 41, 1));
        // This flag does not depend on the key and is always enabled.
        this.ib_moduleavailable_generalcontactmanagement = true;
        // The method always reports success; it does not check the key's length or content.
        return 0;
    }

    [PBFunction("of_retrievenumecrmusersfromkey", new string[] {"string", "ref long", "ref string"}, PBModifier.unknown, PBFunctionType.function)]
    public virtual PBLong of_retrievenumecrmusersfromkey(PBString as_key, ref PBLong al_numecrmusers, ref PBString as_numecrmusers)
    {
        // Four characters form the encoded user count, which is returned as is and also converted
        // to a number.
        as_numecrmusers = PBSystemFunctions.Mid(as_key, 5, 1) + PBSystemFunctions.Mid(as_key, 69, 1) + PBSystemFunctions.Mid(as_key, 53, 1) + PBSystemFunctions.Mid(as_key, 31, 1);
        // The result is not checked here, so a short or malformed key passes whatever the
        // converter returns straight through to the caller.
        al_numecrmusers = this.in_baseconvert.of_convertalphatonumber(as_numecrmusers);
        return 0;
    }

    [PBFunction("of_retrievenummobileusersfromkey", new string[] {"string", "ref long", "ref string"}, PBModifier.unknown, PBFunctionType.function)]
    public virtual PBLong of_retrievenummobileusersfromkey(PBString as_key, ref PBLong al_nummobileusers, ref PBString as_nummobileusers)
    {
        // The mobile user count is encoded in two characters, positions 73 and 14, taken in that
        // order.
        as_nummobileusers = PBSystemFunctions.Mid(as_key, 73, 1) + PBSystemFunctions.Mid(as_key, 14, 1);
        al_nummobileusers = this.in_baseconvert.of_convertalphatonumber(as_nummobileusers);
        return 0;
    }

    [PBFunction("of_retrievenumnetworkusersfromkey", new string[] {"string", "ref long", "ref string"}, PBModifier.unknown, PBFunctionType.function)]
    public virtual PBLong of_retrievenumnetworkusersfromkey(PBString as_key, ref PBLong al_numnetworkusers, ref PBString as_numnetworkusers)
    {
        // The network user count is encoded in two characters, positions 3 and 47.
        as_numnetworkusers = PBSystemFunctions.Mid(as_key, 3, 1) + PBSystemFunctions.Mid(as_key, 47, 1);
        al_numnetworkusers = this.in_baseconvert.of_convertalphatonumber(as_numnetworkusers);
        return 0;
    }

    [PBFunction("of_retrievenumpocketusersfromkey", new string[] {"string", "ref long", "ref string"}, PBModifier.unknown, PBFunctionType.function)]
    public virtual PBLong of_retrievenumpocketusersfromkey(PBString as_key, ref PBLong al_numpocketusers, ref PBString as_numpocketusers)
    {
        // The pocket user count is encoded in two characters, positions 34 and 40.
        as_numpocketusers = PBSystemFunctions.Mid(as_key, 34, 1) + PBSystemFunctions.Mid(as_key, 40, 1);
        al_numpocketusers = this.in_baseconvert.of_convertalphatonumber(as_numpocketusers);
        return 0;
    }

    [PBFunction("of_retrievetempexpirydatefromkey", new string[] {"string", "ref date", "ref string", "ref string", "ref string", "ref string", "ref string", "ref string", "ref string"}, PBModifier.unknown, PBFunctionType.function)]
    public virtual PBLong of_retrievetempexpirydatefromkey(PBString as_key, ref PBDate ad_expirydate, ref PBString as_day1, ref PBString as_day2, ref PBString as_month1, ref PBString as_month2, ref PBString as_year1, ref PBString as_year2, ref PBString as_year3)
    {
        PBString ls_expirydate = PBString.DefaultValue;
        PBLong li_return = PBLong.DefaultValue;
        // This works the same way as of_retrieveexpirydatefromkey but reads a different set of
        // seven key positions.
        as_day1 = PBSystemFunctions.Mid(as_key, 8, 1);
        as_day2 = PBSystemFunctions.Mid(as_key, 63, 1);
        as_month1 = PBSystemFunctions.Mid(as_key, 54, 1);
        as_month2 = PBSystemFunctions.Mid(as_key, 2, 1);
        as_year1 = PBSystemFunctions.Mid(as_key, 38, 1);
        as_year2 = PBSystemFunctions.Mid(as_key, 72, 1);
        as_year3 = PBSystemFunctions.Mid(as_key, 33, 1);
        li_return = of_getexpirydatefromchars(as_day1, as_day2, as_month1, as_month2, as_year1, as_year2, as_year3, ref ls_expirydate);
        if (li_return == -1)
        {
            return -1;
        }
        ad_expirydate = PBSystemFunctions.Date(ls_expirydate);
        return 0;
    }

    [PBFunction("of_retrieveusedrivecverificationfromkey", new string[] {"string", "ref boolean", "ref string"}, PBModifier.unknown, PBFunctionType.function)]
    public virtual PBLong of_retrieveusedrivecverificationfromkey(PBString as_key, ref PBBoolean ab_usedrivecverification, ref PBString as_usedrivecverification)
    {
        // Only the single character at position 44 is read; if the key is shorter than 44
        // characters, Mid gives an empty string and the method falls through to the error branch.
        as_usedrivecverification = PBSystemFunctions.Mid(as_key, 44, 1);
        // Exactly two characters are valid here: one means enabled and the other means disabled.
        if (as_usedrivecverification == "W")
        {
            ab_usedrivecverification = true;
        }
        else if (as_usedrivecverification == "E")
        {
            ab_usedrivecverification = false;
        }
        else
        {
            // Any other character returns -1 and leaves the boolean out parameter unchanged,
            // although the raw character has already been written out.
            return -1;
        }
        return 0;
    }

    [PBFunction("of_retrieveusenetworkverificationfromkey", new string[] {"string", "ref boolean", "ref string"}, PBModifier.unknown, PBFunctionType.function)]
    public virtual PBLong of_retrieveusenetworkverificationfromkey(PBString as_key, ref PBBoolean ab_usenetworkverification, ref PBString as_usenetworkverification)
    {
        // The flag character sits at position 25; it is read in the same way as the drive flag but
        // uses its own pair of valid characters.
        as_usenetworkverification = PBSystemFunctions.Mid(as_key, 25, 1);
        if (as_usenetworkverification == "D")
        {
            ab_usenetworkverification = true;
        }
        else if (as_usenetworkverification == "G")
        {
            ab_usenetworkverification = false;
        }
        else
        {
            // Any character other than the two recognised ones returns -1, and
            // ab_usenetworkverification keeps the caller's value.
            return -1;
        }
        return 0;
    }
    #endregion
}
