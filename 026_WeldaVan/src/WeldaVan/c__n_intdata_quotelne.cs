/*
 * Wraps one quotation-line row held by the base internal data object and offers three services on
 * it: the line's position among the quote's active lines, quantity text conversion, and currency
 * display masks. getitemquantity and setitemquantity both go through getquantityobject, which
 * creates one shared quantity helper in io_proditemquantity on first use and reconfigures it from
 * the row on every call. getitemcurrencymask uses the shared helper from getcurrencyobject and
 * reads currency settings from the quote header returned by getquoteheaderobject. The embedded SQL
 * selects run on ids_data.itr_object and are repeated while f_validateconnection reports the
 * connection as not valid.
 */
using System;
using Sybase.PowerBuilder;
using PowerObjects = Sybase.PowerBuilder.PowerObjects;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;

partial class c__n_intdata_quotelne : c__n_internaldataobj_detail
{
	[Sybase.PowerBuilder.PBFunctionAttribute("getlineposition", new string[] {}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBLong getlineposition()
	{
		// Variables
		Sybase.PowerBuilder.PBDecimal ll_lineno = new Sybase.PowerBuilder.PBDecimal(0);
		Sybase.PowerBuilder.PBLong ll_position = Sybase.PowerBuilder.PBLong.DefaultValue;
		Sybase.PowerBuilder.PBLong ll_quoteno = Sybase.PowerBuilder.PBLong.DefaultValue;

		ll_quoteno = (Sybase.PowerBuilder.PBLong)getitemnumber(1, "quotelne_quoteno");
		// A quote number that is not positive means the line is not attached to a quote yet, so
		// position 0 is returned without querying.
		if (!(ll_quoteno > 0))
		{
			return 0;
		}

		ll_lineno.AssignFrom(getitemnumber(1, "quotelne_lineno"));
		// When the line number is not positive, no query runs and ll_position is returned at its
		// declared default.
		if (ll_lineno > 0)
		{
			// The select is re-run for as long as f_validateconnection returns false, so a lost
			// connection is retried rather than returned as a result.
			do
			{
				{var la_into = new Sybase.PowerBuilder.IPBValue[] {ll_position	};
				Sybase.PowerBuilder.DB.PBSQL.Select(PBSession.CurrentSession.RTThis, new Sybase.PowerBuilder.DB.DBStatement(new Sybase.PowerBuilder.DB.DBStatement(new string[] {"select count (*)+ 1  from dba.quotelne where quotelne.quoteno = ", " and quotelne.lineno < "," AND quotelne.statusflag ='A' "}, new Sybase.PowerBuilder.IPBValue[] {ll_quoteno, ll_lineno}), new Sybase.PowerBuilder.DB.DBOutputVarInfo[] {new Sybase.PowerBuilder.DB.DBOutputVarInfo(false)}), new Sybase.PowerBuilder.IPBValue[] {ll_quoteno, ll_lineno}, la_into, new Sybase.PowerBuilder.PBDataType[] {Sybase.PowerBuilder.PBDataType.Long}, (Sybase.PowerBuilder.PBTransaction)ids_data.itr_object);
				// Select fills the la_into array rather than the local variable, so the counted
				// value must be copied back out here.
				ll_position = (Sybase.PowerBuilder.PBLong)la_into[0];}

			}
			while (!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
		}

		return ll_position;
	}
	/// <summary>
	/// Reads the stored value, parses it with style 0 into the quantity helper, and formats it
	/// again with the requested formatstyle. It returns "" when the object does not hold exactly
	/// one row or when parsing fails.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("getitemquantity", new string[] {"long","string","integer","integer"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBString getitemquantity(Sybase.PowerBuilder.PBLong row, Sybase.PowerBuilder.PBString column, Sybase.PowerBuilder.PBInt formatstyle, Sybase.PowerBuilder.PBInt roundingstyle)
	{
		// Variables
		Sybase.PowerBuilder.PBInt li_result = Sybase.PowerBuilder.PBInt.DefaultValue;
		Sybase.PowerBuilder.PBString ls_formattedqty = Sybase.PowerBuilder.PBString.DefaultValue;
		c__n_com_proditemquantity ln_qty = null;
		Sybase.PowerBuilder.PBString ls_value = Sybase.PowerBuilder.PBString.DefaultValue;

		ls_value = getitem(row, column);
		if (rowcount() != 1)
		{
			return "";
		}

		ln_qty = getquantityobject(row);
		// Style 0 is the stored form on both sides: setitemquantity writes getquantity(0), and
		// this method reads that value back with style 0.
		if (ln_qty.setquantity(ls_value, 0, roundingstyle) > 0)
		{
			ls_formattedqty = ln_qty.getquantity(formatstyle);
		}
		else
		{
			ls_formattedqty = "";
		}

		return ls_formattedqty;
	}
	/// <summary>
	/// Parses caller text in formatstyle and writes it back to the column in style 0. It returns 1
	/// on success and -1 for a row count other than one or for unparseable text, and the column is
	/// left unchanged when it fails.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("setitemquantity", new string[] {"long","string","string","integer","integer"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBLong setitemquantity(Sybase.PowerBuilder.PBLong row, Sybase.PowerBuilder.PBString column, Sybase.PowerBuilder.PBString formattedquantity, Sybase.PowerBuilder.PBInt formatstyle, Sybase.PowerBuilder.PBInt roundingstyle)
	{
		// Variables
		Sybase.PowerBuilder.PBInt li_result = Sybase.PowerBuilder.PBInt.DefaultValue;
		Sybase.PowerBuilder.PBString ls_value = Sybase.PowerBuilder.PBString.DefaultValue;
		c__n_com_proditemquantity ln_qty = null;
		Sybase.PowerBuilder.PBString ls_formattedqty = Sybase.PowerBuilder.PBString.DefaultValue;

		if (rowcount() != 1)
		{
			return -1;
		}

		ln_qty = getquantityobject(row);
		if (ln_qty.setquantity(formattedquantity, formatstyle, roundingstyle) > 0)
		{
			ls_value = ln_qty.getquantity(0);
			setitem(row, column, ls_value);
			li_result = 1;
		}
		else
		{
			li_result = -1;
		}

		return (Sybase.PowerBuilder.PBLong) li_result;
	}
	/// <summary>
	/// Creates the helper only once, but sets its type, decimals, factor and split flag again on
	/// each call. Because every caller gets the same object, a later call for another row changes
	/// the settings that an earlier caller is still holding.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("getquantityobject", new string[] {"long"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual c__n_com_proditemquantity getquantityobject(Sybase.PowerBuilder.PBLong row)
	{
		// Variables
		Sybase.PowerBuilder.PBInt li_result = Sybase.PowerBuilder.PBInt.DefaultValue;
		Sybase.PowerBuilder.PBLong ll_decimals = Sybase.PowerBuilder.PBLong.DefaultValue;
		Sybase.PowerBuilder.PBLong ll_factor = Sybase.PowerBuilder.PBLong.DefaultValue;
		Sybase.PowerBuilder.PBBoolean lb_allowsplit = Sybase.PowerBuilder.PBBoolean.DefaultValue;
		Sybase.PowerBuilder.PBString ls_type = Sybase.PowerBuilder.PBString.DefaultValue;

		// IsValid also covers a helper that was destroyed elsewhere, so a new one is fetched from
		// the object factory.
		if (!PBSystemFunctions.IsValid(io_proditemquantity))
		{
			io_proditemquantity = getappobj().getobjectfactory().getproditemquantity();
		}

		ls_type = PBSystemFunctions.Upper(getitem(row, "quotelne_qtytype"));
		ll_decimals = PBSystemFunctions.Long(getitem(row, "quotelne_qtydecimal"));
		ll_factor = PBSystemFunctions.Long(getitem(row, "quotelne_qtyfactor"));
		// Splitting is allowed only when the column holds exactly 1. Any other value, including 0,
		// disallows it.
		lb_allowsplit = getitemnumber(row, "quotelne_allowsplit") == 1;
		io_proditemquantity.setquantitytype(ls_type);
		io_proditemquantity.setquantitydecimals(ll_decimals);
		io_proditemquantity.setquantityfactor(ll_factor);
		io_proditemquantity.setallowsplit(lb_allowsplit);
		return io_proditemquantity;
	}
	/// <summary>
	/// Returns the shared currency helper, created once from the object factory. Its decimals and
	/// mask are whatever the last caller set, so callers must configure it before use, as
	/// getitemcurrencymask does.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("getcurrencyobject", new string[] {"long"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual c__n_com_currencyvalue getcurrencyobject(Sybase.PowerBuilder.PBLong row)
	{
		if (!PBSystemFunctions.IsValid(io_currencyvalue))
		{
			io_currencyvalue = getappobj().getobjectfactory().getcurrencyvalue();
		}

		return io_currencyvalue;
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getitemcurrencymask", new string[] {"long","string","string","integer","boolean"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBString getitemcurrencymask(Sybase.PowerBuilder.PBLong row, Sybase.PowerBuilder.PBString column, Sybase.PowerBuilder.PBString currencycode, Sybase.PowerBuilder.PBInt formatstyle, Sybase.PowerBuilder.PBBoolean includesymbol)
	{
		// Variables
		Sybase.PowerBuilder.PBString ls_mask = Sybase.PowerBuilder.PBString.DefaultValue;
		Sybase.PowerBuilder.PBString ls_quotecurr = Sybase.PowerBuilder.PBString.DefaultValue;
		Sybase.PowerBuilder.PBString ls_quoteno = Sybase.PowerBuilder.PBString.DefaultValue;
		Sybase.PowerBuilder.PBString ls_homecurr = Sybase.PowerBuilder.PBString.DefaultValue;
		Sybase.PowerBuilder.PBString ls_dbdecimal = Sybase.PowerBuilder.PBString.DefaultValue;
		Sybase.PowerBuilder.PBInt li_selldecimals = Sybase.PowerBuilder.PBInt.DefaultValue;
		Sybase.PowerBuilder.PBInt li_costdecimals = Sybase.PowerBuilder.PBInt.DefaultValue;
		Sybase.PowerBuilder.PBInt li_result = Sybase.PowerBuilder.PBInt.DefaultValue;
		Sybase.PowerBuilder.PBLong ll_selectedcol = Sybase.PowerBuilder.PBLong.DefaultValue;
		Sybase.PowerBuilder.PBLong ll_quoteno = Sybase.PowerBuilder.PBLong.DefaultValue;
		Sybase.PowerBuilder.PBLong ll_dbdecimals = Sybase.PowerBuilder.PBLong.DefaultValue;
		c__n_com_currencyvalue ln_currencyvalue = null;

		// Lower-casing the column makes the name checks below case-insensitive. Upper-casing the
		// currency code lets it be compared with the header currency.
		column = PBSystemFunctions.Lower(column);
		currencycode = PBSystemFunctions.Upper(currencycode);
		if (!(column == "quotelne_price" || column == "quotelne_costprice" || column == "quotelne_fcurrprice" || column == "0" || column == "1" || column == "2" || column == "3" || column == "4"))
		{
			getappobj().geterror().throwerror("Currency", "Invalid column for the GetItemCurrencyMask() Function.");
			return "";
		}

		ls_quoteno = getitem(1, "quotelne_quoteno");
		if (ls_quoteno == "")
		{
			getappobj().geterror().throwerror("Currency", "The quotation number has not been set for this quotation line.");
			return "";
		}

		ll_quoteno = PBSystemFunctions.Long(ls_quoteno);
		ls_quotecurr = getquoteheaderobject().getitem(1, "quotehdr_fcurr");
		// A null header currency becomes "", so the comparison below can still run, and only the
		// home-currency request ("") passes.
		if (PBSystemFunctions.IsNull(ls_quotecurr))
		{
			ls_quotecurr = "";
		}

		// An empty code means home currency. Any other code must equal the quote's currency: with
		// quote currency EUR, a request for "usd" becomes "USD" and is rejected.
		if (ls_quotecurr != currencycode && currencycode != "")
		{
			getappobj().geterror().throwerror("Currency", "You can only get the mask of a quotation line value using the home currency or the quotation currency.");
			return "";
		}

		li_selldecimals = PBSystemFunctions.Integer(getitem(1, "quotelne_selldecimals"));
		li_costdecimals = PBSystemFunctions.Integer(getitem(1, "quotelne_costdecimals"));
		// For a non-empty currency code, the decimals are taken from the header's
		// quotehdr_fdecimals before the query. The value the query returns lands only in
		// ls_dbdecimal, and ls_mask keeps its default.
		if (currencycode > "")
		{
			ls_dbdecimal = getquoteheaderobject().getitem(1, "quotehdr_fdecimals");
			ll_dbdecimals = PBSystemFunctions.Integer(ls_dbdecimal);
			do
			{
				{var la_into = new Sybase.PowerBuilder.IPBValue[] {ls_dbdecimal	};
				Sybase.PowerBuilder.DB.PBSQL.Select(PBSession.CurrentSession.RTThis, new Sybase.PowerBuilder.DB.DBStatement(new Sybase.PowerBuilder.DB.DBStatement(new string[] {"select \"fcurrcode\"  from dba.fcurrency    where \"homecurrency\" = 1 and dba.fcurrency.opco_code = "," "}, new Sybase.PowerBuilder.IPBValue[] {ls_homecurr}), new Sybase.PowerBuilder.DB.DBOutputVarInfo[] {new Sybase.PowerBuilder.DB.DBOutputVarInfo(false)}), new Sybase.PowerBuilder.IPBValue[] {ls_homecurr}, la_into, new Sybase.PowerBuilder.PBDataType[] {Sybase.PowerBuilder.PBDataType.String}, (Sybase.PowerBuilder.PBTransaction)ids_data.itr_object);
				ls_dbdecimal = (Sybase.PowerBuilder.PBString)la_into[0];}

			}
			while (!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
		}
		else
		{
			// On the home-currency path, 2 decimals are only a fallback, and the checks that
			// follow may replace them. The mask comes from the header's homecurrency_currmask.
			ll_dbdecimals = 2;
			ls_mask = getquoteheaderobject().getitem(1, "homecurrency_currmask");
		}

		// For home currency, every column except quotelne_fcurrprice takes sell decimals here.
		// "quotelne_fcurrprice" alone keeps the fallback of 2.
		if (currencycode == "" && (column == "0" || column == "quotelne_price" || column != "quotelne_fcurrprice"))
		{
			ll_dbdecimals = li_selldecimals;
		}

		// This check runs after the sell-decimals one, so column "1" and quotelne_costprice end up
		// with cost decimals even though the check above also matched them.
		if (currencycode == "" && (column == "1" || column == "quotelne_costprice"))
		{
			ll_dbdecimals = li_costdecimals;
		}

		// Decimals and mask must be set on the shared helper before getcurrencymask, because it
		// builds its result from that state.
		ln_currencyvalue = getcurrencyobject(row);
		ln_currencyvalue.setcurrencydecimals((Sybase.PowerBuilder.PBInt)ll_dbdecimals);
		ln_currencyvalue.setcurrencymask(ls_mask);
		ls_mask = ln_currencyvalue.getcurrencymask(formatstyle, includesymbol);
		return ls_mask;
	}
}

