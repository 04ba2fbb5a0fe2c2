/*
 * Produces a formatted currency string for one value of a quotation line, in home currency, the
 * quotation currency or the line's purchase currency. The value can be a unit or extended sell
 * price, a cost price, a purchase cost or tax. The method first checks the column and currency
 * against the quotation header. It then picks which stored column and decimal count to read, loads
 * that value into the row's currency object, optionally scales it by quantity and discount, and
 * optionally applies an exchange rate. The home currency code for an operating company is read
 * from the fcurrency table and cached in two instance fields until the header's company changes.
 * When the buffered cost prices system option is on, cost prices can take their rate from a
 * per-quotation exchange rate table.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;

internal partial class c__n_intdata_quotelne : c__n_internaldataobj_detail
{
    /// <summary>
    /// The column argument takes a quotation line column name or a code from "0" to "5", and an
    /// empty currencycode means home currency. When the column, quotation number or currency is
    /// rejected, the method reports through the application error object and returns an empty
    /// string.
    /// </summary>
    [PBFunction("getitemcurrency", new string[] { "long", "string", "string", "integer", "integer", "boolean" }, PBModifier.Empty, PBFunctionType.kUserFunction)]
    public virtual PBString getitemcurrency(PBLong row, PBString column, PBString currencycode, PBInt formatstyle, PBInt roundingstyle, PBBoolean includesymbol)
    {
        PBString opcoCode = PBString.DefaultValue;
        PBString lookupText = PBString.DefaultValue;
        PBString quoteNo = PBString.DefaultValue;
        PBString quoteCurrency = PBString.DefaultValue;
        PBString currencyMask = PBString.DefaultValue;
        PBString result = PBString.DefaultValue;
        PBString itemValue = PBString.DefaultValue;
        PBBoolean bufferedCostPrices = PBBoolean.DefaultValue;
        PBInt currencyDecimals = PBInt.DefaultValue;
        PBInt sellDecimals = PBInt.DefaultValue;
        PBInt costDecimals = PBInt.DefaultValue;
        PBInt purchaseCostDecimals = PBInt.DefaultValue;
        PBInt roundingMethod = PBInt.DefaultValue;
        PBLong exchangeMult = PBLong.DefaultValue;
        PBLong exchangeRate = PBLong.DefaultValue;
        PBLong costRateMult = PBLong.DefaultValue;
        PBLong costRateValue = PBLong.DefaultValue;
        PBDecimal amount = new PBDecimal(new decimal(0));
        PBDecimal valueDecimals = new PBDecimal(new decimal(0));
        PBDecimal quantity = new PBDecimal(new decimal(0));
        PBDecimal discount = new PBDecimal(new decimal(0));
        PBBoolean applyConversion = PBBoolean.DefaultValue;
        PBBoolean multiplyByQuantity = PBBoolean.DefaultValue;
        PBBoolean applyDiscount = PBBoolean.DefaultValue;
        c__n_com_currencyvalue currencyValue = null;
        PBBoolean purchaseIsHome = PBBoolean.DefaultValue;
        PBBoolean requestIsHome = PBBoolean.DefaultValue;
        PBString purchaseCurrency = PBString.DefaultValue;
        PBInt fsellDecimals = PBInt.DefaultValue;
        PBInt maskIndex = PBInt.DefaultValue;
        valueDecimals.AssignFrom(new PBDecimal(new decimal(1000001, 0, 0, false, (byte) 6)));
        valueDecimals.AssignFrom(new PBDecimal(new decimal(0, 0, 0, false, (byte) 6)));
        quantity.AssignFrom(new PBDecimal(new decimal(1000001, 0, 0, false, (byte) 6)));
        quantity.AssignFrom(new PBDecimal(new decimal(0, 0, 0, false, (byte) 6)));
        discount.AssignFrom(new PBDecimal(new decimal(1000001, 0, 0, false, (byte) 6)));
        discount.AssignFrom(new PBDecimal(new decimal(0, 0, 0, false, (byte) 6)));
        applyConversion = new PBBoolean(false);
        multiplyByQuantity = new PBBoolean(false);
        applyDiscount = new PBBoolean(false);
        // Normalising case here lets every later comparison use fixed lower-case column names and
        // upper-case, trimmed currency codes.
        column = PBSystemFunctions.Lower(column);
        currencycode = PBSystemFunctions.Upper(PBSystemFunctions.Trim(currencycode));
        // The codes "0" to "5" are shorthand that is mapped further down to a column plus quantity
        // and discount flags; any other value is rejected before any lookup runs.
        if ((bool)((column != new PBString("quotelne_price")) & (column != new PBString("quotelne_costprice")) & (column != new PBString("quotelne_fcurrprice")) & (column != new PBString("quotelne_taxvalue")) & (column != new PBString("quotelne_purchasecost")) & (column != new PBString("0")) & (column != new PBString("1")) & (column != new PBString("2")) & (column != new PBString("3")) & (column != new PBString("4")) & (column != new PBString("5"))))
        {
            this.getappobj().geterror().throwerror(new PBString("Currency"), new PBString("Invalid column for the GetItemCurrency() Function."));
            return new PBString("");
        }
        // The quotation number, and below it the decimal counts, discount and quantity, are read
        // from row 1 whatever row is passed; only the values and the purchase currency come from
        // the row argument.
        quoteNo = this.getitem(new PBLong(1), new PBString("quotelne_quoteno"));
        if ((bool)(quoteNo == new PBString("")))
        {
            this.getappobj().geterror().throwerror(new PBString("Currency"), new PBString("The quotation number has not been set for this quotation line."));
            return new PBString("");
        }
        // The home code is cached per operating company. The query runs only when the header's
        // company differs from the cached one, and both fields are updated together afterwards so
        // they stay paired.
        opcoCode = this.getquoteheaderobject().getitem(new PBLong(1), new PBString("quotehdr_opco_code"));
        if ((bool)(this.is_current_homecurrequivalent_opco != opcoCode))
        {
            // The select is reissued on the same transaction for as long as f_validateconnection
            // returns false for it.
            do
            {
                IPBValue[] homeOutputs = new IPBValue[] { lookupText };
                IntPtr rtThis = ((PBSessionBase) Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis;
                string[] homeSqlParts = new string[] { "select \"fcurrcode\"  from dba.fcurrency where \"homecurrency\" = 1 and dba.fcurrency.opco_code = ", "    " };
                DBStatement homeStatement = new DBStatement(homeSqlParts, new IPBValue[] { opcoCode });
                DBStatement homeSelect = new DBStatement(homeStatement, new DBOutputVarInfo[] { new DBOutputVarInfo(false) });
                IPBValue[] homeInputs = new IPBValue[] { opcoCode };
                PBDataType[] homeTypes = new PBDataType[] { PBDataType.String };
                PBSQL.Select(rtThis, homeSelect, homeInputs, homeOutputs, homeTypes, (PBTransaction) this.ids_data.itr_object);
                lookupText = (PBString) homeOutputs[0];
            }
            while (!(bool) c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
            this.is_current_homecurrequivalent = lookupText;
            this.is_current_homecurrequivalent_opco = opcoCode;
        }
        // An empty currency code counts as a request for home currency, as does naming the home
        // code explicitly.
        if ((bool)((currencycode == this.is_current_homecurrequivalent) | (currencycode == new PBString(""))))
        {
            requestIsHome = new PBBoolean(true);
        }
        else
        {
            requestIsHome = new PBBoolean(false);
        }
        // A null header currency becomes an empty string so that the comparisons below work on
        // text rather than null.
        quoteCurrency = this.getquoteheaderobject().getitem(new PBLong(1), new PBString("quotehdr_fcurr"));
        if ((bool) PBSystemFunctions.IsNull((PBAny) quoteCurrency))
        {
            quoteCurrency = new PBString("");
        }
        purchaseCurrency = PBSystemFunctions.Upper(PBSystemFunctions.Trim(this.getitem(row, new PBString("quotelne_purchasecurrency"))));
        // A named currency passes only if it is the quotation currency or the line's purchase
        // currency. The home code is rejected here unless it equals one of those, even though
        // requestIsHome was set for it.
        if ((bool)((quoteCurrency != currencycode) & (currencycode != new PBString("")) & (currencycode != purchaseCurrency)))
        {
            this.getappobj().geterror().throwerror(new PBString("Currency"), new PBString("You can only get the price of a quotation line using a the home currency or the quotation currency; or the stock item purchase currency for cost prices."));
            return new PBString("");
        }
        sellDecimals = PBSystemFunctions.Integer((PBAny) this.getitem(new PBLong(1), new PBString("quotelne_selldecimals")));
        costDecimals = PBSystemFunctions.Integer((PBAny) this.getitem(new PBLong(1), new PBString("quotelne_costdecimals")));
        purchaseCostDecimals = PBSystemFunctions.Integer((PBAny) this.getitem(new PBLong(1), new PBString("quotelne_purchasecostdecimals")));
        discount.AssignFrom(this.getitemnumber(new PBLong(1), new PBString("quotelne_discount")));
        // Discount is stored scaled by 10000: a stored 2500 becomes 0.25 here, which later keeps
        // 75% of the extended price.
        discount.AssignFrom(discount * new PBDecimal(new decimal(1, 0, 0, false, (byte) 4)));
        // Exchange values are read here only when a currency is requested. The home path keeps its
        // multiplier and rate at their defaults, except for tax, and always uses 2 decimals.
        if ((bool)(currencycode > new PBString("")))
        {
            currencyMask = this.getquoteheaderobject().getitem(new PBLong(1), new PBString("fcurrency_fcurrmask"));
            lookupText = this.getquoteheaderobject().getitem(new PBLong(1), new PBString("quotehdr_fdecimals"));
            currencyDecimals = PBSystemFunctions.Integer((PBAny) lookupText);
            exchangeMult = PBSystemFunctions.Long((PBAny) this.getquoteheaderobject().getitem(new PBLong(1), new PBString("quotehdr_fmult")));
            exchangeRate = PBSystemFunctions.Long((PBAny) this.getquoteheaderobject().getitem(new PBLong(1), new PBString("quotehdr_frate")));
        }
        else
        {
            currencyMask = this.getquoteheaderobject().getitem(new PBLong(1), new PBString("homecurrency_currmask"));
            currencyDecimals = new PBInt(2);
        }
        // Code mapping: 0 is unit price, 1 is unit cost, 2 is price times quantity, 3 is price
        // times quantity less discount, 4 is cost times quantity and 5 is tax. Codes 0 and 1 keep
        // both flags at their false start values.
        if ((bool)(column == new PBString("0")))
        {
            column = new PBString("quotelne_price");
        }
        if ((bool)(column == new PBString("1")))
        {
            column = new PBString("quotelne_costprice");
        }
        if ((bool)(column == new PBString("2")))
        {
            column = new PBString("quotelne_price");
            multiplyByQuantity = new PBBoolean(true);
            applyDiscount = new PBBoolean(false);
        }
        if ((bool)(column == new PBString("3")))
        {
            column = new PBString("quotelne_price");
            multiplyByQuantity = new PBBoolean(true);
            applyDiscount = new PBBoolean(true);
        }
        if ((bool)(column == new PBString("4")))
        {
            column = new PBString("quotelne_costprice");
            multiplyByQuantity = new PBBoolean(true);
            applyDiscount = new PBBoolean(false);
        }
        if ((bool)(column == new PBString("5")))
        {
            column = new PBString("quotelne_taxvalue");
            multiplyByQuantity = new PBBoolean(false);
            applyDiscount = new PBBoolean(false);
        }
        // The requested currency alone decides whether the price comes from quotelne_price or
        // quotelne_fcurrprice, so either name can be passed for either case.
        if ((bool)((currencycode == new PBString("")) & (column == new PBString("quotelne_fcurrprice"))))
        {
            column = new PBString("quotelne_price");
        }
        if ((bool)((currencycode != new PBString("")) & (column == new PBString("quotelne_price"))))
        {
            column = new PBString("quotelne_fcurrprice");
        }
        if ((bool)(column == new PBString("quotelne_price")))
        {
            itemValue = this.getitem(row, new PBString("quotelne_price"));
            // The home price uses the line's sell decimals, not the fixed 2 set for the home mask.
            valueDecimals.AssignFrom((PBDecimal) sellDecimals);
        }
        if ((bool)(column == new PBString("quotelne_fcurrprice")))
        {
            itemValue = this.getitem(row, new PBString("quotelne_fcurrprice"));
            // Rounding method 1 uses the quotation's currency decimals. Method 2 uses the line's
            // own foreign sell decimals and widens the mask to show them. Any other method leaves
            // valueDecimals at zero.
            roundingMethod = (PBInt) this.getquoteheaderobject().getitemnumber(new PBLong(1), new PBString("fcurrency_roundingmethod"));
            if ((bool)(roundingMethod == new PBInt(1)))
            {
                valueDecimals.AssignFrom((PBDecimal) currencyDecimals);
            }
            else if ((bool)(roundingMethod == new PBInt(2)))
            {
                fsellDecimals = (PBInt) this.getitemnumber(new PBLong(1), new PBString("quotelne_fselldecimals"));
                if ((bool) PBSystemFunctions.IsNull((PBAny) fsellDecimals))
                {
                    fsellDecimals = currencyDecimals;
                }
                valueDecimals.AssignFrom((PBDecimal) fsellDecimals);
                // Adds one # per extra decimal: with fsellDecimals 4 and currencyDecimals 2 the
                // mask gains "##". When fsellDecimals is not larger, the loop does not run.
                for (maskIndex = new PBInt(1); (bool)(maskIndex <= (PBInt)((PBLong) fsellDecimals - (PBLong) currencyDecimals)); maskIndex += new PBInt(1))
                {
                    currencyMask += new PBString("#");
                }
            }
        }
        if ((bool)((column == new PBString("quotelne_costprice")) | (column == new PBString("quotelne_purchasecost"))))
        {
            bufferedCostPrices = this.getappobj().getsystemoption(new PBString("buffered cost prices")) == new PBString("1");
            // The purchase currency is compared with the cached home code, so an empty purchase
            // currency counts as home only if that code is also empty.
            if ((bool)(purchaseCurrency == this.is_current_homecurrequivalent))
            {
                purchaseIsHome = new PBBoolean(true);
            }
            else
            {
                purchaseIsHome = new PBBoolean(false);
            }
            if ((bool) bufferedCostPrices)
            {
                itemValue = this.getitem(row, new PBString("quotelne_purchasecost"));
                valueDecimals.AssignFrom((PBDecimal) purchaseCostDecimals);
                // No conversion is needed when the request is the purchase currency itself, or
                // when both are home, including an empty request.
                if ((bool)((purchaseCurrency == currencycode) | (purchaseIsHome & requestIsHome)))
                {
                    applyConversion = new PBBoolean(false);
                }
                else
                {
                    applyConversion = new PBBoolean(true);
                    // An empty or null purchase currency is looked up in the rate table under the
                    // home code.
                    if ((bool)((purchaseCurrency == new PBString("")) | PBSystemFunctions.IsNull((PBAny) purchaseCurrency)))
                    {
                        lookupText = this.is_current_homecurrequivalent;
                    }
                    else
                    {
                        lookupText = purchaseCurrency;
                    }
                    // The rate table, keyed by source currency and quotation number, supplies the
                    // multiplier flag and a rate multiplied by 10000 and read as a long. A rate of
                    // 1.23456 therefore arrives as 12345 and is applied later as 1.2345.
                    do
                    {
                        IPBValue[] rateOutputs = new IPBValue[] { costRateMult, costRateValue };
                        IntPtr rtThis = ((PBSessionBase) Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis;
                        string[] rateSqlParts = new string[] { "select quotehdr_costpriceexchangerates.fcurrmult,quotehdr_costpriceexchangerates.fcurrrate *10000     from dba.quotehdr_costpriceexchangerates    where quotehdr_costpriceexchangerates.fromcurrency = ", "    and quotehdr_costpriceexchangerates.quoteno = ", "    " };
                        DBStatement rateStatement = new DBStatement(rateSqlParts, new IPBValue[] { lookupText, quoteNo });
                        DBStatement rateSelect = new DBStatement(rateStatement, new DBOutputVarInfo[] { new DBOutputVarInfo(false), new DBOutputVarInfo(false) });
                        IPBValue[] rateInputs = new IPBValue[] { lookupText, quoteNo };
                        PBDataType[] rateTypes = new PBDataType[] { PBDataType.Long, PBDataType.Long };
                        PBSQL.Select(rtThis, rateSelect, rateInputs, rateOutputs, rateTypes, (PBTransaction) this.ids_data.itr_object);
                        costRateMult = (PBLong) rateOutputs[0];
                        costRateValue = (PBLong) rateOutputs[1];
                    }
                    while (!(bool) c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
                    // SQLCode 0 means a rate row was read. Otherwise the method falls back to
                    // quotelne_costprice with the cost decimals, and the conversion flag stays
                    // set.
                    if ((bool)(this.ids_data.itr_object.SQLCode == new PBLong(0)))
                    {
                        exchangeRate = costRateValue;
                        // (mult - 1) * -1 turns 1 into 0 and 0 into 1, so the flag passed later as
                        // exchangeMult == 1 is the opposite of the stored one.
                        exchangeMult = (costRateMult - new PBLong(1)) * new PBLong(-1);
                    }
                    else
                    {
                        itemValue = this.getitem(row, new PBString("quotelne_costprice"));
                        valueDecimals.AssignFrom((PBDecimal) costDecimals);
                        if ((bool)(currencycode != new PBString("")))
                        {
                            applyConversion = new PBBoolean(true);
                        }
                    }
                }
            }
            else if ((bool)((currencycode > new PBString("")) & ((purchaseCurrency == currencycode) | (purchaseIsHome & requestIsHome))))
            {
                // Without buffered prices, the purchase cost is used only for a named currency
                // that equals the purchase currency, or for the home code when the purchase
                // currency is also home. An empty request falls through to the cost price branch.
                applyConversion = new PBBoolean(false);
                itemValue = this.getitem(row, new PBString("quotelne_purchasecost"));
                valueDecimals.AssignFrom((PBDecimal) purchaseCostDecimals);
            }
            else
            {
                // The cost price is converted with the header's rate and unflipped multiplier only
                // when a currency is named; for home it is returned as stored.
                itemValue = this.getitem(row, new PBString("quotelne_costprice"));
                valueDecimals.AssignFrom((PBDecimal) costDecimals);
                if ((bool)(currencycode != new PBString("")))
                {
                    applyConversion = new PBBoolean(true);
                }
            }
        }
        // Tax requested in the quotation currency, including an empty request against an empty
        // header currency, is returned as stored.
        if ((bool)(column == new PBString("quotelne_taxvalue")))
        {
            itemValue = this.getitem(row, new PBString("quotelne_taxvalue"));
            valueDecimals.AssignFrom((PBDecimal) currencyDecimals);
            if ((bool)(currencycode != quoteCurrency))
            {
                // A named currency other than the quotation's can only be the purchase currency
                // after the validation above, and its tax is returned unconverted.
                if ((bool)(currencycode > new PBString("")))
                {
                    applyConversion = new PBBoolean(false);
                }
                else
                {
                    // A home request converts with the header rate at 2 decimals, flipping the
                    // header multiplier flag the same way as the rate table path.
                    valueDecimals.AssignFrom(new PBDecimal(new decimal(2)));
                    applyConversion = new PBBoolean(true);
                    exchangeMult = PBSystemFunctions.Long((PBAny) this.getquoteheaderobject().getitem(new PBLong(1), new PBString("quotehdr_fmult")));
                    exchangeRate = PBSystemFunctions.Long((PBAny) this.getquoteheaderobject().getitem(new PBLong(1), new PBString("quotehdr_frate")));
                    exchangeMult = (exchangeMult - new PBLong(1)) * new PBLong(-1);
                }
            }
        }
        // The row's currency object is set up with the chosen decimals, a base rate of 1, the mask
        // and then the raw stored value, so quantity and discount work on the unconverted figure.
        currencyValue = this.getcurrencyobject(row);
        currencyValue.setcurrencydecimals((PBInt) valueDecimals);
        currencyValue.setbaseconversionrate(new PBDecimal(new decimal(1)), new PBBoolean(true));
        currencyValue.setcurrencymask(currencyMask);
        currencyValue.setcurrencyvalue(itemValue, new PBInt(0), new PBInt(1));
        if ((bool) multiplyByQuantity)
        {
            // The current amount is taken back out as a number, multiplied by the quantity and
            // stored again as a string: a price of 12.50 with quantity 3 becomes 37.50.
            quantity.AssignFrom(PBSystemFunctions.Dec((PBAny) this.getitemquantity(new PBLong(1), new PBString("quotelne_qty"), new PBInt(2), new PBInt(1))));
            amount.AssignFrom((PBDecimal) PBSystemFunctions.Double((PBAny) currencyValue.getcurrencyvalue(new PBInt(2), new PBInt(1), new PBBoolean(false))));
            amount.AssignFrom(quantity * amount);
            currencyValue.setcurrencyvalue(PBSystemFunctions.String((PBAny) amount), new PBInt(2), new PBInt(1));
        }
        if ((bool) applyDiscount)
        {
            amount.AssignFrom((PBDecimal) PBSystemFunctions.Double((PBAny) currencyValue.getcurrencyvalue(new PBInt(2), new PBInt(1), new PBBoolean(false))));
            // With discount 0.25, an extended 37.50 becomes 28.125 before the currency object
            // applies its decimals.
            amount.AssignFrom(amount * (new PBDecimal(new decimal(1)) - discount));
            currencyValue.setcurrencyvalue(PBSystemFunctions.String((PBAny) amount), new PBInt(2), new PBInt(1));
        }
        if ((bool) applyConversion)
        {
            // Conversion switches to the target currency's decimals and applies the rate times
            // 0.0001, so a rate of 12500 is applied as 1.25.
            currencyValue.setcurrencydecimals(currencyDecimals);
            currencyValue.setbaseconversionrate(((PBDecimal) exchangeRate * new PBDecimal(new decimal(1, 0, 0, false, (byte) 4))).ToPBDecimal(-1), exchangeMult == new PBLong(1));
        }
        else if ((bool) multiplyByQuantity)
        {
            // An extended value with no conversion is shown at 2 decimals, whatever decimals the
            // column set.
            currencyValue.setcurrencydecimals(new PBInt(2));
        }
        // Only this final read uses the caller's format, rounding and symbol choices; the
        // intermediate reads above use fixed styles 2 and 1 without a symbol.
        result = currencyValue.getcurrencyvalue(formatstyle, roundingstyle, includesymbol);
        return result;
    }
}
