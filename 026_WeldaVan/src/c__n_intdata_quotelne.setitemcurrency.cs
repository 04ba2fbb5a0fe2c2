/*
 * Writes currency amounts into row 1 of the quotation line. Each amount is stored as a
 * base-currency string and, where the quote header has a foreign currency, as a foreign-currency
 * string, and tax is then recalculated. setitemcurrency checks the column and reads settings from
 * the header through getquoteheaderobject. It may look up another currency's rate in the database,
 * converts with the row's currency object, and writes the results through setitem. The setitem
 * override recalculates the VAT percentage and tax, but the tax step is skipped while
 * ib_calculatetax is false, and setitemcurrency clears that flag for its whole run. Each
 * get...object method creates its helper through the application's object factory when needed and
 * reloads it only when the helper is empty or its first-row keys no longer match this line; when
 * the line has no rows, the helper is cleared instead.
 */
using System;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Databinding;
using Sybase.PowerBuilder.Win;

internal partial class c__n_intdata_quotelne : c__n_internaldataobj_detail {
    /// <summary>
    /// Returns -1 for an unsupported column, a missing quote number or an empty base result. For
    /// the tax column it returns 1; otherwise it returns the result of calculatetax. The column
    /// name is lowercased and the currency code uppercased first, so their case does not matter.
    /// </summary>
    [PBFunction("setitemcurrency", new string[] {"long", "string", "string", "string", "integer", "integer"}, PBModifier.None, PBFunctionType.Function)]
    public virtual PBInt setitemcurrency(PBLong row, PBString column, PBString currencyvalue, PBString currencycode, PBInt formatstyle, PBInt roundingstyle) {
        PBString value = PBString.DefaultValue;
        PBString lcurr_base = PBString.DefaultValue;
        PBString lstr_reference = PBString.DefaultValue;
        PBString lcurr_foreign = PBString.DefaultValue;
        PBString lstr_currencyvalues = PBString.DefaultValue;
        PBString lstr_currencyvaluef = PBString.DefaultValue;
        PBInt li_sellroundingstyle = PBInt.DefaultValue;
        PBInt li_tempfdecimals = PBInt.DefaultValue;
        PBInt li_costroundingstyle = PBInt.DefaultValue;
        PBInt li_purchasecostroundingstyle = PBInt.DefaultValue;
        PBInt li_roundingmethod = PBInt.DefaultValue;
        PBLong rate = PBLong.DefaultValue;
        PBLong lul_multiplier = PBLong.DefaultValue;
        PBLong decimals = PBLong.DefaultValue;
        PBString lstr_purchasecurrency = PBString.DefaultValue;
        try {
            // Blocks the tax recalculation that setitem would start for each price write, so the
            // method ends with one calculatetax call; the finally block turns it back on.
            ib_calculatetax = new PBBoolean(false);
            column = PBSystemFunctions.Lower(column);
            currencycode = PBSystemFunctions.Upper(currencycode);
            if ((bool) (column != new PBString("quotelne_price") & column != new PBString("quotelne_costprice")
                                               & column != new PBString("quotelne_fcurrprice")
                                               & column != new PBString("quotelne_taxvalue")
                                               & column != new PBString("quotelne_purchasecost"))) {
                getappobj().geterror().throwerror(new PBString("Currency"), new PBString("Invalid column for the SetItemCurrency() Function."));
                return new PBInt(-1);
            }

            // The quote number is read from row 1, whatever row was passed.
            lstr_reference = getitem(new PBInt(1), new PBString("quotelne_quoteno"));

            if ((bool) (lstr_reference == new PBString(""))) {
                getappobj().geterror().throwerror(new PBString("Currency"), new PBString("The quotation number has not been set for this quotation line."));
                return new PBInt(-1);
            }

            // value holds the operating company code and is used as the opco key in the rate query
            // below.
            value = getquoteheaderobject().getitem(new PBInt(1), new PBString("quotehdr_opco_code"));

            PBSystemFunctions.Long(lstr_reference);

            lcurr_foreign = getquoteheaderobject().getitem(new PBInt(1), new PBString("quotehdr_fcurr"));

            // A null foreign currency becomes the empty string, so every later "> ''" test treats
            // it as having no foreign currency.
            if ((bool) PBSystemFunctions.IsNull(lcurr_foreign)) {
                lcurr_foreign = new PBString("");
            }

            // This is the only item read from the row argument; it is trimmed and uppercased so it
            // can be compared with the uppercased currencycode.
            lstr_purchasecurrency = PBSystemFunctions.Upper(PBSystemFunctions.Trim(getitem(row, new PBString("quotelne_purchasecurrency"))));

            // Decimal settings are stored as strings on row 1 and converted with Integer.
            li_sellroundingstyle = PBSystemFunctions.Integer(getitem(new PBInt(1), new PBString("quotelne_selldecimals")));
            li_costroundingstyle = PBSystemFunctions.Integer(getitem(new PBInt(1), new PBString("quotelne_costdecimals")));
            li_purchasecostroundingstyle = PBSystemFunctions.Integer(getitem(new PBInt(1), new PBString("quotelne_purchasecostdecimals")));

            // With a foreign currency, decimals is used for the base string and li_tempfdecimals
            // for the foreign string; li_tempfdecimals starts from the header's foreign decimals.
            if ((bool) (lcurr_foreign > new PBString(""))) {
                lcurr_base = getquoteheaderobject().getitem(new PBInt(1), new PBString("quotehdr_fdecimals"));

                li_tempfdecimals = PBSystemFunctions.Integer(lcurr_base);

                // Cost columns use the line's cost decimals for the base string. If the amount is
                // in the line's own purchase currency, the foreign string uses the purchase-cost
                // decimals instead.
                if ((bool) (column == new PBString("quotelne_costprice") | column == new PBString("quotelne_purchasecost"))) {
                    decimals = li_costroundingstyle;

                    if ((bool) (currencycode == lstr_purchasecurrency)) {
                        li_tempfdecimals = li_purchasecostroundingstyle;
                    }

                }
                else {
                    decimals = li_sellroundingstyle;
                }

                // Tax is always rounded to 2 decimals on the base side, whatever was chosen above.
                if ((bool) (column == new PBString("quotelne_taxvalue"))) {
                    decimals = new PBInt(2);
                }

                // For price columns, header rounding method 2 makes the foreign string use the
                // sell decimals instead of the header's foreign decimals.
                if ((bool) (column == new PBString("quotelne_price") | column == new PBString("quotelne_fcurrprice"))) {
                    li_roundingmethod = getquoteheaderobject().getitemnumber(new PBInt(1), new PBString("fcurrency_roundingmethod"));

                    if ((bool) (li_roundingmethod == new PBInt(2))) {
                        li_tempfdecimals = li_sellroundingstyle;
                    }

                }

                // The header's rate and multiplier become the conversion; the lookup below can
                // replace them when the amount is in a third currency.
                lul_multiplier = PBSystemFunctions.Long(getquoteheaderobject().getitem(new PBInt(1), new PBString("quotehdr_fmult")));
                rate = PBSystemFunctions.Long(getquoteheaderobject().getitem(new PBInt(1), new PBString("quotehdr_frate")));


            }
            else {
                // Without a foreign currency, the foreign string uses 2 decimals unless
                // purchase-cost decimals apply, and the header rate is not read.
                li_tempfdecimals = new PBInt(2);

                if ((bool) (column == new PBString("quotelne_costprice") | column == new PBString("quotelne_purchasecost"))) {
                    decimals = li_costroundingstyle;

                    if ((bool) (currencycode == lstr_purchasecurrency)) {
                        li_tempfdecimals = li_purchasecostroundingstyle;
                    }

                }
                else {
                    decimals = li_sellroundingstyle;
                }

                if ((bool) (column == new PBString("quotelne_taxvalue"))) {
                    decimals = new PBInt(2);
                }

            }

            // A code that is neither base (empty) nor the quote's foreign currency takes its rate
            // and multiplier from dba.fcurrency for this operating company, overwriting the header
            // values.
            if ((bool) (currencycode != new PBString("") & currencycode != lcurr_foreign)) {
                // The select runs again for as long as f_validateconnection returns false for the
                // same transaction object.
                do {
                    IPBValue[] _rt_refs = new IPBValue[2];
                    _rt_refs[0] = rate;
                    _rt_refs[1] = lul_multiplier;
                    nint _rt_This = PBSession.CurrentSession.RTThis;
                    string[] _rt_strs = {
                                            "select fcurrrate,fcurrmult  from dba.fcurrency    " + "where opco_code = ",
                                            " and fcurrcode = ",
                                            "    "
                                        };
                    IPBValue[] _rt_objs = {
                                              value,
                                              currencycode
                                          };
                    DBStatement _rt_stmt = new DBStatement(_rt_strs, _rt_objs);
                    DBOutputVarInfo[] _rt_outs = {
                                                     new DBOutputVarInfo(false),
                                                     new DBOutputVarInfo(false)
                                                 };
                    _rt_stmt = new DBStatement(_rt_stmt, _rt_outs);
                    IPBValue[] _rt_args = {
                                              value,
                                              currencycode
                                          };
                    IPBValue[] _rt_inouts = _rt_refs;
                    PBDataType[] _rt_types = {
                                                 PBDataType.Long,
                                                 PBDataType.Long
                                             };
                    PBSQL.Select(_rt_This, _rt_stmt, _rt_args, _rt_inouts, _rt_types, ids_data.itr_object);
                    // The query writes its outputs into _rt_refs, so the two locals must be copied
                    // back from the array.
                    rate = (PBLong) _rt_refs[0];
                    lul_multiplier = (PBLong) _rt_refs[1];
                } while ((bool) !c__f_validateconnection.f_validateconnection(ids_data.itr_object));
            }

            // The currency object comes from the row argument, while the results below are written
            // to row 1.
            c__n_com_currencyvalue lc_currency = getcurrencyobject(row);

            // The amount is in base currency. It is set while the rate is 1 and the base decimals
            // apply, and read back as the base string. The same object then gets the scaled rate
            // and foreign decimals and is read again for the foreign string. This order decides
            // which side the entered value belongs to.
            if ((bool) (currencycode == new PBString(""))) {
                lc_currency.setbaseconversionrate(new PBInt(1), new PBBoolean(true));

                lc_currency.setcurrencydecimals(decimals);
                lc_currency.setcurrencyvalue(currencyvalue, formatstyle, roundingstyle);

                lstr_currencyvalues = lc_currency.getcurrencyvalue(new PBInt(0), roundingstyle, new PBBoolean(false));

                // The stored rate is scaled by 0.0001, so 12500 gives 1.25; the boolean passed is
                // true only when the multiplier is exactly 1.
                lc_currency.setbaseconversionrate((rate * new PBDecimal(0.0001m)).ToPBDecimal(-1), lul_multiplier == new PBInt(1));

                lc_currency.setcurrencydecimals(li_tempfdecimals);

                lstr_currencyvaluef = lc_currency.getcurrencyvalue(new PBInt(0), roundingstyle, new PBBoolean(false));

            }
            else {
                // This is the mirror of the branch above. The value is set under the foreign or
                // looked-up rate and decimals, giving the foreign string, then read again at rate
                // 1 with base decimals for the base string.
                lc_currency.setbaseconversionrate((rate * new PBDecimal(0.0001m)).ToPBDecimal(-1), lul_multiplier == new PBInt(1));

                lc_currency.setcurrencydecimals(li_tempfdecimals);

                lc_currency.setcurrencyvalue(currencyvalue, formatstyle, roundingstyle);

                lstr_currencyvaluef = lc_currency.getcurrencyvalue(new PBInt(0), roundingstyle, new PBBoolean(false));

                lc_currency.setbaseconversionrate(new PBInt(1), new PBBoolean(true));

                lc_currency.setcurrencydecimals(decimals);

                lstr_currencyvalues = lc_currency.getcurrencyvalue(new PBInt(0), roundingstyle, new PBBoolean(false));
            }

            // An empty base string writes nothing and returns -1.
            if ((bool) (lstr_currencyvalues > new PBString(""))) {
                // A cost entry always updates quotelne_costprice with the base value. A base entry
                // clears the purchase currency and copies the base value and cost decimals into
                // the purchase columns. A coded entry keeps the code, the foreign string and the
                // decimals used for it.
                if ((bool) (column == new PBString("quotelne_costprice") | column == new PBString("quotelne_purchasecost"))) {
                    setitem(new PBInt(1), new PBString("quotelne_costprice"), lstr_currencyvalues);

                    if ((bool) (currencycode == new PBString(""))) {
                        setitem(new PBInt(1), new PBString("quotelne_purchasecurrency"), new PBString(""));
                        setitem(new PBInt(1), new PBString("quotelne_purchasecost"), lstr_currencyvalues);

                        setitem(new PBInt(1), new PBString("quotelne_purchasecostdecimals"), PBSystemFunctions.String(li_costroundingstyle));
                    }
                    else {
                        setitem(new PBInt(1), new PBString("quotelne_purchasecurrency"), currencycode);
                        setitem(new PBInt(1), new PBString("quotelne_purchasecost"), lstr_currencyvaluef);

                        setitem(new PBInt(1), new PBString("quotelne_purchasecostdecimals"), PBSystemFunctions.String(li_tempfdecimals));
                    }
                }
                else {
                    // A price or tax entered in a third currency is not stored in that currency.
                    // Its base value is read again with arguments 1 and 1, then passed back into
                    // this method with an empty code and format style 1, and that call does all
                    // the writing. Example: for a quote in USD, a price given in GBP is converted
                    // to base and then stored as base and USD.
                    if ((bool) (currencycode > new PBString("") & currencycode != lcurr_foreign)) {
                        lstr_currencyvalues = lc_currency.getcurrencyvalue(new PBInt(1), new PBInt(1), new PBBoolean(false));
                        return setitemcurrency(row, column, lstr_currencyvalues, new PBString(""), new PBInt(1), roundingstyle);
                    }
                }

                // Both price columns store the base value in quotelne_price. The foreign price and
                // its decimals are written only when the quote has a foreign currency. Writing
                // quotelne_price does not trigger tax here because ib_calculatetax is false.
                if ((bool) (column == new PBString("quotelne_price") | column == new PBString("quotelne_fcurrprice"))) {
                    setitem(new PBInt(1), new PBString("quotelne_price"), lstr_currencyvalues);

                    if ((bool) (lcurr_foreign > new PBString(""))) {
                        setitem(new PBInt(1), new PBString("quotelne_fcurrprice"), lstr_currencyvaluef);

                        setitem(new PBInt(1), new PBString("quotelne_fselldecimals"), PBSystemFunctions.String(li_tempfdecimals));
                    }
                }

                // The tax value is stored once: in foreign currency when the quote has one,
                // otherwise in base. It returns without recalculating tax.
                if ((bool) (column == new PBString("quotelne_taxvalue"))) {
                    if ((bool) (lcurr_foreign > new PBString(""))) {
                        setitem(new PBInt(1), new PBString("quotelne_taxvalue"), lstr_currencyvaluef);
                    }
                    else {
                        setitem(new PBInt(1), new PBString("quotelne_taxvalue"), lstr_currencyvalues);
                    }

                    return new PBInt(1);
                }

                // Cost and price writes end with a single tax recalculation on row 1, and its
                // result is returned.
                return calculatetax(new PBInt(1));
            }

            return new PBInt(-1);
        }
        catch (DivideByZeroException ex) {
            // Each caught .NET exception is reported as the matching PowerBuilder runtime error.
            PBRuntimeError.Throw(RuntimeErrorCode.DivideByZero);
            throw new Exception();
        }
        catch (NullReferenceException ex) {
            PBRuntimeError.Throw(RuntimeErrorCode.NullObjectReference);
            throw new Exception();
        }
        catch (IndexOutOfRangeException ex) {
            PBRuntimeError.Throw(RuntimeErrorCode.ArrayBounds);
            throw new Exception();
        }
        finally {
            // The flag is restored on every exit path, including early returns, exceptions and the
            // return through the recursive call.
            ib_calculatetax = new PBBoolean(true);
        }
    }

    /// <summary>
    /// The base setitem result is returned unchanged, and the side effects below run whatever that
    /// result is. Changing the tax code recalculates the VAT percentage. Changing the discount or
    /// price recalculates tax only while ib_calculatetax is true.
    /// </summary>
    [PBFunction("setitem", new string[] {"long", "string", "string"}, PBModifier.None, PBFunctionType.Function)]
    public override PBInt setitem(PBLong row, PBString column, PBString value) {
        PBInt li_return = PBInt.DefaultValue;
        li_return = base.setitem(row, column, value);

        if ((bool) (column == new PBString("quotelne_taxcode"))) {
            calculatevatpercentage(new PBBoolean(false));
        }

        if ((bool) (column == new PBString("quotelne_discount") | column == new PBString("quotelne_price")) && (bool) ib_calculatetax) {
            calculatetax(new PBInt(1));
        }

        return li_return;
    }

    /// <summary>
    /// Returns the stock-by-warehouse helper keyed by operating company, the line's cn_ref and its
    /// warehouse code. The operating company is read through getquoteheaderobject, which may reload
    /// the header first.
    /// </summary>
    [PBFunction("getstockbywarehouseobject", new string[] {}, PBModifier.Private, PBFunctionType.Function)]
    public virtual c__n_comdata_stockbywarehouse getstockbywarehouseobject() {
        PBString lcurr_base = PBString.DefaultValue;
        PBString lstr_reference = PBString.DefaultValue;
        PBString value = PBString.DefaultValue;
        if ((bool) !PBSystemFunctions.IsValid(io_stockbywarehouse)) {
            io_stockbywarehouse = getappobj().getobjectfactory().getstockbywarehouse();
        }

        if ((bool) (rowcount() > new PBInt(0))) {
            lcurr_base = getquoteheaderobject().getitem(new PBInt(1), new PBString("quotehdr_opco_code"));
            lstr_reference = getitem(new PBInt(1), new PBString("quotelne_cn_ref"));
            value = getitem(new PBInt(1), new PBString("quotelne_warehousecode"));

            // An empty helper is always loaded. A filled one is reloaded only when any of the
            // three keys in its first row differs.
            if ((bool) (io_stockbywarehouse.rowcount() < new PBInt(1))) {
                io_stockbywarehouse.load(lcurr_base, lstr_reference, value);
            }
            else {
                if ((bool) (io_stockbywarehouse.getitem(new PBInt(1), new PBString("stockbywarehouse_stockref")) != lstr_reference |
                            io_stockbywarehouse.getitem(new PBInt(1), new PBString("stockbywarehouse_opco")) != lcurr_base |
                            io_stockbywarehouse.getitem(new PBInt(1), new PBString("stockbywarehouse_warehousecode")) != value)) {
                    io_stockbywarehouse.load(lcurr_base, lstr_reference, value);
                }
            }
        }
        else {
            // If the line has no rows, the helper is emptied but still returned.
            io_stockbywarehouse.cleardata();
        }

        return io_stockbywarehouse;
    }

    /// <summary>
    /// Returns the product-item helper keyed by the line's cn_ref and the header's operating
    /// company, reloaded only when either key in its first row differs.
    /// </summary>
    [PBFunction("getproditemobject", new string[] {}, PBModifier.Private, PBFunctionType.Function)]
    public virtual c__n_comdata_proditem getproditemobject() {
        PBString lstr_reference = PBString.DefaultValue;
        PBString value = PBString.DefaultValue;
        if ((bool) !PBSystemFunctions.IsValid(in_proditem_offline)) {
            in_proditem_offline = getappobj().getobjectfactory().getproditem();
        }

        if ((bool) (rowcount() > new PBInt(0))) {
            lstr_reference = getitem(new PBInt(1), new PBString("quotelne_cn_ref"));
            value = getquoteheaderobject().getitem(new PBInt(1), new PBString("quotehdr_opco_code"));

            if ((bool) (in_proditem_offline.rowcount() < new PBInt(1))) {
                in_proditem_offline.load(value, lstr_reference);
            }
            else {
                if ((bool) (in_proditem_offline.getitem(new PBInt(1), new PBString("proditem_prodref")) != lstr_reference |
                            in_proditem_offline.getitem(new PBInt(1), new PBString("proditem_opco_code")) != value)) {
                    in_proditem_offline.load(value, lstr_reference);
                }
            }
        }
        else {
            in_proditem_offline.cleardata();
        }

        return in_proditem_offline;
    }

    /// <summary>
    /// Returns the header object for this line's quote number. Every header read in setitemcurrency
    /// goes through here, so each one re-checks the cache and may reload it.
    /// </summary>
    [PBFunction("getquoteheaderobject", new string[] {}, PBModifier.None, PBFunctionType.Function)]
    public virtual c__n_comdata_quote getquoteheaderobject() {
        PBLong lul_quoteno = PBLong.DefaultValue;
        if ((bool) !PBSystemFunctions.IsValid(in_quotehdr)) {
            in_quotehdr = getappobj().getobjectfactory().getquote();
        }

        if ((bool) (rowcount() > new PBInt(0))) {
            lul_quoteno = PBSystemFunctions.Long(getitem(new PBInt(1), new PBString("quotelne_quoteno")));

            if ((bool) (in_quotehdr.rowcount() < new PBInt(1))) {
                in_quotehdr.load(lul_quoteno);
            }
            else {
                // The raw item values are compared for staleness, while load receives the quote
                // number converted with Long.
                if ((bool) (in_quotehdr.getitem(new PBInt(1), new PBString("quotehdr_quoteno")) != getitem(new PBInt(1), new PBString("quotelne_quoteno")))) {
                    in_quotehdr.load(lul_quoteno);
                }
            }
        }
        else {
            in_quotehdr.cleardata();
        }

        return in_quotehdr;
    }

    /// <summary>
    /// Returns the sales-ledger helper keyed by the header's operating company and default ledger.
    /// </summary>
    [PBFunction("getsledgerobject", new string[] {}, PBModifier.Private, PBFunctionType.Function)]
    public virtual c__n_comdata_sledger getsledgerobject() {
        PBString ls_sledgerid = PBString.DefaultValue;
        PBString value = PBString.DefaultValue;
        if ((bool) !PBSystemFunctions.IsValid(io_sledger)) {
            io_sledger = getappobj().getobjectfactory().getsledger();
        }

        if ((bool) (rowcount() > new PBInt(0))) {
            value = getquoteheaderobject().getitem(new PBInt(1), new PBString("quotehdr_opco_code"));

            ls_sledgerid = getquoteheaderobject().getitem(new PBInt(1), new PBString("defaultledger"));

            if ((bool) (io_sledger.rowcount() < new PBInt(1))) {
                io_sledger.load(value, ls_sledgerid);
            }
            else {
                if ((bool) (io_sledger.getitem(new PBInt(1), new PBString("sledger_sledgerid")) != ls_sledgerid |
                            io_sledger.getitem(new PBInt(1), new PBString("sledger_opco")) != value)) {
                    // is_current_taxcode is cleared only when a filled helper is reloaded for a
                    // different ledger, not on the first load.
                    io_sledger.load(value, ls_sledgerid);

                    is_current_taxcode = new PBString("");
                }
            }
        }
        else {
            io_sledger.cleardata();
        }

        return io_sledger;
    }
}
