/*
 * Wraps one quote header row held in ids_data and builds the quote's operations around it:
 * loading, key assignment, totals, line numbering, currency formatting, saving with side tables,
 * promotions, validation and tax. Related records (active line list, contact, division, sales
 * ledger and a currency helper) are created lazily through the application's object factory and
 * cached in protected fields, and each getter reloads its cache when the header's key no longer
 * matches. Most methods read and write header row 1 only, and several require exactly one row.
 * Amounts are stored as whole numbers in minor units: home amounts scaled by 100, foreign amounts
 * by 10 to the power of quotehdr_fdecimals. Promotion handling runs calculatetotals and save
 * repeatedly, so each promotion list is retrieved against freshly saved totals.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.WinWebDataWindowCommon;

/// <summary>
/// Inherits ids_data, io_transactionobject, is_maintablename and getappobj from
/// c__n_internaldataobj_detail; the constructor below binds ids_data to the quote header data
/// object and names the main table.
/// </summary>
[PBGroup("n_intdata_quote", PBGroupType.User, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_quote : c__n_internaldataobj_detail
{
    /// <summary>
    /// Home-currency code last looked up by getitemcurrency for the opco held in the next field.
    /// Both fields start empty, so the first call with a non-empty opco always queries fcurrency.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "is_current_homecurrequivalent", null, "n_intdata_quote", "", typeof(PBString), PBModifier.Protected, "= ''")]
    protected PBString is_current_homecurrequivalent = new PBString("");

    /// <summary>
    /// Opco for which the cached home-currency code was fetched; it is compared with
    /// quotehdr_opco_code on every getitemcurrency call, and an empty opco matches the initial
    /// value, so no lookup runs for it.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "is_current_homecurrequivalent_opco", null, "n_intdata_quote", "", typeof(PBString), PBModifier.Protected, "= ''")]
    protected PBString is_current_homecurrequivalent_opco = new PBString("");

    /// <summary>
    /// Line list for the current quote, created on first use by getquotelinelistobject; getlineno
    /// and validate also store the refreshed list here, so anything holding this reference sees the
    /// latest retrieve.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "in_quotelinelist", null, "n_intdata_quote", null, null, PBModifier.Protected, "")]
    protected c__n_comlist_quoteline in_quotelinelist;

    /// <summary>
    /// Currency helper handed out by getcurrencyobject and used by both calculatetotals and
    /// getitemcurrency; because the one instance is shared, each user sets decimals and conversion
    /// rate before loading a value.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "io_currencyvalue", null, "n_intdata_quote", null, null, PBModifier.Protected, "")]
    protected c__n_com_currencyvalue io_currencyvalue;

    /// <summary>
    /// Cached division, reloaded by getdivisionobject whenever its divno differs from the one the
    /// header points to.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "in_division", null, "n_intdata_quote", null, null, PBModifier.Protected, "")]
    protected c__n_comdata_division in_division;

    /// <summary>
    /// Cached contact, reloaded by getcontactobject whenever its contno differs from
    /// quotehdr_contno.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "in_contact", null, "n_intdata_quote", null, null, PBModifier.Protected, "")]
    protected c__n_comdata_contact in_contact;

    /// <summary>
    /// Cached sales ledger, reloaded by getsledgerobject when its id or opco no longer matches the
    /// division.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "in_sledger", null, "n_intdata_quote", null, null, PBModifier.Protected, "")]
    protected c__n_comdata_sledger in_sledger;

    /// <summary>
    /// Retrieves the header through of_saferetrieve with a one-element string array holding the
    /// quote id (1042 is passed as "1042") and returns that call's result code unchanged, so
    /// callers see whatever count or failure code of_saferetrieve reports.
    /// </summary>
    [PBFunction("load", new string[] { "long" }, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBLong load(PBLong quoteid)
    {
        return (PBLong)of_saferetrieve_1_1875022546_1583897533(ids_data, (PBUnboundedAnyArray)(object)new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] { 1, 1 }, false), new PBString[] { PBSystemFunctions.String(quoteid) }).ToUnbounded(typeof(PBAny)));
    }

    /// <summary>
    /// Assigns or clears the quote number on the header; returns 1 on success, 0 when ids_data has
    /// no current row, and -1 when a key was requested but none came back.
    /// </summary>
    [PBFunction("setprimarykey", new string[] { "boolean" }, PBModifier.Private, PBFunctionType.Event)]
    public override PBInt setprimarykey(PBBoolean state)
    {
        c__n_autoincrement pb_n_autoincrement = null;
        PBLong pbl_primarykey = PBLong.DefaultValue;
        PBLong pbl_currentrow = PBLong.DefaultValue;
        pbl_currentrow = ids_data.GetRow();
        // A data store with no current row (GetRow below 1) gets no key; 0 tells the caller
        // nothing was done, distinct from the -1 failure further down.
        if (PBBoolean.op_True(pbl_currentrow < new PBInt(1)))
        {
            return new PBInt(0);
        }
        if (PBBoolean.op_True(state))
        {
            // The next number comes from the application's auto-increment object for
            // is_maintablename ("quotehdr", set in the constructor), using the data store's own
            // transaction, which is passed by reference.
            pb_n_autoincrement = this.getappobj().getautoincrement();
            pbl_primarykey = pb_n_autoincrement.of_increment_2_1438818035<c__n_tr>(ref ids_data.itr_object, this.is_maintablename);
        }
        else
        {
            // With state false the key is deliberately set to null instead of being generated.
            pbl_primarykey.SetNull();
        }
        ((PBExtObject)ids_data.Object)[new PBString("quotehdr_quoteno"), new PBUInt((ushort)1), new PBUnboundedLongArray(new PBLong[] { new PBInt(1) })] = pbl_primarykey;
        // Only a requested key that came back null counts as failure; clearing the key on purpose
        // still returns 1.
        if (PBBoolean.op_True(PBSystemFunctions.IsNull(pbl_primarykey) & state))
        {
            return new PBInt(-1);
        }
        return new PBInt(1);
    }

    /// <summary>
    /// Recomputes the header's stored totals from the quote's active lines and writes them back as
    /// whole minor units. Returns 1, or -1 when the conditions checked first are not met, in which
    /// case nothing is written.
    /// </summary>
    [PBFunction("calculatetotals", new string[] { "long" }, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBInt calculatetotals(PBLong row)
    {
        PBDecimal pbdec_value = new PBDecimal(new decimal(0));
        PBString pbstr_foreigncurrency = PBString.DefaultValue;
        PBLongLong pblngl_value = PBLongLong.DefaultValue;
        PBLongLong pblngl_fvalue = PBLongLong.DefaultValue;
        PBLongLong pblngl_margin = PBLongLong.DefaultValue;
        PBLongLong pblngl_costvalue = PBLongLong.DefaultValue;
        PBLongLong pblngl_fdecimals = PBLongLong.DefaultValue;
        PBLongLong pblngl_tax = PBLongLong.DefaultValue;
        PBLongLong pblngl_ftax = PBLongLong.DefaultValue;
        PBLongLong pblngl_frate = PBLongLong.DefaultValue;
        PBLongLong pblngl_fmult = PBLongLong.DefaultValue;
        PBLongLong pblngl_grossvalue = PBLongLong.DefaultValue;
        PBLongLong pblngl_fgrossvalue = PBLongLong.DefaultValue;
        PBLongLong pblngl_overalldiscount = PBLongLong.DefaultValue;
        PBLongLong pblngl_foveralldiscount = PBLongLong.DefaultValue;
        PBLong pbl_settlementvalue1 = PBLong.DefaultValue;
        PBLong pbl_settlementvalue2 = PBLong.DefaultValue;
        PBLong pbl_settlementfvalue1 = PBLong.DefaultValue;
        PBLong pbl_settlementfvalue2 = PBLong.DefaultValue;
        c__n_comlist_quoteline li_quotelinelist = null;
        c__n_com_currencyvalue lo_currencyvalue = null;
        // Totals are kept only for a single-row header and only row 1 may be recalculated; any
        // other row argument or header row count gives -1.
        if (PBBoolean.op_True(row != new PBInt(1)))
        {
            return new PBInt(-1);
        }
        if (PBBoolean.op_True(this.rowcount() != new PBInt(1)))
        {
            return new PBInt(-1);
        }
        // getquotelinelistobject points the list at this quote's active lines; the header's
        // currency code, decimals, rate and multiplier are read next because the foreign amounts
        // and the tax conversion below depend on them.
        li_quotelinelist = this.getquotelinelistobject();
        pbstr_foreigncurrency = this.getitem(new PBInt(1), new PBString("quotehdr_fcurr"));
        pblngl_fdecimals = (PBLongLong)this.getitemnumber(new PBInt(1), new PBString("quotehdr_fdecimals"));
        pblngl_frate = (PBLongLong)this.getitemnumber(new PBInt(1), new PBString("quotehdr_frate"));
        pblngl_fmult = (PBLongLong)this.getitemnumber(new PBInt(1), new PBString("quotehdr_fmult"));
        li_quotelinelist.retrieve();
        // An empty line list zeroes every total, so a quote whose lines are all gone is written
        // back with zero figures rather than keeping earlier ones.
        if (PBBoolean.op_True(li_quotelinelist.rowcount() < new PBInt(1)))
        {
            pblngl_value = (PBLongLong)new PBInt(0);
            pblngl_fvalue = (PBLongLong)new PBInt(0);
            pblngl_margin = (PBLongLong)new PBInt(0);
            pblngl_costvalue = (PBLongLong)new PBInt(0);
            pblngl_overalldiscount = (PBLongLong)new PBInt(0);
            pblngl_foveralldiscount = (PBLongLong)new PBInt(0);
            pbl_settlementvalue1 = (PBLong)new PBInt(0);
            pbl_settlementvalue2 = (PBLong)new PBInt(0);
            pbl_settlementfvalue1 = (PBLong)new PBInt(0);
            pbl_settlementfvalue2 = (PBLong)new PBInt(0);
        }
        else
        {
            // Each total is read as a decimal from row 1 of the list and turned into whole minor
            // units. Home amounts are multiplied by 100 and rounded to 0 places: 12.345 becomes
            // 1234.5, which rounds to 1235.
            pbdec_value.AssignFrom((PBDecimal)li_quotelinelist.getitemnumber(new PBInt(1), new PBString("calc_homecurr_value_as_decimal_total")));
            pblngl_value = (PBLongLong)PBSystemFunctions.Round((pbdec_value * new PBDecimal(new decimal(100))).ToPBDecimal(-1), new PBInt(0));
            pbdec_value.AssignFrom((PBDecimal)li_quotelinelist.getitemnumber(new PBInt(1), new PBString("calc_value_as_decimal_total")));
            // Foreign amounts use the quote's own precision: with quotehdr_fdecimals 3, a total of
            // 5.6789 times 10^3 is 5678.9, rounded to 5679.
            pblngl_fvalue = (PBLongLong)PBSystemFunctions.Round((pbdec_value * (PBDecimal)PBSystemFunctions.Pow((PBDouble)new PBDecimal(new decimal(10)), (PBDouble)pblngl_fdecimals)).ToPBDecimal(-1), new PBInt(0));
            pbdec_value.AssignFrom((PBDecimal)li_quotelinelist.getitemnumber(new PBInt(1), new PBString("calc_margin_as_decimal_total")));
            pblngl_margin = (PBLongLong)PBSystemFunctions.Round((pbdec_value * new PBDecimal(new decimal(100))).ToPBDecimal(-1), new PBInt(0));
            pbdec_value.AssignFrom((PBDecimal)li_quotelinelist.getitemnumber(new PBInt(1), new PBString("calc_taxvalue_total")));
            // The tax total is rounded but not scaled; further down it is taken as the foreign tax
            // when the quote has a currency, and as the home tax otherwise.
            pblngl_tax = (PBLongLong)PBSystemFunctions.Round(pbdec_value.ToPBDecimal(-1), new PBInt(0));
            pbdec_value.AssignFrom((PBDecimal)li_quotelinelist.getitemnumber(new PBInt(1), new PBString("calc_homecurr_overalldiscountvalue_as_decimal")));
            pblngl_overalldiscount = (PBLongLong)PBSystemFunctions.Round((pbdec_value * new PBDecimal(new decimal(100))).ToPBDecimal(-1), new PBInt(0));
            pbdec_value.AssignFrom((PBDecimal)li_quotelinelist.getitemnumber(new PBInt(1), new PBString("calc_overalldiscountvalue_as_decimal")));
            // The foreign overall discount and both foreign settlement totals are rounded to
            // quotehdr_fdecimals places after scaling, where the value totals round to 0 places.
            pblngl_foveralldiscount = (PBLongLong)PBSystemFunctions.Round((pbdec_value * (PBDecimal)PBSystemFunctions.Pow((PBDouble)new PBDecimal(new decimal(10)), (PBDouble)pblngl_fdecimals)).ToPBDecimal(-1), (PBInt)pblngl_fdecimals);
            pbdec_value.AssignFrom((PBDecimal)li_quotelinelist.getitemnumber(new PBInt(1), new PBString("calc_settlement1_homecurr_value_total")));
            pbl_settlementvalue1 = (PBLong)PBSystemFunctions.Round((pbdec_value * new PBDecimal(new decimal(100))).ToPBDecimal(-1), new PBInt(0));
            pbdec_value.AssignFrom((PBDecimal)li_quotelinelist.getitemnumber(new PBInt(1), new PBString("calc_settlement2_homecurr_value_total")));
            pbl_settlementvalue2 = (PBLong)PBSystemFunctions.Round((pbdec_value * new PBDecimal(new decimal(100))).ToPBDecimal(-1), new PBInt(0));
            pbdec_value.AssignFrom((PBDecimal)li_quotelinelist.getitemnumber(new PBInt(1), new PBString("calc_settlement1_value_total")));
            pbl_settlementfvalue1 = (PBLong)PBSystemFunctions.Round((pbdec_value * (PBDecimal)PBSystemFunctions.Pow((PBDouble)new PBDecimal(new decimal(10)), (PBDouble)pblngl_fdecimals)).ToPBDecimal(-1), (PBInt)pblngl_fdecimals);
            pbdec_value.AssignFrom((PBDecimal)li_quotelinelist.getitemnumber(new PBInt(1), new PBString("calc_settlement2_value_total")));
            pbl_settlementfvalue2 = (PBLong)PBSystemFunctions.Round((pbdec_value * (PBDecimal)PBSystemFunctions.Pow((PBDouble)new PBDecimal(new decimal(10)), (PBDouble)pblngl_fdecimals)).ToPBDecimal(-1), (PBInt)pblngl_fdecimals);
        }
        // Cost is derived rather than read: home value minus home margin, so 1234 and 300 give
        // 934.
        pblngl_costvalue = pblngl_value - pblngl_margin;
        this.setitemnumber(row, new PBString("Quotehdr_Value"), pblngl_value);
        this.setitemnumber(row, new PBString("Quotehdr_costValue"), pblngl_costvalue);
        // A currency code compares greater than the empty string only when non-empty, so home-only
        // quotes leave Quotehdr_fValue untouched here.
        if (PBBoolean.op_True(pbstr_foreigncurrency > new PBString("")))
        {
            this.setitemnumber(row, new PBString("Quotehdr_fValue"), pblngl_fvalue);
        }
        // Every recalculation stamps the amend date with today's date at midnight, whether or not
        // any total changed.
        this.setitemdatetime(new PBInt(1), new PBString("Quotehdr_ammenddate"), PBSystemFunctions.DateTime(PBSystemFunctions.Today()));
        if (PBBoolean.op_True(pbstr_foreigncurrency > new PBString("")))
        {
            // For a foreign quote the line tax total is the foreign tax and the home tax is
            // derived from it; a zero foreign tax gives zero home tax without using the currency
            // helper.
            pblngl_ftax = pblngl_tax;
            if (PBBoolean.op_True(pblngl_ftax == new PBInt(0)))
            {
                pblngl_tax = (PBLongLong)new PBInt(0);
            }
            else
            {
                lo_currencyvalue = this.getcurrencyobject(row);
                // The helper gets the foreign precision, is reset to a rate of 1, then set to the
                // quote rate: quotehdr_frate is an integer scaled by 0.0001, so 12500 becomes
                // 1.25, and the second argument is true only when quotehdr_fmult is 1.
                lo_currencyvalue.setcurrencydecimals((PBInt)pblngl_fdecimals);
                lo_currencyvalue.setbaseconversionrate(new PBInt(1), new PBBoolean(true));
                lo_currencyvalue.setbaseconversionrate(((PBDecimal)pblngl_frate * new PBDecimal(new decimal(1, 0, 0, false, 4))).ToPBDecimal(-1), pblngl_fmult == new PBInt(1));
                // The foreign tax is loaded under the quote rate, the rate is put back to 1, and
                // whatever the helper then returns, converted to a long, becomes the home tax.
                lo_currencyvalue.setcurrencyvalue(PBSystemFunctions.String(pblngl_ftax), new PBInt(0), new PBInt(1));
                lo_currencyvalue.setbaseconversionrate(new PBInt(1), new PBBoolean(true));
                pblngl_tax = (PBLongLong)PBSystemFunctions.Long(lo_currencyvalue.getcurrencyvalue(new PBInt(0), new PBInt(1), new PBBoolean(false)));
            }
            // Both tax columns and both gross totals are written together so foreign and home
            // figures stay in step; gross is value plus tax in each currency, e.g. 1234 + 247 =
            // 1481.
            this.setitemnumber(row, new PBString("Quotehdr_ftax"), pblngl_ftax);
            this.setitemnumber(row, new PBString("Quotehdr_tax"), pblngl_tax);
            pblngl_grossvalue = pblngl_value + pblngl_tax;
            pblngl_fgrossvalue = pblngl_fvalue + pblngl_ftax;
            this.setitemnumber(row, new PBString("Quotehdr_fgrossvalue"), pblngl_fgrossvalue);
            this.setitemnumber(row, new PBString("Quotehdr_grossvalue"), pblngl_grossvalue);
            this.setitemnumber(row, new PBString("quotehdr_overalldiscountvalue"), pblngl_overalldiscount);
            this.setitemnumber(row, new PBString("quotehdr_overalldiscountfvalue"), pblngl_foveralldiscount);
            this.setitemnumber(row, new PBString("quotehdr_settlementvalue1"), pbl_settlementvalue1);
            this.setitemnumber(row, new PBString("quotehdr_settlementvalue2"), pbl_settlementvalue2);
            this.setitemnumber(row, new PBString("quotehdr_settlementfvalue1"), pbl_settlementfvalue1);
            this.setitemnumber(row, new PBString("quotehdr_settlementfvalue2"), pbl_settlementfvalue2);
        }
        else
        {
            // A home-only quote gets the line tax total as home tax, and every foreign column is
            // forced to 0 so figures from an earlier foreign currency are not left on the header.
            pblngl_grossvalue = pblngl_value + pblngl_tax;
            this.setitemnumber(row, new PBString("Quotehdr_tax"), pblngl_tax);
            this.setitemnumber(row, new PBString("Quotehdr_ftax"), new PBInt(0));
            this.setitemnumber(row, new PBString("Quotehdr_grossvalue"), pblngl_grossvalue);
            this.setitemnumber(row, new PBString("Quotehdr_fgrossvalue"), new PBInt(0));
            this.setitemnumber(row, new PBString("quotehdr_overalldiscountvalue"), pblngl_overalldiscount);
            this.setitemnumber(row, new PBString("quotehdr_overalldiscountfvalue"), new PBInt(0));
            this.setitemnumber(row, new PBString("quotehdr_settlementvalue1"), pbl_settlementvalue1);
            this.setitemnumber(row, new PBString("quotehdr_settlementvalue2"), pbl_settlementvalue2);
            this.setitemnumber(row, new PBString("quotehdr_settlementfvalue1"), new PBInt(0));
            this.setitemnumber(row, new PBString("quotehdr_settlementfvalue2"), new PBInt(0));
        }
        return new PBInt(1);
    }

    /// <summary>
    /// Returns the line number a new line should take, either after the last line or halfway
    /// between the neighbours at insertposition, so ordering by line number places the new line
    /// correctly.
    /// </summary>
    [PBFunction("getlineno", new string[] { "long" }, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBDecimal getlineno(PBLong insertposition)
    {
        PBLong pbl_nextlinenumber = PBLong.DefaultValue;
        PBLong pbl_quoteno = PBLong.DefaultValue;
        PBDecimal pbdec_lineno = new PBDecimal(new decimal(0));
        PBDecimal pbdec_nextlineno = new PBDecimal(new decimal(0));
        PBDecimal pbdec_prevlineno = new PBDecimal(new decimal(0));
        IPBValue[] lv_output;
        // -1 signals that no header row is loaded.
        if (PBBoolean.op_True(this.rowcount() < new PBInt(1)))
        {
            return new PBDecimal(new decimal(-1));
        }
        // The quote number is read from row 1 through the data store's Object property rather than
        // through getitem.
        pbl_quoteno = (PBLong)((PBExtObject)this.ids_data.Object)[new PBString("quotehdr_quoteno"), new PBUInt((ushort)1), new PBUnboundedLongArray(new PBLong[] { new PBInt(1) }), PBBoolean.True];
        // Position 0 means append; this path asks the database, not the cached list, for the
        // highest line number among the quote's active ('A') lines and adds 10, so a highest of 30
        // gives 40.
        if (PBBoolean.op_True(insertposition == new PBInt(0)))
        {
            lv_output = new IPBValue[] { pbdec_lineno };
            PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select max (lineno) from dba.quotelne where quoteno = ", " and statusflag ='A' " }, new IPBValue[] { pbl_quoteno }), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), new IPBValue[] { pbl_quoteno }, lv_output, new PBDataType[] { PBDataType.Decimal }, io_transactionobject);
            pbdec_lineno = (PBDecimal)lv_output[0];
            if (PBBoolean.op_True(PBSystemFunctions.IsNull(pbdec_lineno)))
            {
                pbdec_lineno.AssignFrom(new PBDecimal(new decimal(10)));
            }
            pbdec_lineno.AssignFrom(pbdec_lineno + new PBDecimal(new decimal(10)));
            return pbdec_lineno;
        }
        // For a real position the refreshed list is used; an empty list yields 10 whatever
        // position was asked for.
        in_quotelinelist = this.getquotelinelistobject();
        if (PBBoolean.op_True(in_quotelinelist.rowcount() == new PBInt(0)))
        {
            return new PBDecimal(new decimal(10));
        }
        // A position past the last row becomes an append taken from the list: the last row's line
        // number plus 10, e.g. 40 after 30.
        if (PBBoolean.op_True(insertposition > in_quotelinelist.rowcount()))
        {
            insertposition = new PBInt(0);
        }
        if (PBBoolean.op_True(insertposition == new PBInt(0)))
        {
            pbl_nextlinenumber = in_quotelinelist.rowcount();
            pbl_nextlinenumber = (PBLong)in_quotelinelist.getitemnumber(pbl_nextlinenumber, new PBString("quotelne_lineno"));
            pbdec_lineno.AssignFrom((PBDecimal)(pbl_nextlinenumber + new PBInt(10)));
        }
        else
        {
            if (PBBoolean.op_True(insertposition == new PBInt(1)))
            {
                pbdec_prevlineno.AssignFrom(new PBDecimal(new decimal(0)));
            }
            else
            {
                pbdec_prevlineno.AssignFrom((PBDecimal)in_quotelinelist.getitemnumber(insertposition - new PBInt(1), new PBString("quotelne_lineno")));
            }
            pbdec_nextlineno.AssignFrom((PBDecimal)in_quotelinelist.getitemnumber(insertposition, new PBString("quotelne_lineno")));
            pbdec_lineno.AssignFrom((pbdec_prevlineno + pbdec_nextlineno) * new PBDecimal(new decimal(5, 0, 0, false, 1)));
        }
        return pbdec_lineno;
    }

    /// <summary>
    /// Lazily creates the currency helper shared by this object's methods.
    /// </summary>
    [PBFunction("getcurrencyobject", new string[] { "long" }, PBModifier.Private, PBFunctionType.Event)]
    public virtual c__n_com_currencyvalue getcurrencyobject(PBLong row)
    {
        // The helper is created once through the object factory and the same instance is returned
        // afterwards; IsValid also catches a helper that has been destroyed, in which case a new
        // one is made.
        if (PBBoolean.op_True(!PBSystemFunctions.IsValid(io_currencyvalue)))
        {
            io_currencyvalue = this.getappobj().getobjectfactory().getcurrencyvalue();
        }
        return io_currencyvalue;
    }

    /// <summary>
    /// Copies the quote's active lines into dba.Salestrans with one statement and commits or rolls
    /// back on io_transactionobject.
    /// </summary>
    [PBFunction("copytosaleshistory", new string[] {  }, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBInt copytosaleshistory()
    {
        PBString pbstr_sql = PBString.DefaultValue;
        PBLong pbl_rows = PBLong.DefaultValue;
        // Only a header whose quotehdr_temporder is 2 is copied; any other value returns 1 with
        // nothing written, so a result of 1 does not by itself mean rows were inserted.
        if (PBBoolean.op_True(this.getitemnumber(new PBInt(1), new PBString("quotehdr_temporder")) != new PBDecimal(new decimal(2))))
        {
            return new PBInt(1);
        }
        // One INSERT ... SELECT writes a Salestrans row per active line, joining quotehdr,
        // quotelne and a_quotelne and ordering by line number; number(*) supplies inv_line. Money
        // is scaled by 100 and rounded (12.34 becomes 1234). inv_document is documentref unless
        // blank, then ordernumber; currdecimals is 2 without a line currency. Base gross converts
        // line tax to home by calc_homecurr_value / calc_value, set to 0 when calc_value is 0;
        // cost value is home value minus home margin. The quote number is embedded as text after
        // passing through Long.
        pbstr_sql = new PBString("insert into \"dba\".\"Salestrans\" \r\n") + new PBString("( opco, inv_document, inv_line, invoiceno, inv_orderno, prodref, inv_productdesc, inv_extendeddesc,  \r\n") + new PBString("inv_price, inv_orderqty, inv_invoiceqty, inv_linevalue, inv_duedate, inv_account, inv_ledger,  \r\n") + new PBString("valuegross, selldecimals, currdecimals,  \r\n") + new PBString("currcode,  \r\n") + new PBString("basevalue,  \r\n") + new PBString("basevaluegross, \r\n") + new PBString("qtytype, qtydecimals, qtyfactor, custref, quoteref,  \r\n") + new PBString("qtydelivered, quotedate, orderdate, costprice, costvalue, costdecimals, transactiontype, warehousecode )  \r\n") + new PBString(" \r\n") + new PBString("(Select quotehdr.opco_code, isnull((if trim(quotehdr.documentref) = '' then null else quotehdr.documentref endif), quotehdr.ordernumber), number(*), '',  quotehdr.ordernumber, quotelne.cn_ref, quotelne.\"desc\", quotelne.\"qtlnmemo\", \r\n") + new PBString("quotelne.\"price\", quotelne.qty, 0, round(a_quotelne.calc_value * 100,0) , \r\n") + new PBString("IF a_quotelne.deliverydue IS NULL THEN a_quotelne.orderduedate ELSE a_quotelne.deliverydue ENDIF, \r\n") + new PBString("quotehdr.slaccount, quotehdr.slaccount,  \r\n") + new PBString("(a_quotelne.calc_value + a_quotelne.calc_tax_value) * 100, quotelne.selldecimals, if trim(isnull(a_quotelne.fcurr, '')) = '' then 2 else a_quotelne.fdecimals endif,  \r\n") + new PBString("a_quotelne.fcurr,  \r\n") + new PBString("round(a_quotelne.calc_homecurr_value * 100,0), \r\n") + new PBString("IF a_quotelne.calc_value = 0 then 0 ELSE round(((a_quotelne.calc_tax_value * ( a_quotelne.calc_homecurr_value / a_quotelne.calc_value )) + a_quotelne.calc_homecurr_value) * 100,0) ENDIF, \r\n") + new PBString("quotelne.qtytype, quotelne.qtydecimal, quotelne.qtyfactor, quotehdr.customerorderref, quotehdr.quoteno, \r\n") + new PBString("0, quotehdr.quotedate, quotehdr.orderdate, quotelne.costprice, round((a_quotelne.calc_homecurr_value - a_quotelne.calc_homecurr_margin) * 100,0) , quotelne.costdecimals, 'O'  \r\n") + new PBString(", quotelne.warehousecode ") + new PBString("from dba.quotehdr, dba.quotelne, dba.a_quotelne where quotehdr.quoteno = quotelne.quoteno and quotelne.lineid = a_quotelne.lineid and quotelne.statusflag = 'A' and quotelne.quoteno = a_quotelne.quoteno and quotehdr.quoteno = ") + PBSystemFunctions.String(PBSystemFunctions.Long(this.getitem(new PBInt(1), new PBString("quotehdr_quoteno")))) + new PBString(" order by quotelne.lineno) ");
        // of_execute reports -1 on failure; the database code and text are recorded against this
        // class and method before the transaction is rolled back.
        pbl_rows = io_transactionobject.of_execute(pbstr_sql);
        if (PBBoolean.op_True(pbl_rows == new PBInt(-1)))
        {
            this.getappobj().geterror().trackexception((PBInt)io_transactionobject.SQLDBCode, io_transactionobject.SQLErrText, new PBString("n_intdata_quote"), new PBString("copytosaleshistory"), new PBInt(1), io_transactionobject.SQLErrText);
            io_transactionobject.of_rollback();
            return new PBInt(-1);
        }
        else
        {
            // Any other result, including zero rows inserted, is committed and returns 1.
            io_transactionobject.of_commit();
            return new PBInt(1);
        }
    }

    /// <summary>
    /// Makes sure the compound overall discount setting is filled, from the customer's ledger or
    /// the operating company, before the base validation runs.
    /// </summary>
    [PBFunction("validatedata", new string[] {  }, PBModifier.Public, PBFunctionType.Event)]
    public override PBInt validatedata()
    {
        PBString pbstr_value = PBString.DefaultValue;
        PBString pbstr_contno = PBString.DefaultValue;
        PBString pbstr_divno = PBString.DefaultValue;
        c__n_comdata_contact lo_contact = null;
        c__n_comdata_division lo_division = null;
        c__n_comdata_sledger lo_sledger = null;
        PBString pbstr_defaultledger = PBString.DefaultValue;
        c__n_com_accsysdisctype lco_accsysdisctype = null;
        // The lookup happens only when quotehdr_compoundoveralldiscount is null or empty; a value
        // already present is kept and the method goes straight to the base validation.
        pbstr_value = this.getitem(new PBInt(1), new PBString("quotehdr_compoundoveralldiscount"));
        if (PBBoolean.op_True(PBSystemFunctions.IsNull(pbstr_value) | PBSystemFunctions.Len(pbstr_value) == new PBInt(0)))
        {
            // The division comes from the quote's contact when quotehdr_contno is a non-empty
            // number, otherwise from the header's own quotehdr_divno.
            pbstr_contno = this.getitem(new PBInt(1), new PBString("quotehdr_contno"));
            if (PBBoolean.op_True(PBSystemFunctions.Len(pbstr_contno) > new PBInt(0) & PBSystemFunctions.IsNumber(pbstr_contno)))
            {
                lo_contact = this.getappobj().getobjectfactory().getcontact();
                lo_contact.load(PBSystemFunctions.Long(pbstr_contno));
                pbstr_divno = lo_contact.getitem(new PBInt(1), new PBString("contact_divno"));
            }
            else
            {
                pbstr_divno = this.getitem(new PBInt(1), new PBString("quotehdr_divno"));
            }
            // A division number that is empty or not numeric leaves the value empty, so nothing is
            // written and the "-1" test below cannot match.
            if (PBBoolean.op_True(PBSystemFunctions.Len(pbstr_divno) > new PBInt(0) & PBSystemFunctions.IsNumber(pbstr_divno)))
            {
                // The ledger is found by the division's operating company and the header's
                // defaultledger column; its compound setting is used, and only when that is empty
                // too does the operating company's discount-type default apply.
                lo_division = this.getappobj().getobjectfactory().getdivision();
                lo_division.load(PBSystemFunctions.Long(pbstr_divno));
                lo_sledger = this.getappobj().getobjectfactory().getsledger();
                pbstr_defaultledger = this.getitem(new PBInt(1), new PBString("defaultledger"));
                lo_sledger.load(lo_division.getitem(new PBInt(1), new PBString("division_opcompany")), pbstr_defaultledger);
                pbstr_value = lo_sledger.getitem(new PBInt(1), new PBString("sledger_compoundoveralldiscount"));
                if (PBBoolean.op_True(PBSystemFunctions.IsNull(pbstr_value) | PBSystemFunctions.Len(pbstr_value) == new PBInt(0)))
                {
                    lco_accsysdisctype = this.getappobj().getobjectfactory().getaccsysdisctype();
                    pbstr_value = PBSystemFunctions.String(lco_accsysdisctype.getcompoundoveralldiscountvalue(lo_division.getitem(new PBInt(1), new PBString("division_opcompany"))));
                }
                // The value found is written back, so later calls see a filled column and skip
                // this lookup.
                this.setitem(new PBInt(1), new PBString("quotehdr_compoundoveralldiscount"), pbstr_value);
            }
            // A compound value of "-1" forces the overall discount percent to "0";
            // calculatedefaults checks the same value before copying the ledger's overall
            // discount.
            if (PBBoolean.op_True(pbstr_value == new PBString("-1")))
            {
                this.setitem(new PBInt(1), new PBString("quotehdr_overalldiscountpercent"), new PBString("0"));
            }
        }
        // The base validation runs on every path, after the column has been filled.
        return base.validatedata();
    }

    /// <summary>
    /// Saves the header through the base class, then maintains quote_xtra and the quote's copy of
    /// cost price exchange rates; returns the base result, or -1 when a check or follow-up
    /// statement fails.
    /// </summary>
    [PBFunction("save", new string[] { "boolean" }, PBModifier.Public, PBFunctionType.Event)]
    public override PBInt save(PBBoolean autocommit)
    {
        PBInt pbi_savestatus = PBInt.DefaultValue;
        PBLong pbl_quoteno = PBLong.DefaultValue;
        PBDWItemStatusValue pbenm_headerstatus;
        pbenm_headerstatus = default(PBDWItemStatusValue);
        PBDWItemStatusValue pbenm_fcurrstatus;
        pbenm_fcurrstatus = default(PBDWItemStatusValue);
        // The autocommit argument is overridden: the base save is always asked to commit.
        autocommit = new PBBoolean(true);
        // Statuses are read before the base save runs, so the follow-up steps act on what had
        // changed beforehand; column 0 gives the row status, which marks a newly inserted header,
        // and the quotehdr_fcurr status shows a changed currency.
        pbenm_headerstatus = ids_data.GetItemStatus(new PBInt(1), new PBInt(0), new PBDWBufferValue(PBDWBuffer.Primary));
        pbenm_fcurrstatus = ids_data.GetItemStatus(new PBInt(1), new PBString("quotehdr_fcurr"), new PBDWBufferValue(PBDWBuffer.Primary));
        pbi_savestatus = base.save(new PBBoolean(true));
        // A save that leaves anything but exactly one header row counts as failure even if the
        // base save succeeded, and the follow-up statements are skipped.
        if (PBBoolean.op_True(this.rowcount() != new PBInt(1)))
        {
            pbi_savestatus = new PBInt(-1);
        }
        if (PBBoolean.op_True((PBLong)pbi_savestatus >= new PBInt(0)))
        {
            pbl_quoteno = PBSystemFunctions.Long(this.getitem(new PBInt(1), new PBString("quotehdr_quoteno")));
            if (PBBoolean.op_True(pbenm_headerstatus == new PBDWItemStatusValue(PBDWItemStatus.NewModified)))
            {
                // A new header gets its quote_xtra row; ON EXISTING SKIP leaves an existing row
                // for the same quote in place instead of failing.
                PBSQL.Insert(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string[] { "insert INTO dba.quote_xtra (quoteno)ON EXISTING SKIP VALUES (", ")" }, new IPBValue[] { pbl_quoteno }), new IPBValue[] { pbl_quoteno }, ids_data.itr_object);
            }
            // A changed currency makes the stored cost-price exchange rates for this quote
            // obsolete, so they are deleted here and rebuilt below; the delete is repeated until
            // f_validateconnection accepts the connection.
            if (PBBoolean.op_True(pbenm_fcurrstatus == new PBDWItemStatusValue(PBDWItemStatus.DataModified)))
            {
                do
                {
                    PBSQL.Delete(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string[] { "delete from dba.\"quotehdr_costpriceexchangerates\"    WHERE \"quotehdr_costpriceexchangerates\".\"quoteno\" = ", "    " }, new IPBValue[] { pbl_quoteno }), new IPBValue[] { pbl_quoteno }, ids_data.itr_object);
                } while (!(bool)(c__f_validateconnection.f_validateconnection(ids_data.itr_object)));
                // SQLCode 0 commits; any other code rolls back, raises an error with the database
                // code and text, and sets the save result to -1, while the rebuild step below
                // still runs.
                if (PBBoolean.op_True(io_transactionobject.SQLCode == new PBInt(0)))
                {
                    io_transactionobject.of_commit();
                }
                else
                {
                    io_transactionobject.of_rollback();
                    this.getappobj().geterror().throwerror(new PBString("Cost Price Exchange Rates"), new PBString("Error Deleting Old Cost Price Exchange Rates:\r\n") + new PBString("SQLCode: ") + PBSystemFunctions.String(io_transactionobject.SQLDBCode) + new PBString("\r\n") + io_transactionobject.SQLErrText);
                    pbi_savestatus = new PBInt(-1);
                }
            }
            // New headers and currency changes both copy a fresh set of rates for the quote's
            // opco, but only when the 'buffered cost prices' option is 1, taking rates whose
            // target is the quote's currency, or the home currency when quotehdr_fcurr is null or
            // empty.
            if (PBBoolean.op_True(pbenm_headerstatus == new PBDWItemStatusValue(PBDWItemStatus.NewModified) | pbenm_fcurrstatus == new PBDWItemStatusValue(PBDWItemStatus.DataModified)))
            {
                do
                {
                    PBSQL.Insert(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string[] { "insert INTO \"dba\".\"quotehdr_costpriceexchangerates\" (\"quoteno\",\"fromcurrency\",\"fcurrmult\",\"fcurrrate\")   (SELECT \"quotehdr\".\"quoteno\",\"costpriceexchangerates\".\"fromcurrency\",   \"costpriceexchangerates\".\"fcurrmult\",\"costpriceexchangerates\".\"fcurrrate\"    FROM \"dba\".\"quotehdr\",\"dba\".\"costpriceexchangerates\",\"dba\".\"options\",\"dba\".\"fcurrency\"    WHERE \"options\".\"option\" ='buffered cost prices' and \"options\".\"value\" = 1    AND \"dba\".\"quotehdr\".\"quoteno\" = ", "    AND \"costpriceexchangerates\".\"tocurrency\" = \"dba\".\"fcurrency\".\"fcurrcode\"    AND \"costpriceexchangerates\".\"opco\" = \"dba\".\"fcurrency\".\"opco_code\"    AND \"costpriceexchangerates\".\"opco\" = \"quotehdr\".\"opco_code\"    AND (\"quotehdr\".\"fcurr\" = \"costpriceexchangerates\".\"tocurrency\"    OR ((\"quotehdr\".\"fcurr\" is null or \"Quotehdr\".\"fcurr\" ='')AND \"dba\".\"fcurrency\".\"homecurrency\" = 1)))   " }, new IPBValue[] { pbl_quoteno }), new IPBValue[] { pbl_quoteno }, ids_data.itr_object);
                } while (!(bool)(c__f_validateconnection.f_validateconnection(ids_data.itr_object)));
                // Same commit-or-rollback handling as the delete above, with its own error text.
                if (PBBoolean.op_True(io_transactionobject.SQLCode == new PBInt(0)))
                {
                    io_transactionobject.of_commit();
                }
                else
                {
                    io_transactionobject.of_rollback();
                    this.getappobj().geterror().throwerror(new PBString("Cost Price Exchange Rates"), new PBString("Error Creating Cost Price Exchange Rates:\r\n") + new PBString("SQLCode: ") + PBSystemFunctions.String(io_transactionobject.SQLDBCode) + new PBString("\r\n") + io_transactionobject.SQLErrText);
                    pbi_savestatus = new PBInt(-1);
                }
            }
        }
        // Returns the base save's result unless one of the steps above set it to -1.
        return pbi_savestatus;
    }

    /// <summary>
    /// Returns a header amount formatted as currency text, in home currency when currencycode is
    /// empty or in the permitted foreign currency otherwise; any rejected request raises an
    /// application error and returns an empty string.
    /// </summary>
    [PBFunction("getitemcurrency", new string[] { "long", "string", "string", "integer", "integer", "boolean" }, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBString getitemcurrency(PBLong row, PBString column, PBString currencycode, PBInt formatstyle, PBInt roundingstyle, PBBoolean includesymbol)
    {
        PBString pbstr_opco = PBString.DefaultValue;
        PBString pbstr_homecurr = PBString.DefaultValue;
        PBString pbstr_quoteno = PBString.DefaultValue;
        PBString pbstr_nextfcurr = PBString.DefaultValue;
        PBString pbstr_fcurrmask = PBString.DefaultValue;
        PBString pbstr_value = PBString.DefaultValue;
        PBString pbstr_tempvalue = PBString.DefaultValue;
        PBString pbstr_paymentcurrencyiso = PBString.DefaultValue;
        PBString pbstr_ishomecurrency = PBString.DefaultValue;
        PBInt pbi_fdecimals = PBInt.DefaultValue;
        PBDecimal pbdec_decimals = new PBDecimal(new decimal(0));
        c__n_com_currencyvalue ln_currencyvalue = null;
        IPBValue[] lv_output;
        // Column and code are normalised first, so "Quotehdr_Value" and " eur " are handled as
        // "quotehdr_value" and "EUR".
        column = PBSystemFunctions.Lower(column);
        currencycode = PBSystemFunctions.Upper(PBSystemFunctions.Trim(currencycode));
        // Only five header amount columns are accepted; anything else raises an error and returns
        // an empty string, which is also the result of every refusal below.
        if (PBBoolean.op_True(column != new PBString("quotehdr_cardvalue") & column != new PBString("quotehdr_value") & column != new PBString("quotehdr_fvalue") & column != new PBString("quotehdr_tax") & column != new PBString("quotehdr_ftax")))
        {
            this.getappobj().geterror().throwerror(new PBString("Currency"), new PBString("Invalid column for the GetItemCurrency() Function."));
            return new PBString("");
        }
        // A quote with an empty number is refused before any query runs.
        pbstr_quoteno = this.getitem(new PBInt(1), new PBString("quotehdr_quoteno"));
        if (PBBoolean.op_True(pbstr_quoteno == new PBString("")))
        {
            this.getappobj().geterror().throwerror(new PBString("Currency"), new PBString("The quotation number has not been set for this quotation."));
            return new PBString("");
        }
        pbstr_opco = this.getitem(new PBInt(1), new PBString("quotehdr_opco_code"));
        // The home-currency code is looked up only when the quote's opco differs from the cached
        // one; the query is repeated until f_validateconnection accepts the connection.
        if (PBBoolean.op_True(is_current_homecurrequivalent_opco != pbstr_opco))
        {
            do
            {
                lv_output = new IPBValue[] { pbstr_homecurr };
                PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select \"fcurrcode\"  from dba.fcurrency    where \"homecurrency\" = 1 and dba.fcurrency.opco_code = ", " " }, new IPBValue[] { pbstr_opco }), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), new IPBValue[] { pbstr_opco }, lv_output, new PBDataType[] { PBDataType.String }, ids_data.itr_object);
                pbstr_homecurr = (PBString)lv_output[0];
            } while (!(bool)(c__f_validateconnection.f_validateconnection(ids_data.itr_object)));
            is_current_homecurrequivalent = pbstr_homecurr;
            is_current_homecurrequivalent_opco = pbstr_opco;
        }
        // For the card value, the fcurrency row matching quotehdr_paymentcurrencyiso decides the
        // permitted currency: a home-currency payment permits only the empty code, otherwise the
        // quote's own currency applies.
        if (PBBoolean.op_True(column == new PBString("quotehdr_cardvalue")))
        {
            pbstr_paymentcurrencyiso = this.getitem(new PBInt(1), new PBString("quotehdr_paymentcurrencyiso"));
            do
            {
                lv_output = new IPBValue[] { pbstr_nextfcurr, pbstr_ishomecurrency };
                PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select \"fcurrcode\",\"homecurrency\"  from dba.fcurrency where dba.fcurrency.opco_code = ", " and dba.fcurrency.isocode = ", " " }, new IPBValue[] { pbstr_opco, pbstr_paymentcurrencyiso }), new DBOutputVarInfo[] { new DBOutputVarInfo(false), new DBOutputVarInfo(false) }), new IPBValue[] { pbstr_opco, pbstr_paymentcurrencyiso }, lv_output, new PBDataType[] { PBDataType.String, PBDataType.String }, ids_data.itr_object);
                pbstr_nextfcurr = (PBString)lv_output[0];
                pbstr_ishomecurrency = (PBString)lv_output[1];
            } while (!(bool)(c__f_validateconnection.f_validateconnection(ids_data.itr_object)));
            if (PBBoolean.op_True(pbstr_ishomecurrency == new PBString("1")))
            {
                pbstr_nextfcurr = new PBString("");
            }
            else
            {
                pbstr_nextfcurr = this.getitem(new PBInt(1), new PBString("quotehdr_fcurr"));
            }
        }
        else
        {
            pbstr_nextfcurr = this.getitem(new PBInt(1), new PBString("quotehdr_fcurr"));
        }
        // A null currency is handled as empty, so the comparison below treats the quote as
        // home-only.
        if (PBBoolean.op_True(PBSystemFunctions.IsNull(pbstr_nextfcurr)))
        {
            pbstr_nextfcurr = new PBString("");
        }
        // The requested code must be empty (home) or equal to the permitted currency: with quote
        // currency "EUR", asking for "EUR" or "" passes and "USD" is refused.
        if (PBBoolean.op_True(pbstr_nextfcurr != currencycode & currencycode != new PBString("")))
        {
            this.getappobj().geterror().throwerror(new PBString("Currency"), new PBString("You can only get the price of a quotation using a the home currency or the quotation currency; or the stock item purchase currency for cost prices."));
            return new PBString("");
        }
        // A foreign request takes its display mask from fcurrency for the permitted currency and
        // its precision from quotehdr_fdecimals; a home request uses the opco's homecurrency mask
        // and 2 decimals.
        if (PBBoolean.op_True(currencycode > new PBString("")))
        {
            do
            {
                lv_output = new IPBValue[] { pbstr_fcurrmask };
                PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select \"fcurrmask\"  from dba.fcurrency    where dba.fcurrency.opco_code = ", " and dba.fcurrency.fcurrcode = ", " " }, new IPBValue[] { pbstr_opco, pbstr_nextfcurr }), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), new IPBValue[] { pbstr_opco, pbstr_nextfcurr }, lv_output, new PBDataType[] { PBDataType.String }, ids_data.itr_object);
                pbstr_fcurrmask = (PBString)lv_output[0];
            } while (!(bool)(c__f_validateconnection.f_validateconnection(ids_data.itr_object)));
            pbstr_value = this.getitem(new PBInt(1), new PBString("quotehdr_fdecimals"));
            pbi_fdecimals = PBSystemFunctions.Integer(pbstr_value);
        }
        else
        {
            do
            {
                lv_output = new IPBValue[] { pbstr_fcurrmask };
                PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select \"currmask\"  from dba.homecurrency    where dba.homecurrency.opco_code = ", " " }, new IPBValue[] { pbstr_opco }), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), new IPBValue[] { pbstr_opco }, lv_output, new PBDataType[] { PBDataType.String }, ids_data.itr_object);
                pbstr_fcurrmask = (PBString)lv_output[0];
            } while (!(bool)(c__f_validateconnection.f_validateconnection(ids_data.itr_object)));
            pbi_fdecimals = new PBInt(2);
        }
        // The value and tax columns swap with their foreign twins so the currency code, not the
        // column passed, decides what is read: quotehdr_fvalue with an empty code reads
        // quotehdr_value, and quotehdr_value with a code reads quotehdr_fvalue.
        if (PBBoolean.op_True(currencycode == new PBString("") & column == new PBString("quotehdr_fvalue")))
        {
            column = new PBString("quotehdr_value");
        }
        if (PBBoolean.op_True(currencycode != new PBString("") & column == new PBString("quotehdr_value")))
        {
            column = new PBString("quotehdr_fvalue");
        }
        if (PBBoolean.op_True(currencycode == new PBString("") & column == new PBString("quotehdr_ftax")))
        {
            column = new PBString("quotehdr_tax");
        }
        if (PBBoolean.op_True(currencycode != new PBString("") & column == new PBString("quotehdr_tax")))
        {
            column = new PBString("quotehdr_ftax");
        }
        if (PBBoolean.op_True(column == new PBString("quotehdr_cardvalue")))
        {
            // The card value is read as a decimal and scaled by 10^6, so 12.5 becomes 12500000 and
            // is presented with 6 decimals.
            pbstr_tempvalue = PBSystemFunctions.String(PBSystemFunctions.Dec(this.getitem(row, new PBString("quotehdr_cardvalue"))) * (PBDecimal)PBSystemFunctions.Pow((PBDouble)new PBDecimal(new decimal(10)), (PBDouble)new PBDecimal(new decimal(6))));
            pbdec_decimals.AssignFrom(new PBDecimal(new decimal(6)));
        }
        else
        {
            if (PBBoolean.op_True(column == new PBString("quotehdr_value")))
            {
                // Home value and tax are stored in hundredths by calculatetotals, matching the 2
                // decimals used here; foreign value and tax use the quote's precision, matching
                // their scaling there.
                pbstr_tempvalue = this.getitem(row, new PBString("quotehdr_value"));
                pbdec_decimals.AssignFrom(new PBDecimal(new decimal(2)));
            }
            else
            {
                if (PBBoolean.op_True(column == new PBString("quotehdr_fvalue")))
                {
                    pbstr_tempvalue = this.getitem(row, new PBString("quotehdr_fvalue"));
                    pbdec_decimals.AssignFrom((PBDecimal)pbi_fdecimals);
                }
                else
                {
                    if (PBBoolean.op_True(column == new PBString("quotehdr_tax")))
                    {
                        pbstr_tempvalue = this.getitem(row, new PBString("quotehdr_tax"));
                        pbdec_decimals.AssignFrom(new PBDecimal(new decimal(2)));
                    }
                    else
                    {
                        if (PBBoolean.op_True(column == new PBString("quotehdr_ftax")))
                        {
                            pbstr_tempvalue = this.getitem(row, new PBString("quotehdr_ftax"));
                            pbdec_decimals.AssignFrom((PBDecimal)pbi_fdecimals);
                        }
                    }
                }
            }
        }
        // The shared helper is reset to a rate of 1, so the amount is formatted in the currency it
        // was stored in, using the mask and the caller's format, rounding and symbol options.
        ln_currencyvalue = this.getcurrencyobject(row);
        ln_currencyvalue.setcurrencydecimals((PBInt)pbdec_decimals);
        ln_currencyvalue.setbaseconversionrate(new PBInt(1), new PBBoolean(true));
        ln_currencyvalue.setcurrencymask(pbstr_fcurrmask);
        ln_currencyvalue.setcurrencyvalue(pbstr_tempvalue, new PBInt(0), new PBInt(1));
        pbstr_value = ln_currencyvalue.getcurrencyvalue(formatstyle, roundingstyle, includesymbol);
        return pbstr_value;
    }

    /// <summary>
    /// Fills a new header's defaults from its division, a system option and the sales ledger, then
    /// sets the currency; returns setcurrency's result.
    /// </summary>
    [PBFunction("calculatedefaults", new string[] { "long" }, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBInt calculatedefaults(PBLong row)
    {
        PBInt pbi_quoteexpirydefaultdays = PBInt.DefaultValue;
        PBInt pbi_rtncde = PBInt.DefaultValue;
        PBString pbstr_nextopco = PBString.DefaultValue;
        PBString pbstr_nextfcurr = PBString.DefaultValue;
        PBString pbstr_sledgerid = PBString.DefaultValue;
        PBString pbstr_spacking = PBString.DefaultValue;
        // The operating company is copied from the division chosen by getdivisionobject, which may
        // load the contact along the way.
        pbstr_nextopco = this.getdivisionobject().getitem(new PBInt(1), new PBString("division_opcompany"));
        this.setitem(new PBInt(1), new PBString("quotehdr_opco_code"), pbstr_nextopco);
        // The end date is today plus the 'quote expiry default days' option; a non-numeric option
        // converts to 0, giving today.
        pbi_quoteexpirydefaultdays = PBSystemFunctions.Integer(this.getappobj().getsystemoption(new PBString("quote expiry default days")));
        this.ids_data.SetItem(new PBInt(1), new PBString("quotehdr_enddate"), PBSystemFunctions.RelativeDate(PBSystemFunctions.Today(), pbi_quoteexpirydefaultdays));
        // validatedata runs before the ledger values are copied so that
        // quotehdr_compoundoveralldiscount is filled for the "-1" test below.
        this.validatedata();
        pbstr_sledgerid = this.getsledgerobject().getitem(new PBInt(1), new PBString("sledger_sledgerid"));
        // Ledger defaults are copied only when a ledger with a non-empty id is loaded as exactly
        // one row.
        if (PBBoolean.op_True(pbstr_sledgerid > new PBString("")) && PBBoolean.op_True(this.getsledgerobject().rowcount() == new PBInt(1)))
        {
            pbstr_spacking = this.getitem(new PBInt(1), new PBString("quotehdr_compoundoveralldiscount"));
            // A compound value of "-1" keeps the overall discount percent at the "0" validatedata
            // wrote; any other value copies the ledger's overall discount.
            if (!PBBoolean.op_True(pbstr_spacking == new PBString("-1")))
            {
                pbstr_spacking = this.getsledgerobject().getitem(new PBInt(1), new PBString("sledger_overalldiscount"));
                this.setitem(new PBInt(1), new PBString("quotehdr_overalldiscountpercent"), pbstr_spacking);
            }
            // Settlement discounts and days are copied whenever a ledger is present; their setitem
            // results are overwritten, so only setcurrency's result reaches the caller.
            pbstr_spacking = this.getsledgerobject().getitem(new PBInt(1), new PBString("sledger_settlementdiscount1"));
            pbi_rtncde = this.setitem(new PBInt(1), new PBString("quotehdr_settlementdiscountpercent1"), pbstr_spacking);
            pbstr_spacking = this.getsledgerobject().getitem(new PBInt(1), new PBString("sledger_settlementdiscount2"));
            pbi_rtncde = this.setitem(new PBInt(1), new PBString("quotehdr_settlementdiscountpercent2"), pbstr_spacking);
            pbstr_spacking = this.getsledgerobject().getitem(new PBInt(1), new PBString("sledger_settlementdays1"));
            pbi_rtncde = this.setitem(new PBInt(1), new PBString("quotehdr_settlementdays1"), pbstr_spacking);
            pbstr_spacking = this.getsledgerobject().getitem(new PBInt(1), new PBString("sledger_settlementdays2"));
            pbi_rtncde = this.setitem(new PBInt(1), new PBString("quotehdr_settlementdays2"), pbstr_spacking);
        }
        // The division's default currency is applied last, which also writes rate, multiplier and
        // decimals onto the header.
        pbstr_nextfcurr = this.getdivisionobject().getitem(new PBInt(1), new PBString("division_fcurrcode"));
        pbi_rtncde = this.setcurrency(row, pbstr_nextfcurr);
        return pbi_rtncde;
    }

    /// <summary>
    /// Returns the shared contact object for the header's contact number.
    /// </summary>
    [PBFunction("getcontactobject", new string[] {  }, PBModifier.Public, PBFunctionType.Event)]
    public virtual c__n_comdata_contact getcontactobject()
    {
        PBLong pbl_contno = PBLong.DefaultValue;
        if (PBBoolean.op_True(!PBSystemFunctions.IsValid(in_contact)))
        {
            in_contact = this.getappobj().getobjectfactory().getcontact();
        }
        // With a header row, the contact is loaded when the cache is empty or holds a different
        // number; with no header row the cache is cleared and the emptied object is returned.
        if (PBBoolean.op_True(this.rowcount() > new PBInt(0)))
        {
            pbl_contno = PBSystemFunctions.Long(this.getitem(new PBInt(1), new PBString("quotehdr_contno")));
            if (PBBoolean.op_True(in_contact.rowcount() < new PBInt(1)))
            {
                in_contact.load(pbl_contno);
            }
            else
            {
                // The check compares the two contact number columns as returned by getitem, while
                // the load itself uses the header value converted to a long.
                if (PBBoolean.op_True(in_contact.getitem(new PBInt(1), new PBString("contact_contno")) != this.getitem(new PBInt(1), new PBString("quotehdr_contno"))))
                {
                    in_contact.load(pbl_contno);
                }
            }
        }
        else
        {
            in_contact.cleardata();
        }
        return in_contact;
    }

    /// <summary>
    /// Returns the shared division object for the header, following quotehdr_divno or, when that is
    /// empty, the contact's division.
    /// </summary>
    [PBFunction("getdivisionobject", new string[] {  }, PBModifier.Public, PBFunctionType.Event)]
    public virtual c__n_comdata_division getdivisionobject()
    {
        PBLong pbl_divno = PBLong.DefaultValue;
        PBString pbstr_divno = PBString.DefaultValue;
        if (PBBoolean.op_True(!PBSystemFunctions.IsValid(in_division)))
        {
            in_division = this.getappobj().getobjectfactory().getdivision();
        }
        if (PBBoolean.op_True(this.rowcount() > new PBInt(0)))
        {
            // The header's own divno is used when non-empty; otherwise the contact's divno is
            // taken, which may load the contact first.
            pbstr_divno = this.getitem(new PBInt(1), new PBString("quotehdr_divno"));
            if (PBBoolean.op_True(pbstr_divno != new PBString("")))
            {
                pbl_divno = PBSystemFunctions.Long(pbstr_divno);
            }
            else
            {
                pbl_divno = PBSystemFunctions.Long(this.getcontactobject().getitem(new PBInt(1), new PBString("contact_divno")));
            }
            if (PBBoolean.op_True(in_division.rowcount() < new PBInt(1)))
            {
                in_division.load(pbl_divno);
            }
            else
            {
                // The division is reloaded only when its number, compared as a long, differs from
                // the one just chosen, so repeated calls for the same quote issue no load.
                if (PBBoolean.op_True(PBSystemFunctions.Long(in_division.getitem(new PBInt(1), new PBString("division_divno"))) != pbl_divno))
                {
                    in_division.load(pbl_divno);
                }
            }
        }
        else
        {
            in_division.cleardata();
        }
        return in_division;
    }

    /// <summary>
    /// Returns the shared sales-ledger object for the quote's division and default ledger.
    /// </summary>
    [PBFunction("getsledgerobject", new string[] {  }, PBModifier.Public, PBFunctionType.Event)]
    public virtual c__n_comdata_sledger getsledgerobject()
    {
        PBString pbstr_opco = PBString.DefaultValue;
        PBString pbstr_sledgerid = PBString.DefaultValue;
        if (PBBoolean.op_True(!PBSystemFunctions.IsValid(in_sledger)))
        {
            in_sledger = this.getappobj().getobjectfactory().getsledger();
        }
        if (PBBoolean.op_True(this.rowcount() > new PBInt(0)))
        {
            // The ledger is keyed by the header's defaultledger column and the division's
            // operating company.
            pbstr_sledgerid = this.getitem(new PBInt(1), new PBString("defaultledger"));
            pbstr_opco = this.getdivisionobject().getitem(new PBInt(1), new PBString("division_opcompany"));
            if (PBBoolean.op_True(in_sledger.rowcount() < new PBInt(1)))
            {
                in_sledger.load(pbstr_opco, pbstr_sledgerid);
            }
            else
            {
                // A loaded ledger is kept only while its sledgerid equals the division's oprano
                // column and its opco equals the division's opcompany; if either differs it is
                // reloaded with the keys read above.
                if (PBBoolean.op_True(in_sledger.getitem(new PBInt(1), new PBString("sledger_sledgerid")) != this.getdivisionobject().getitem(new PBInt(1), new PBString("division_oprano")) | in_sledger.getitem(new PBInt(1), new PBString("sledger_opco")) != this.getdivisionobject().getitem(new PBInt(1), new PBString("division_opcompany"))))
                {
                    in_sledger.load(pbstr_opco, pbstr_sledgerid);
                }
            }
        }
        else
        {
            in_sledger.cleardata();
        }
        return in_sledger;
    }

    /// <summary>
    /// Returns the shared list of the quote's active lines, retrieved fresh on each call.
    /// </summary>
    [PBFunction("getquotelinelistobject", new string[] {  }, PBModifier.Private, PBFunctionType.Event)]
    public virtual c__n_comlist_quoteline getquotelinelistobject()
    {
        PBLong pbl_quoteno = PBLong.DefaultValue;
        PBLong pbl_currquoteno = PBLong.DefaultValue;
        pbl_quoteno = new PBInt(0);
        if (PBBoolean.op_True(!PBSystemFunctions.IsValid(in_quotelinelist)))
        {
            in_quotelinelist = this.getappobj().getobjectfactory().getquotelinelist();
        }
        if (PBBoolean.op_True(this.rowcount() > new PBInt(0)))
        {
            pbl_quoteno = PBSystemFunctions.Long(this.getitem(new PBInt(1), new PBString("quotehdr_quoteno")));
            // A quote number of 0 or less empties the list instead of retrieving.
            if (PBBoolean.op_True(pbl_quoteno > new PBInt(0)))
            {
                // pbl_currquoteno stays 0 for an empty list, so an empty list always has its
                // criteria rebuilt.
                if (PBBoolean.op_True(in_quotelinelist.rowcount() > new PBInt(0)))
                {
                    pbl_currquoteno = PBSystemFunctions.Long(in_quotelinelist.getitem(new PBInt(1), new PBString("quotelne_quoteno")));
                }
                // If the list already holds this quote's lines, its criteria are kept and it is
                // only retrieved again; otherwise the criteria are reset to this quote number and
                // status 'A', so a list last used for another quote is repointed.
                if (PBBoolean.op_True(in_quotelinelist.rowcount() > new PBInt(0) & pbl_currquoteno == pbl_quoteno))
                {
                    in_quotelinelist.retrieve();
                }
                else
                {
                    in_quotelinelist.clearselectcriteria();
                    in_quotelinelist.addselectcriteria(new PBString("quotelne.quoteno"), PBSystemFunctions.String(pbl_quoteno), new PBInt(1));
                    in_quotelinelist.addselectcriteria(new PBString("quotelne.statusflag"), new PBString("A"), new PBInt(1));
                    in_quotelinelist.retrieve();
                }
            }
            else
            {
                in_quotelinelist.cleardata();
            }
        }
        // With no header row the list is returned as it stands, neither cleared nor retrieved.
        return in_quotelinelist;
    }

    /// <summary>
    /// Realigns the product codes stored on the quote's lines with the product item table; returns
    /// 1.
    /// </summary>
    [PBFunction("repairproductcodes", new string[] {  }, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBInt repairproductcodes()
    {
        PBLong pbl_quoteno = PBLong.DefaultValue;
        pbl_quoteno = (PBLong)this.ids_data.GetItemNumber(new PBInt(1), new PBString("quotehdr_quoteno"));
        // Only a non-null, positive quote number is processed; otherwise 1 is returned without a
        // query.
        if (PBBoolean.op_True(!PBSystemFunctions.IsNull(pbl_quoteno) & pbl_quoteno > new PBInt(0)))
        {
            do
            {
                // A line's cn_ref is rewritten with the product item's prodref where the two
                // compare equal in the database but their hashes differ, so values that match only
                // under the database comparison take the product item's exact form; the update
                // runs on the system connection and repeats until f_validateconnection accepts the
                // data store's connection.
                PBSQL.Update(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string[] { "update dba.quotelne,dba.proditem,dba.quotehdr set cn_ref = prodref    where cn_ref = prodref and quotehdr.opco_code = proditem.opco_code and quotehdr.quoteno = quotelne.quoteno and hash (prodref)<> hash (cn_ref)and quotehdr.quoteno = ", " " }, new IPBValue[] { pbl_quoteno }), new IPBValue[] { pbl_quoteno }, this.getappobj().getsystemconnection());
                PBSQL.Commit(((PBSessionBase)PBSession.CurrentSession).RTThis, ids_data.itr_object);
            } while (!(bool)(c__f_validateconnection.f_validateconnection(ids_data.itr_object)));
        }
        // The result is 1 whether or not any line changed.
        return new PBInt(1);
    }

    /// <summary>
    /// Sets the quote currency and copies its rate, multiplier and decimals from fcurrency onto the
    /// header; returns 1, or -1 when a non-empty code has no readable fcurrency row.
    /// </summary>
    [PBFunction("setcurrency", new string[] { "long", "string" }, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBInt setcurrency(PBLong row, PBString currencycode)
    {
        PBLong pbl_curr_fcurrrate = PBLong.DefaultValue;
        PBLong pbl_curr_fcurrmult = PBLong.DefaultValue;
        PBLong pbl_curr_fcurrdec = PBLong.DefaultValue;
        PBString pbstr_opco = PBString.DefaultValue;
        IPBValue[] lv_output;
        pbstr_opco = this.getdivisionobject().getitem(new PBInt(1), new PBString("division_opcompany"));
        // quotehdr_fcurr is written before the lookup, so a failed lookup leaves the new code with
        // the previous rate fields.
        this.setitem(new PBInt(1), new PBString("quotehdr_fcurr"), currencycode);
        // An empty code means home currency: no query runs and rate, multiplier and decimals are
        // all written as "0" from the long defaults.
        if (PBBoolean.op_True(PBSystemFunctions.Len(currencycode) > new PBInt(0)))
        {
            do
            {
                lv_output = new IPBValue[] { pbl_curr_fcurrrate, pbl_curr_fcurrmult, pbl_curr_fcurrdec };
                PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select fcurrrate,fcurrmult,fcurrdec     from \"dba\".\"fcurrency\"    WHERE \"opco_code\" = ", " AND \"fcurrcode\" = ", "    " }, new IPBValue[] { pbstr_opco, currencycode }), new DBOutputVarInfo[] { new DBOutputVarInfo(false), new DBOutputVarInfo(false), new DBOutputVarInfo(false) }), new IPBValue[] { pbstr_opco, currencycode }, lv_output, new PBDataType[] { PBDataType.Long, PBDataType.Long, PBDataType.Long }, ids_data.itr_object);
                pbl_curr_fcurrrate = (PBLong)lv_output[0];
                pbl_curr_fcurrmult = (PBLong)lv_output[1];
                pbl_curr_fcurrdec = (PBLong)lv_output[2];
            } while (!(bool)(c__f_validateconnection.f_validateconnection(ids_data.itr_object)));
            // A SQLCode other than 0, including 100 for no matching row, raises an error and
            // returns -1.
            if (PBBoolean.op_True(ids_data.itr_object.SQLCode != new PBInt(0)))
            {
                this.getappobj().geterror().throwerror(new PBString("Quote"), new PBString("Cannot find the foreign currency information"));
                return new PBInt(-1);
            }
        }
        // The values are written as text through setitem, e.g. a rate of 12500 becomes "12500".
        this.setitem(new PBInt(1), new PBString("quotehdr_frate"), PBSystemFunctions.String(pbl_curr_fcurrrate));
        this.setitem(new PBInt(1), new PBString("quotehdr_fdecimals"), PBSystemFunctions.String(pbl_curr_fcurrdec));
        this.setitem(new PBInt(1), new PBString("quotehdr_fmult"), PBSystemFunctions.String(pbl_curr_fcurrmult));
        return new PBInt(1);
    }

    /// <summary>
    /// Adds or revives one promotion line on the quote, priced as a negative amount, and returns
    /// the line save's result.
    /// </summary>
    [PBFunction("addpromotion", new string[] { "string", "string", "double", "string", "long", "string" }, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBInt addpromotion(PBString promotionid, PBString prodref, PBDouble discountvalue, PBString currency, PBLong quantity, PBString overwritedesc)
    {
        PBLong pbl_row = PBLong.DefaultValue;
        PBString pbstr_quoteno = PBString.DefaultValue;
        c__n_comdata_quoteline ln_comdata_quoteline = null;
        IPBValue[] lv_output;
        pbstr_quoteno = this.getitem(new PBInt(1), new PBString("quotehdr_quoteno"));
        // Looks for a deleted ('D') line of this quote carrying the same promotion id, retrying
        // until f_validateconnection accepts the connection, so a recalculated promotion reuses
        // its old line instead of adding another.
        do
        {
            lv_output = new IPBValue[] { pbl_row };
            PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select lineid  from dba.quotelne where quotelne.quoteno = ", "    and quotelne.promotionid = ", " and quotelne.statusflag ='D'    " }, new IPBValue[] { pbstr_quoteno, promotionid }), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), new IPBValue[] { pbstr_quoteno, promotionid }, lv_output, new PBDataType[] { PBDataType.Long }, ids_data.itr_object);
            pbl_row = (PBLong)lv_output[0];
        } while (!(bool)(c__f_validateconnection.f_validateconnection(ids_data.itr_object)));
        ln_comdata_quoteline = (c__n_comdata_quoteline)(c__n_comobj)PBSystemFunctions.PBCheckNull(this.getappobj().getcomobject(new PBString("quoteline"), new PBInt(2)));
        // A positive line id revives that line; otherwise a new line is started and tied to this
        // quote number.
        if (PBBoolean.op_True(pbl_row > new PBInt(0)))
        {
            ln_comdata_quoteline.load(pbl_row);
        }
        else
        {
            ln_comdata_quoteline.newrecord();
            ln_comdata_quoteline.setitem(new PBInt(1), new PBString("quotelne_quoteno"), pbstr_quoteno);
        }
        // The product is set before calculatedefaults so the defaults are computed for the
        // discount product; the promotion id is set afterwards and read back, and an empty
        // read-back returns -1 before anything is saved.
        ln_comdata_quoteline.setitem(new PBInt(1), new PBString("quotelne_cn_ref"), prodref);
        ln_comdata_quoteline.calculatedefaults(new PBInt(1));
        ln_comdata_quoteline.setitem(new PBInt(1), new PBString("quotelne_promotionid"), promotionid);
        if (PBBoolean.op_True(ln_comdata_quoteline.getitem(new PBInt(1), new PBString("quotelne_promotionid")) == new PBString("")))
        {
            this.getappobj().geterror().throwerror(new PBString("AddPromotion"), new PBString("The promotion id failed to set."));
            return new PBInt(-1);
        }
        // Status 'A' makes a revived line active again, so the line list and totals pick it up.
        ln_comdata_quoteline.setitem(new PBInt(1), new PBString("quotelne_statusflag"), new PBString("A"));
        // The discount is stored as a negative price in the promotion's currency: 5.5 becomes
        // "-5.5".
        ln_comdata_quoteline.setitemcurrency(new PBInt(1), new PBString("quotelne_fcurrprice"), PBSystemFunctions.String(discountvalue * new PBInt(-1)), currency, new PBInt(2), new PBInt(1));
        ln_comdata_quoteline.setitemquantity(new PBInt(1), new PBString("quotelne_qty"), PBSystemFunctions.String(quantity), new PBInt(2), new PBInt(1));
        if (PBBoolean.op_True(overwritedesc != new PBString("")))
        {
            ln_comdata_quoteline.setitem(new PBInt(1), new PBString("quotelne_desc"), overwritedesc);
        }
        // The save result is what calculatepromotions tests when applying overall promotions.
        return ln_comdata_quoteline.save(new PBBoolean(true));
    }

    /// <summary>
    /// Rebuilds every promotion line of the quote: marks the old ones deleted, applies line-level
    /// promotions, then applies overall promotions one at a time, recalculating and saving the
    /// header between steps. Returns 1, or -1 when an overall promotion cannot be applied.
    /// </summary>
    [PBFunction("calculatepromotions", new string[] { "long" }, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBInt calculatepromotions(PBLong row)
    {
        PBString pbstr_quoteno = PBString.DefaultValue;
        PBString pbstr_opco = PBString.DefaultValue;
        PBString pbstr_discount = PBString.DefaultValue;
        PBString pbstr_contno = PBString.DefaultValue;
        PBString pbstr_divnamecheck = PBString.DefaultValue;
        PBString pbstr_discountvalue = PBString.DefaultValue;
        PBString pbstr_discpercentage = PBString.DefaultValue;
        PBString pbstr_maxperorder = PBString.DefaultValue;
        PBString pbstr_minqty = PBString.DefaultValue;
        PBString pbstr_minvalue = PBString.DefaultValue;
        PBString pbstr_quantity = PBString.DefaultValue;
        PBString pbstr_spend = PBString.DefaultValue;
        PBString pbstr_discountproditem = PBString.DefaultValue;
        PBString pbstr_overwritedesc = PBString.DefaultValue;
        PBString pbstr_promotionid = PBString.DefaultValue;
        PBString pbstr_currency = PBString.DefaultValue;
        PBLong pbl_overallrows = PBLong.DefaultValue;
        PBLong pbl_quantity = PBLong.DefaultValue;
        PBLong pbl_discounttype = PBLong.DefaultValue;
        PBLong pbl_comborows = PBLong.DefaultValue;
        PBLong pbl_vd = PBLong.DefaultValue;
        PBLong pbl_comboprice = PBLong.DefaultValue;
        PBLong pbl_tempqty = PBLong.DefaultValue;
        PBLong pbl_comboqty = PBLong.DefaultValue;
        PBLong pbl_decimals = PBLong.DefaultValue;
        PBDouble pbdou_newvalue = PBDouble.DefaultValue;
        PBLong maxallowed = new PBLong(9999999);
        PBLong pbl_loopcount = PBLong.DefaultValue;
        c__n_ds ln_validdates = null;
        PBLong pbl_loop = PBLong.DefaultValue;
        c__n_ds ln_comboprices = null;
        PBLong pbl_overallloop = PBLong.DefaultValue;
        IPBValue[] lv_output;
        pbstr_quoteno = this.getitem(new PBInt(1), new PBString("quotehdr_quoteno"));
        pbstr_opco = this.getitem(new PBInt(1), new PBString("quotehdr_opco_code"));
        pbstr_contno = this.getitem(new PBInt(1), new PBString("quotehdr_contno"));
        // Every promotion line of the quote is first marked 'D'; addpromotion revives the ones
        // that still apply, so a promotion that no longer applies drops out. The update repeats
        // until f_validateconnection accepts the connection.
        do
        {
            PBSQL.Update(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string[] { "update dba.quotelne set statusflag ='D' where quoteno = ", " and promotionid is not null    " }, new IPBValue[] { pbstr_quoteno }), new IPBValue[] { pbstr_quoteno }, ids_data.itr_object);
            // The marking is committed here: the totals' line list retrieve that follows rolls the connection back
            // (of_saferetrieve), and each run would otherwise add its line promotions again beside the old ones.
            PBSQL.Commit(((PBSessionBase)PBSession.CurrentSession).RTThis, ids_data.itr_object);
        } while (!(bool)(c__f_validateconnection.f_validateconnection(ids_data.itr_object)));
        // Totals are recalculated and saved without the promotion lines, because the line list
        // only holds lines with status 'A'.
        this.calculatetotals(row);
        this.save(new PBBoolean(true));
        do
        {
            lv_output = new IPBValue[] { pbstr_divnamecheck };
            PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select divname  from dba.division,dba.contact    where contact.contno = ", " and division.divno = contact.divno    " }, new IPBValue[] { pbstr_contno }), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), new IPBValue[] { pbstr_contno }, lv_output, new PBDataType[] { PBDataType.String }, ids_data.itr_object);
            pbstr_divnamecheck = (PBString)lv_output[0];
        } while (!(bool)(c__f_validateconnection.f_validateconnection(ids_data.itr_object)));
        // The contact's division name picks the third retrieve argument: "2" when the name is
        // empty, "1" otherwise.
        if (PBBoolean.op_True(pbstr_divnamecheck == new PBString("")))
        {
            pbstr_discount = new PBString("2");
        }
        else
        {
            pbstr_discount = new PBString("1");
        }
        // A data store created here holds the rows of d_list_quotehdr_promos retrieved for quote
        // number, opco and that argument; each row is one line-level promotion to apply.
        ln_validdates = (c__n_ds)this.CreateInstance(typeof(c__n_ds), new object[0]);
        ln_validdates.DataObject = new PBString("d_list_quotehdr_promos");
        // The lists are bound with of_settransobject, which keeps the transaction as itr_object for
        // of_saferetrieve (with SetTrans alone it finds none and answers -3).
        ln_validdates.of_settransobject(ids_data.itr_object);
        ln_validdates.of_setbase(new PBBoolean(true));
        pbl_loopcount = (PBLong)of_saferetrieve_1_1875022546_1583897533(ln_validdates, (PBUnboundedAnyArray)(object)new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] { 1, 3 }, false), new PBString[] { pbstr_quoteno, pbstr_opco, pbstr_discount }).ToUnbounded(typeof(PBAny)));
        for (pbl_loop = new PBLong(1); PBBoolean.op_True(pbl_loop <= pbl_loopcount); pbl_loop += new PBLong(1))
        {
            // Each row's application count starts at the 9999999 ceiling and is cut by every limit
            // present: maxperorder, whole minqty groups in quantity, whole minvalue steps in
            // spend. With maxperorder 3, quantity 10, minqty 4, spend 250 and minvalue 100, the
            // count is min(3, 2, 2) = 2.
            pbl_overallrows = maxallowed;
            pbstr_maxperorder = ln_validdates.inv_base.of_getitem(pbl_loop, new PBString("maxperorder"));
            if (PBBoolean.op_True(pbstr_maxperorder != new PBString("")))
            {
                pbl_overallrows = (PBLong)PBSystemFunctions.Truncate((PBDecimal)PBSystemFunctions.Double(pbstr_maxperorder), new PBInt(0));
            }
            pbstr_quantity = ln_validdates.inv_base.of_getitem(pbl_loop, new PBString("quantity"));
            pbstr_minqty = ln_validdates.inv_base.of_getitem(pbl_loop, new PBString("minqty"));
            // A missing minqty counts as 1, so the quantity limit is always applied.
            if (PBBoolean.op_True(pbstr_minqty == new PBString("")))
            {
                pbstr_minqty = new PBString("1");
            }
            if (PBBoolean.op_True(pbstr_minqty != new PBString("")))
            {
                pbl_quantity = (PBLong)PBSystemFunctions.Truncate((PBDecimal)(PBSystemFunctions.Double(pbstr_quantity) / PBSystemFunctions.Double(pbstr_minqty)), new PBInt(0));
                if (PBBoolean.op_True(pbl_quantity < pbl_overallrows))
                {
                    pbl_overallrows = pbl_quantity;
                }
            }
            pbstr_spend = ln_validdates.inv_base.of_getitem(pbl_loop, new PBString("spend"));
            pbstr_minvalue = ln_validdates.inv_base.of_getitem(pbl_loop, new PBString("minvalue"));
            if (PBBoolean.op_True(pbstr_minvalue != new PBString("")))
            {
                pbl_quantity = (PBLong)PBSystemFunctions.Truncate((PBDecimal)(PBSystemFunctions.Double(pbstr_spend) / PBSystemFunctions.Double(pbstr_minvalue)), new PBInt(0));
                if (PBBoolean.op_True(pbl_quantity < pbl_overallrows))
                {
                    pbl_overallrows = pbl_quantity;
                }
            }
            // If no limit brought the count below the ceiling it becomes 1.
            if (PBBoolean.op_True(pbl_overallrows == maxallowed))
            {
                pbl_overallrows = new PBInt(1);
            }
            pbl_discounttype = PBSystemFunctions.Long(ln_validdates.inv_base.of_getitem(pbl_loop, new PBString("discounttype")));
            pbstr_discountproditem = ln_validdates.inv_base.of_getitem(pbl_loop, new PBString("discountproditem"));
            pbstr_overwritedesc = ln_validdates.inv_base.of_getitem(pbl_loop, new PBString("overwritedesc"));
            pbstr_promotionid = ln_validdates.inv_base.of_getitem(pbl_loop, new PBString("promotionid"));
            pbstr_currency = ln_validdates.inv_base.of_getitem(pbl_loop, new PBString("currency"));
            // Types 0 and 3 add a zero-value line with the count as quantity. Type 1 uses the
            // fixed discountvalue with the count as quantity or, without one, a percentage of
            // spend with quantity 1: spend 200 at 15 percent gives 30. Other types in this list
            // are skipped.
            if (PBBoolean.op_True(pbl_discounttype == new PBInt(0) | pbl_discounttype == new PBInt(3)))
            {
                this.addpromotion(pbstr_promotionid, pbstr_discountproditem, new PBInt(0), pbstr_currency, pbl_overallrows, pbstr_overwritedesc);
            }
            else if (PBBoolean.op_True(pbl_discounttype == new PBInt(1)))
            {
                pbstr_discountvalue = ln_validdates.inv_base.of_getitem(pbl_loop, new PBString("discountvalue"));
                if (PBBoolean.op_True(pbstr_discountvalue != new PBString("")))
                {
                    this.addpromotion(pbstr_promotionid, pbstr_discountproditem, PBSystemFunctions.Double(pbstr_discountvalue), pbstr_currency, pbl_overallrows, pbstr_overwritedesc);
                }
                else
                {
                    pbstr_discpercentage = ln_validdates.inv_base.of_getitem(pbl_loop, new PBString("discpercentage"));
                    if (PBBoolean.op_True(pbstr_discpercentage != new PBString("")))
                    {
                        pbdou_newvalue = PBSystemFunctions.Double(pbstr_spend) * (PBSystemFunctions.Double(pbstr_discpercentage) / new PBInt(100));
                        this.addpromotion(pbstr_promotionid, pbstr_discountproditem, pbdou_newvalue, pbstr_currency, new PBInt(1), pbstr_overwritedesc);
                    }
                }
            }
            else if (PBBoolean.op_True(pbl_discounttype == new PBInt(2)))
            {
                // Type 2 prices the free units: the quote's lines for this promotion are listed by
                // ascending price, and cheapestfreeqty times the count units are taken from the
                // cheapest up.
                ln_comboprices = (c__n_ds)this.CreateInstance(typeof(c__n_ds), new object[0]);
                ln_comboprices.DataObject = new PBString("d_list_quotelne_promos");
                ln_comboprices.of_settransobject(ids_data.itr_object);
                ln_comboprices.of_setbase(new PBBoolean(true));
                pbl_comborows = (PBLong)of_saferetrieve_1_1875022546_1583897533(ln_comboprices, (PBUnboundedAnyArray)(object)new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] { 1, 2 }, false), new PBString[] { pbstr_quoteno, pbstr_promotionid }).ToUnbounded(typeof(PBAny)));
                ln_comboprices.SetSort(new PBString("price asc"));
                ln_comboprices.Sort();
                pbl_comboprice = new PBInt(0);
                pbl_comboqty = PBSystemFunctions.Long(ln_validdates.inv_base.of_getitem(pbl_loop, new PBString("cheapestfreeqty"))) * pbl_overallrows;
                // With 3 free units and rows of qty 2 at 500 and qty 4 at 800, the first row adds
                // 1000 and leaves 1, the second adds 1 x 800, giving 1800; the loop stops at the
                // row that covers the remainder.
                for (pbl_vd = new PBLong(1); PBBoolean.op_True(pbl_vd <= pbl_comborows); pbl_vd += new PBLong(1))
                {
                    pbl_tempqty = PBSystemFunctions.Long(ln_comboprices.inv_base.of_getitem(pbl_vd, new PBString("qty")));
                    if (PBBoolean.op_True(pbl_tempqty < pbl_comboqty))
                    {
                        pbl_comboprice += PBSystemFunctions.Long(ln_comboprices.inv_base.of_getitem(pbl_vd, new PBString("fcurrprice"))) * pbl_tempqty;
                        pbl_comboqty -= pbl_tempqty;
                    }
                    else
                    {
                        pbl_comboprice += PBSystemFunctions.Long(ln_comboprices.inv_base.of_getitem(pbl_vd, new PBString("fcurrprice"))) * pbl_comboqty;
                        break;
                    }
                }
                do
                {
                    lv_output = new IPBValue[] { pbl_decimals };
                    // The promotion currency's decimals turn the minor-unit sum into a price: 1800
                    // with 2 decimals is 18, added as a single line.
                    PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select fcurrdec  from dba.fcurrency where fcurrency.fcurrcode = ", "    and fcurrency.opco_code = ", " " }, new IPBValue[] { pbstr_currency, pbstr_opco }), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), new IPBValue[] { pbstr_currency, pbstr_opco }, lv_output, new PBDataType[] { PBDataType.Long }, ids_data.itr_object);
                    pbl_decimals = (PBLong)lv_output[0];
                } while (!(bool)(c__f_validateconnection.f_validateconnection(ids_data.itr_object)));
                pbdou_newvalue = PBSystemFunctions.Double(pbl_comboprice) / PBSystemFunctions.Pow((PBDouble)new PBInt(10), (PBDouble)pbl_decimals);
                this.addpromotion(pbstr_promotionid, pbstr_discountproditem, pbdou_newvalue, pbstr_currency, new PBInt(1), pbstr_overwritedesc);
            }
        }
        // Line promotions are totalled and saved before the overall list is retrieved, so overall
        // promotions see the figures after line discounts.
        this.calculatetotals(new PBInt(1));
        this.save(new PBBoolean(true));
        // The same data store is reused for the overall list; changing DataObject drops its
        // transaction binding, so it is bound again before retrieving.
        ln_validdates.DataObject = new PBString("d_list_quotehdr_promosoverall");
        ln_validdates.of_settransobject(ids_data.itr_object);
        ln_validdates.of_setbase(new PBBoolean(true));
        pbl_loopcount = (PBLong)of_saferetrieve_1_1875022546_1583897533(ln_validdates, (PBUnboundedAnyArray)(object)new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] { 1, 3 }, false), new PBString[] { pbstr_quoteno, pbstr_opco, pbstr_discount }).ToUnbounded(typeof(PBAny)));
        pbl_overallloop = new PBInt(0);
        // Overall promotions are applied one at a time from row 1 of a fresh retrieve, always with
        // quantity 1; unlike the line loop, a failed add, a type 1 row without value or
        // percentage, or an unknown type raises an error and returns -1.
        while (PBBoolean.op_True(pbl_loopcount > new PBInt(0)))
        {
            pbl_overallloop += new PBLong(1);
            pbl_discounttype = PBSystemFunctions.Long(ln_validdates.inv_base.of_getitem(new PBInt(1), new PBString("discounttype")));
            pbstr_discountproditem = ln_validdates.inv_base.of_getitem(new PBInt(1), new PBString("discountproditem"));
            pbstr_overwritedesc = ln_validdates.inv_base.of_getitem(new PBInt(1), new PBString("overwritedesc"));
            pbstr_promotionid = ln_validdates.inv_base.of_getitem(new PBInt(1), new PBString("promotionid"));
            pbstr_currency = ln_validdates.inv_base.of_getitem(new PBInt(1), new PBString("currency"));
            pbstr_spend = ln_validdates.inv_base.of_getitem(new PBInt(1), new PBString("spend"));
            if (PBBoolean.op_True(pbl_discounttype == new PBInt(0) | pbl_discounttype == new PBInt(3)))
            {
                if (PBBoolean.op_True(this.addpromotion(pbstr_promotionid, pbstr_discountproditem, new PBInt(0), pbstr_currency, new PBInt(1), pbstr_overwritedesc) < new PBInt(1)))
                {
                    this.getappobj().geterror().throwerror(new PBString("CalculatePromotions"), new PBString("Unable to add promotion (id ") + pbstr_promotionid + new PBString("), unable to continue"));
                    return new PBInt(-1);
                }
            }
            else if (PBBoolean.op_True(pbl_discounttype == new PBInt(1)))
            {
                pbstr_discountvalue = ln_validdates.inv_base.of_getitem(new PBInt(1), new PBString("discountvalue"));
                if (PBBoolean.op_True(pbstr_discountvalue != new PBString("")))
                {
                    if (PBBoolean.op_True(this.addpromotion(pbstr_promotionid, pbstr_discountproditem, PBSystemFunctions.Double(pbstr_discountvalue), pbstr_currency, new PBInt(1), pbstr_overwritedesc) < new PBInt(1)))
                    {
                        this.getappobj().geterror().throwerror(new PBString("CalculatePromotions"), new PBString("Unable to add promotion (id ") + pbstr_promotionid + new PBString("), unable to continue"));
                        return new PBInt(-1);
                    }
                }
                else
                {
                    pbstr_discpercentage = ln_validdates.inv_base.of_getitem(new PBInt(1), new PBString("discpercentage"));
                    if (PBBoolean.op_True(pbstr_discpercentage != new PBString("")))
                    {
                        pbdou_newvalue = PBSystemFunctions.Double(pbstr_spend) * (PBSystemFunctions.Double(pbstr_discpercentage) / new PBInt(100));
                        if (PBBoolean.op_True(this.addpromotion(pbstr_promotionid, pbstr_discountproditem, pbdou_newvalue, pbstr_currency, new PBInt(1), pbstr_overwritedesc) < new PBInt(1)))
                        {
                            this.getappobj().geterror().throwerror(new PBString("CalculatePromotions"), new PBString("Unable to add promotion (id ") + pbstr_promotionid + new PBString("), unable to continue"));
                            return new PBInt(-1);
                        }
                    }
                    else
                    {
                        this.getappobj().geterror().throwerror(new PBString("CalculatePromotions"), new PBString("Discount with no value figure found (id ") + pbstr_promotionid + new PBString("), unable to continue"));
                        return new PBInt(-1);
                    }
                }
            }
            else
            {
                this.getappobj().geterror().throwerror(new PBString("CalculatePromotions"), new PBString("Unrecognised overall promotion found (id ") + pbstr_promotionid + new PBString("), unable to continue"));
                return new PBInt(-1);
            }
            // After each application the totals are recalculated and saved, so the next retrieve
            // runs against the quote as it now stands.
            this.calculatetotals(new PBInt(1));
            this.save(new PBBoolean(true));
            // The counter stops a list that keeps returning rows: once more than 100 overall
            // promotions have been applied the method returns -1.
            if (PBBoolean.op_True(pbl_overallloop > new PBInt(100)))
            {
                this.getappobj().geterror().throwerror(new PBString("CalculatePromotions"), new PBString("Infinite promotion loop detected, aborting.  Over 100 promotions have been applied."));
                return new PBInt(-1);
            }
            // A promotion with stopapplyingoverall "1" ends the loop after itself; otherwise the
            // list is retrieved again and the loop continues while it returns rows.
            if (PBBoolean.op_True(ln_validdates.inv_base.of_getitem(new PBInt(1), new PBString("stopapplyingoverall")) == new PBString("1")))
            {
                pbl_loopcount = new PBInt(0);
            }
            else
            {
                pbl_loopcount = (PBLong)of_saferetrieve_1_1875022546_1583897533(ln_validdates, (PBUnboundedAnyArray)(object)new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] { 1, 3 }, false), new PBString[] { pbstr_quoteno, pbstr_opco, pbstr_discount }).ToUnbounded(typeof(PBAny)));
            }
        }
        return new PBInt(1);
    }

    /// <summary>
    /// Validates every active line of the quote, optionally saving each one, and returns a combined
    /// status with messages appended to as_errorlist.
    /// </summary>
    [PBFunction("validate", new string[] { "ref string", "boolean" }, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBInt validate_2_345252223([PBArrayAttribute(typeof(PBString))] ref PBArray as_errorlist, PBBoolean ab_allowchange)
    {
        PBInt pbi_rtncde = PBInt.DefaultValue;
        PBInt pbi_row = PBInt.DefaultValue;
        PBInt pbi_check = PBInt.DefaultValue;
        PBLong quoteno = PBLong.DefaultValue;
        PBLong pbl_detaillineid = PBLong.DefaultValue;
        c__n_comdata_quoteline ln_quoteline = null;
        // Each line in the refreshed list is loaded by its lineid into one reused line object and
        // validated there.
        in_quotelinelist = this.getquotelinelistobject();
        ln_quoteline = (c__n_comdata_quoteline)this.CreateInstance(typeof(c__n_comdata_quoteline), new object[0]);
        quoteno = (PBLong)this.getitemnumber(new PBInt(1), new PBString("quotehdr_quoteno"));
        for (pbi_row = new PBInt(1); PBBoolean.op_True(pbi_row <= (PBInt)in_quotelinelist.rowcount()); pbi_row += new PBInt(1))
        {
            pbl_detaillineid = (PBLong)in_quotelinelist.getitemnumber(pbi_row, new PBString("quotelne_lineid"));
            pbi_check = (PBInt)ln_quoteline.load(pbl_detaillineid);
            if (PBBoolean.op_True(pbi_check == new PBInt(1)))
            {
                pbi_check = validate_2_345252223_2_n_comda1028001919(ln_quoteline, ref as_errorlist, ab_allowchange);
                if (PBBoolean.op_True(ab_allowchange))
                {
                    // When changes are allowed, each loaded line is saved whatever its validation
                    // result.
                    ln_quoteline.save(new PBBoolean(true));
                }
            }
            else
            {
                // A line that fails to load scores -2, and the message names its position in the
                // list rather than its line id.
                pbi_check = new PBInt(-2);
                as_errorlist[as_errorlist.Extend((int)(PBSystemFunctions.UpperBound(as_errorlist) + new PBInt(1)))] = new PBString("Unable to load quoteline number ") + PBSystemFunctions.String(pbi_row) + new PBString(" on quote number ") + PBSystemFunctions.String(quoteno) + new PBString(".");
            }
            // The result keeps the worst outcome: any negative check lower than the current result
            // replaces it, and 1 replaces only the initial 0. Checks 1, -2, -1 give 1, then -2,
            // and -1 leaves -2; an empty list returns 0, and positive checks other than 1 change
            // nothing.
            if (PBBoolean.op_True(pbi_check == new PBInt(1) & pbi_rtncde == new PBInt(0) | (PBLong)pbi_check < new PBInt(0) & (PBLong)pbi_rtncde > (PBLong)pbi_check))
            {
                pbi_rtncde = pbi_check;
            }
        }
        return pbi_rtncde;
    }

    /// <summary>
    /// Recalculates VAT and tax on every active line of the quote; returns 1.
    /// </summary>
    [PBFunction("calculatetax", new string[] { "boolean" }, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBInt calculatetax(PBBoolean resettaxcode)
    {
        c__n_comlist_quoteline q_headerlinelist = null;
        c__n_comdata_quoteline q_headerline = null;
        PBLong row = PBLong.DefaultValue;
        PBLong l_id = PBLong.DefaultValue;
        // Each line is reloaded by lineid, gets its VAT percentage recalculated with resettaxcode
        // passed through, its tax for row 1 recalculated, and is saved; the results of those calls
        // do not affect the 1 returned, and the row count is re-read on every pass.
        q_headerlinelist = this.getquotelinelistobject();
        q_headerline = this.getappobj().getobjectfactory().getquoteline();
        row = new PBInt(1);
        while (PBBoolean.op_True(row <= q_headerlinelist.rowcount()))
        {
            l_id = PBSystemFunctions.Long(q_headerlinelist.getitem(row, new PBString("quotelne_lineid")));
            q_headerline.load(l_id);
            q_headerline.calculatevatpercentage(resettaxcode);
            q_headerline.calculatetax(new PBInt(1));
            q_headerline.save(new PBBoolean(true));
            row += new PBLong(1);
        }
        return new PBInt(1);
    }

    [PBEvent("create")]
    public override void create()
    {
        base.create();
    }

    [PBEvent("destroy")]
    public override void destroy()
    {
        base.destroy();
    }

    [PBEventToken(PBEventTokens.pbm_constructor)]
    [PBEvent("constructor")]
    public override PBLong constructor()
    {
        base.constructor();
        // Binds the data store to the quote header object and sets is_maintablename, which
        // setprimarykey uses to draw the next quote number.
        ids_data.DataObject = new PBString("d_detail_quotehdr");
        is_maintablename = new PBString("quotehdr");
        return new PBLong(0);
    }

    public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
    {
        // Copies the arguments into a fresh unbounded any array before calling the data store's
        // of_saferetrieve, and returns that result unchanged.
        PBArray pbv_args = new PBUnboundedAnyArray();
        pbv_args.AssignFrom(args);
        PBInt rtn_value = this__object.of_saferetrieve_1_1875022546(pbv_args);
        return rtn_value;
    }

    public PBInt validate_2_345252223_2_n_comda1028001919(c__n_comdata_quoteline this__object, ref PBArray as_errorlist, PBBoolean ab_allowchange)
    {
        // Forwards to the line's own validate; as_errorlist is passed by reference, so messages
        // the line adds appear in the caller's array.
        PBInt rtn_value = this__object.validate_2_345252223(ref as_errorlist, ab_allowchange);
        return rtn_value;
    }

    public c__n_intdata_quote()
    {
        this._init();
    }

    public static explicit operator c__n_intdata_quote(PBAny v)
    {
        // An unbounded any array is unpacked into a new quote object, returned only when
        // FromUnboundedAnyArray reports a positive result and null otherwise; any other value is
        // cast directly, which throws if it is not this type.
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value;
            c__n_intdata_quote n_intdata_quote = new c__n_intdata_quote();
            if (n_intdata_quote.FromUnboundedAnyArray(a) > 0)
            {
                return n_intdata_quote;
            }
            else
            {
                return null;
            }
        }
        else
        {
            return (c__n_intdata_quote)v.Value;
        }
    }
}
