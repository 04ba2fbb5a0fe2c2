/*
 * Validates, loads and prices the quote line held in row 1 of the inherited data store. Validation
 * follows a product's configured supersession. At each step it replaces the line's product,
 * rescales its quantity, recalculates defaults, price and discount, saves lines with a positive
 * id, and then calls itself again, passing along a string array of visited products so that loops
 * are stopped. The VAT rate is worked out from a tax code taken from the line, sales ledger or
 * product, a country taken from the delivery address or ledger, and database functions, and it is
 * cached in instance fields between calls. The tax value is then derived from the stored VAT
 * percentage.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;

	
internal partial class c__n_intdata_quotelne : c__n_internaldataobj_detail {

	#region Functions
	/// <summary>
	/// Return codes are -2 after appending a message to as_errorlist, 1 when the line has no
	/// product or after a replacement, 0 when the product has no superseding product, and -1 when a
	/// replacement is due but ab_allowchange is false. as_supersededchain holds the upper-cased,
	/// trimmed codes of products already replaced in this chain.
	/// </summary>
	[PBFunctionAttribute("validate", new string[]{"ref string", "boolean", "ref string"}, PBModifier.PROTECTED, PBFunctionType.FUNCVIRTUAL)]
	private PBInt validate_3_1718855842([PBArrayAttribute(typeof(PBString))] ref PBArray as_errorlist, PBBoolean ab_allowchange, [PBArrayAttribute(typeof(PBString))] ref PBArray as_supersededchain) {
		PBString ls_product = PBString.DefaultValue;
		PBString ls_superseding = PBString.DefaultValue;
		PBString ls_insertedprod = PBString.DefaultValue;
		PBString ls_insertedproduct = PBString.DefaultValue;
		PBDecimal ld_ratio = new PBDecimal(new decimal(0));
		PBDecimal ld_qty = new PBDecimal(new decimal(0));
		PBDecimal ld_supersededqty = new PBDecimal(new decimal(0));
		PBInt cnt = PBInt.DefaultValue;
		PBInt li_operation = PBInt.DefaultValue;
		PBInt i = PBInt.DefaultValue;
		c__n_comdata_proditem lnv_proditem=null;
		// Everything below reads and writes row 1 only, so any other row count is rejected.
		if ((bool)(this.rowcount() != (PBLong)(PBInt)1)) {
			as_errorlist[as_errorlist.Extend((int)(PBSystemFunctions.UpperBound(as_errorlist) + (PBLong)(PBInt)1))] = (object)((PBString)"No row found. Please load or create a record.");
			return (PBInt)(short)-2;
		}
		ls_product = PBSystemFunctions.Trim(this.ids_data.GetItemString((PBLong)(PBInt)1, (PBString)"quotelne_cn_ref"));
		// An empty product reference is not an error, since there is nothing to supersede.
		if ((bool)(PBSystemFunctions.IsNull( ls_product ) | ls_product == (PBString)"")) {
			return (PBInt)1;
		}
		// The product row supplies the product code and its supersession settings: superseding
		// product, quantity ratio and multiply flag.
		lnv_proditem = this.getproditemobject();
		if ((bool)(lnv_proditem.rowcount() != (PBLong)(PBInt)1)) {
			as_errorlist[as_errorlist.Extend((int)(PBSystemFunctions.UpperBound(as_errorlist) + (PBLong)(PBInt)1))] = (object)((PBString)"No product specified or specified product not found.");
			return (PBInt)(short)-2;
		}
		ls_product = (PBString)lnv_proditem.getitem((PBLong)(PBInt)1, (PBString)"proditem_prodref");
		// The upper-cased, trimmed code is what is compared against the chain and later appended
		// to it, so case and surrounding spaces do not hide a loop.
		ls_insertedproduct = PBSystemFunctions.Upper(PBSystemFunctions.Trim( ls_product ));
		ls_superseding = (PBString)lnv_proditem.getitem((PBLong)(PBInt)1, (PBString)"proditem_defaultsupersededby");
		ld_ratio = new PBDecimal(lnv_proditem.getitemnumber((PBLong)(PBInt)1, (PBString)"proditem_supersededqtyratio"));
		li_operation = (PBInt)lnv_proditem.getitemnumber((PBLong)(PBInt)1, (PBString)"proditem_supersededqtymultiply");
		if ((bool)(PBSystemFunctions.IsNull( ls_superseding ) | ls_superseding == (PBString)"")) {
			// No superseding product is configured for this product. Continue.;
			return (PBInt)0;
		}
		// This direct self-reference compares the raw codes; longer loops are caught by the chain
		// check below.
		if ((bool)(ls_superseding == ls_product)) {
			as_errorlist[as_errorlist.Extend((int)(PBSystemFunctions.UpperBound(as_errorlist) + (PBLong)(PBInt)1))] = (object)((PBString)"Product " + ls_product + (PBString)" has been configured to supersede itself.");
			return (PBInt)(short)-2;
		}
		// Example: A is superseded by B, B by C and C by A. Calls one to three append A, B and C,
		// so the fourth call, now on product A, finds A in the chain [A, B, C] and reports a
		// circular loop.
		for (i = (PBInt)1; (bool)(i <= (PBInt)PBSystemFunctions.UpperBound(as_supersededchain)); i += (PBInt)(short)1) {
			if ((bool)((PBString)as_supersededchain[(PBLong)i] == ls_insertedproduct)) {
				as_errorlist[as_errorlist.Extend((int)(PBSystemFunctions.UpperBound(as_errorlist) + (PBLong)(PBInt)1))] = (object)((PBString)"Product " + ls_product + (PBString)" has been configured with a circular loop back onto itself.");
				return (PBInt)(short)-2;
			}
		}
		// The ratio and flag errors name the superseding product, not the current one.
		if ((bool)PBSystemFunctions.IsNull( ld_ratio )) {
			as_errorlist[as_errorlist.Extend((int)(PBSystemFunctions.UpperBound(as_errorlist) + (PBLong)(PBInt)1))] = (object)((PBString)"Product " + ls_superseding + (PBString)" has an invalid quantity ratio configured.");
			return (PBInt)(short)-2;
		}
		// A flag of 1 means multiply the quantity by the ratio, and 0 means divide; any other
		// value is rejected.
		if ((bool)(PBSystemFunctions.IsNull( li_operation ) | li_operation > (PBInt)1 | li_operation < (PBInt)0)) {
			as_errorlist[as_errorlist.Extend((int)(PBSystemFunctions.UpperBound(as_errorlist) + (PBLong)(PBInt)1))] = (object)((PBString)"Product " + ls_superseding + (PBString)" has an invalid quantity multiply flag configured.");
			return (PBInt)(short)-2;
		}
		// No column has been changed yet when this returns -1.
		if ((bool)!ab_allowchange) {
			// To avoid prompting, we return -1 to indicate more validation is required post-commit.;
			return (PBInt)(short)-1;
		}
		// Changing the product reference is what lets the recursive call below move on to the next
		// product in the chain.
		this.setitem((PBLong)(PBInt)1, (PBString)"quotelne_cn_ref", ls_superseding);
		ld_qty = this.getitemnumber((PBLong)(PBInt)1, (PBString)"quotelne_qty");
		// Example: a quantity of 10 with a ratio of 2 becomes 20 when the flag is 1 and 5 when it
		// is 0.
		if ((bool)(li_operation == (PBInt)1)) {
			ld_supersededqty = ld_qty * ld_ratio;
		}
		else {
			ld_supersededqty = ld_qty / ld_ratio;
		}
		this.setitemnumber((PBLong)(PBInt)1, (PBString)"quotelne_qty", (PBDouble)ld_supersededqty);
		// This is filled only while empty, so after several replacements it keeps the first
		// product of the chain rather than an intermediate one.
		ls_insertedprod = this.getitem((PBLong)(PBInt)1, (PBString)"quotelne_supersededprodref");
		if ((bool)(PBSystemFunctions.IsNull( ls_insertedprod ) | ls_insertedprod == (PBString)"")) {
			this.setitem((PBLong)(PBInt)1, (PBString)"quotelne_supersededprodref", ls_product);
		}
		// These run after the product and quantity changes so that pricing reflects the new
		// product.
		this.calculatedefaults();
		this.calculateprice();
		this.calculatediscount();
		// Only lines whose line id is positive are saved at this point.
		if ((bool)(this.getitemnumber((PBLong)(PBInt)1, (PBString)"quotelne_lineid") > new PBDecimal(new decimal(0)))) {
			this.save((PBBoolean)true);
		}
		// As no real open/commit/close transactions are not used (quite heavily conneceted into 
		// framework design); recursive calls are required. In order to handle loops, add the current 
		// product onto the structure that checks any configured superseding groups and then recursively 
		// call validate;
		as_supersededchain[as_supersededchain.Extend((int)(PBSystemFunctions.UpperBound(as_supersededchain) + (PBLong)(PBInt)1))] = (object)ls_insertedproduct;
		// The recursive call reads quotelne_cn_ref again, now the superseding product. It
		// continues until a product has no superseding product (0), a check fails (-2) or
		// ab_allowchange stops it (-1).
		cnt = this.validate_3_1718855842(ref as_errorlist, ab_allowchange, ref as_supersededchain);
		// A 0 from the deeper call means the chain ended with no further superseding product,
		// which after a replacement is reported as 1.
		if ((bool)(cnt == (PBInt)0)) {
			cnt = (PBInt)1;
		}
		return cnt;
	}

	/// <summary>
	/// Public entry point, which starts the recursion with an empty chain.
	/// </summary>
	[PBFunctionAttribute("validate", new string[]{"ref string", "boolean"}, PBModifier.PUBLIC, PBFunctionType.FUNCVIRTUAL)]
	public virtual PBInt validate_2_345252223([PBArrayAttribute(typeof(PBString))] ref PBArray as_errorlist, PBBoolean ab_allowchange) {
		PBInt li_ret = PBInt.DefaultValue;
		PBArray las_supersedingchain = new PBUnboundedStringArray();
		li_ret = this.validate_3_1718855842(ref as_errorlist, ab_allowchange, ref las_supersedingchain);
		// A non-empty chain means at least one replacement happened, in which case a 0 is reported
		// as 1.
		if ((bool)(PBSystemFunctions.UpperBound(las_supersedingchain) > (PBLong)(PBInt)0 & li_ret == (PBInt)0)) {
			li_ret = (PBInt)1;
		}
		return li_ret;
	}

	/// <summary>
	/// Retrieves the inherited data store through of_saferetrieve, passing the line id converted to
	/// a string as its only argument, and returns that call's result.
	/// </summary>
	[PBFunctionAttribute("load", new string[]{"long"}, PBModifier.PUBLIC, PBFunctionType.FUNCVIRTUAL)]
	public virtual PBLong load(PBLong lineid) {
		c__n_ds_internalobj lds_1 = this.ids_data;
		return (PBLong)this.of_saferetrieve_1_1875022546_1583897533(lds_1, (PBUnboundedAnyArray)((PBArray)new PBBoundedStringArray(new PBArray.ArrayBounds(new int[]{1, 1}, false), new PBString[]{PBSystemFunctions.String( lineid )})).ToUnbounded( typeof(PBAny) ));
	}

	/// <summary>
	/// Computes the tax for row 1 from the currency amount read through column "3" in the quote
	/// header's currency and from quotelne_vatpercent, then stores it in quotelne_taxvalue; it
	/// returns 1 in every case.
	/// </summary>
	[PBFunctionAttribute("calculatetax", new string[]{"long"}, PBModifier.PUBLIC, PBFunctionType.FUNCVIRTUAL)]
	public virtual PBInt calculatetax(PBLong row) {
		PBDecimal ld_vatpercent = new PBDecimal(new decimal(0));
		PBLongLong ll_taxvalue = PBLongLong.DefaultValue;
		PBLongLong ll_vat = PBLongLong.DefaultValue;
		PBString currency_code = PBString.DefaultValue;
		currency_code = this.getquoteheaderobject().getitem((PBLong)(PBInt)1, (PBString)"quotehdr_fcurr");
		ld_vatpercent = new PBDecimal(this.getitemnumber((PBLong)(PBInt)1, (PBString)"quotelne_vatpercent"));
		ll_taxvalue = PBSystemFunctions.LongLong( this.getitemcurrency((PBLong)(PBInt)1, (PBString)"3", currency_code, (PBInt)0, (PBInt)1, (PBBoolean)false));
		// The decimal constructor yields 0.01, turning the percentage into a fraction, and the
		// product is rounded to 0 places. Example: 12345 at 20 percent gives 12345 × 20 × 0.01 =
		// 2469.
		ll_vat = (PBLongLong)PBSystemFunctions.Round( ((PBDecimal)ll_taxvalue * ld_vatpercent * new PBDecimal(new decimal(1, 0, 0, false, (byte)2))).ToPBDecimal(-1), (PBInt)0);
		// The result is written back as a string, using the same currency code and trailing
		// arguments that were used for reading.
		this.setitemcurrency((PBLong)(PBInt)1, (PBString)"quotelne_taxvalue", PBSystemFunctions.String( ll_vat ), currency_code, (PBInt)0, (PBInt)1);
		return (PBInt)1;
	}

	/// <summary>
	/// Determines the VAT percentage and tax code for row 1 and writes them to the line only where
	/// they differ; it returns 1 in every case. Setting resettaxcode discards the line's current
	/// tax code so that it is derived again.
	/// </summary>
	[PBFunctionAttribute("calculatevatpercentage", new string[]{"boolean"}, PBModifier.PUBLIC, PBFunctionType.FUNCVIRTUAL)]
	public virtual PBInt calculatevatpercentage(PBBoolean resettaxcode) {
		PBString ls_vatregcode = PBString.DefaultValue;
		PBString ls_taxcode = PBString.DefaultValue;
		PBString ls_sledgertaxcode = PBString.DefaultValue;
		PBString ls_ignorevat = PBString.DefaultValue;
		PBString ls_opco = PBString.DefaultValue;
		PBString ls_dcountry = PBString.DefaultValue;
		PBString ls_countrytype = PBString.DefaultValue;
		PBString ls_transactiontype = PBString.DefaultValue;
		PBString ls_vatpercent = PBString.DefaultValue;
		PBDecimal ld_vatpercent = new PBDecimal(new decimal(0));
		c__n_comdata_sledger lnv_sledger=null;
		c__n_comdata_proditem lnv_proditem=null;
		c__n_comdata_quote lnv_quote=null;
		PBString ls_tmpcountry = PBString.DefaultValue;
		IPBValue[] lv_countryout, lv_vatout;
		lnv_sledger = this.getsledgerobject();
		lnv_proditem = this.getproditemobject();
		lnv_quote = this.getquoteheaderobject();
		ls_opco = lnv_quote.getitem((PBLong)(PBInt)1, (PBString)"quotehdr_opco_code");
		if ((bool)resettaxcode) {
			ls_taxcode = "";
		}
		else {
			ls_taxcode = this.getitem((PBLong)(PBInt)1, (PBString)"quotelne_taxcode");
		}
		// The tax code is taken from the line first, then the sales ledger, then the product.
		if ((bool)(ls_taxcode == (PBString)"" | PBSystemFunctions.IsNull( ls_taxcode ))) {
			ls_sledgertaxcode = lnv_sledger.getitem((PBLong)(PBInt)1, (PBString)"sledger_taxcode");
			if ((bool)(ls_sledgertaxcode == (PBString)"" | PBSystemFunctions.IsNull( ls_sledgertaxcode ) )) {
				ls_taxcode = lnv_proditem.getitem((PBLong)(PBInt)1, (PBString)"proditem_vatcode");
			}
			else {
				ls_taxcode = ls_sledgertaxcode;
			}
		}
		// The delivery country is used only when the operating company's "vat by del address"
		// option is "1" and the quote type is WEB, compared case-insensitively; otherwise it stays
		// empty.
		ls_ignorevat = this.getappobj().getsystemoption("vat by del address", ls_opco);
		if ((bool)(ls_ignorevat == (PBString)"1" & PBSystemFunctions.Upper( this.getquoteheaderobject().getitem((PBLong)(PBInt)1, (PBString)"quotehdr_quotetype")) == PBSystemFunctions.Upper( (PBString)"WEB" ) )) {
			ls_dcountry = lnv_quote.getitem((PBLong)(PBInt)1, (PBString)"quotehdr_deliverycountry");
		}
		else {
			ls_dcountry = "";
		}
		// The stored rate is reused only when the tax code, operating company and delivery country
		// all match the last lookup. The sales ledger country and the VAT registration code are
		// not part of this check.
		if ((bool)(ls_taxcode == this.is_current_taxcode & ls_opco == this.is_current_vatopco & this.is_addresscountry == ls_dcountry)) {
			ld_vatpercent = new PBDecimal(this.id_current_vatrate);
		}
		else {
			// The country is recorded now, while the tax code and operating company are recorded
			// only after the rate query.
			this.is_addresscountry = ls_dcountry;
			ls_tmpcountry = "";
			// Matches the delivery country against country.country to find the VAT country code
			// for this operating company. The query is repeated while f_validateconnection reports
			// the connection as invalid.
			if ((bool)(ls_dcountry != (PBString)"")) {
				do	{
					lv_countryout = new IPBValue[]{ls_tmpcountry};
					PBSQL.Select(((PBSessionBase) PBSession.CurrentSession).RTThis,
						new DBStatement(new DBStatement(new string[]{"select vatcountry.countrycode  from dba.vatcountry,dba.country where vatcountry.isocountry = country.countrycode and country.country = ", " and vatcountry.opco = ", "    "}, new IPBValue[]{ls_dcountry, ls_opco}), new DBOutputVarInfo[]{new DBOutputVarInfo(false)}),
						new IPBValue[]{ls_dcountry, ls_opco}, lv_countryout, new PBDataType[]{PBDataType.String}, (PBTransaction)this.ids_data.itr_object);
					ls_tmpcountry = (PBString)lv_countryout[0];
				} while ((bool)!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
			}
			// When the delivery country gives no code, the sales ledger's country code is used
			// instead.
			if ((bool)(ls_tmpcountry == (PBString)"")) {
				ls_tmpcountry = lnv_sledger.getitem((PBLong)(PBInt)1, (PBString)"sledger_countrycode");
			}
			// The VAT registration code comes from the quote header, falling back to the sales
			// ledger.
			ls_vatregcode = lnv_quote.getitem((PBLong)(PBInt)1, (PBString)"quotehdr_vatregcode");
			if ((bool)(PBSystemFunctions.IsNull( ls_vatregcode ) | PBSystemFunctions.Trim( ls_vatregcode ) == (PBString)"")) {
				ls_vatregcode = lnv_sledger.getitem((PBLong)(PBInt)1, (PBString)"sledger_vatregcode");
			}
			// One query calls three database functions. It gets the country type from the
			// operating company, country and registration code, then the transaction type from
			// those, then the rate from the operating company, tax code, both types and today's
			// date. It is retried like the country lookup.
			do	{
				lv_vatout = new IPBValue[]{ls_countrytype, ls_transactiontype, ls_vatpercent};
				PBSQL.Select(((PBSessionBase) PBSession.CurrentSession).RTThis,
					new DBStatement(new DBStatement(new string[]{"select    \"DBA\".\"GetSalesVATCountryType\" (", ",", ")as sqls_vatcountrytype,   \"DBA\".\"GetSalesVATTransType\" (", ",sqls_vatcountrytype)as sqls_VATTransType,   \"DBA\".\"GetSalesVATRATE\" (", ",sqls_vatcountrytype,sqls_VATTransType,", ",today (*))as sqld_vatrate     from sys.dummy "}, new IPBValue[]{ls_opco, ls_tmpcountry, ls_vatregcode, ls_opco, ls_taxcode}), new DBOutputVarInfo[]{new DBOutputVarInfo(false), new DBOutputVarInfo(false), new DBOutputVarInfo(false)}),
					new IPBValue[]{ls_opco, ls_tmpcountry, ls_vatregcode, ls_opco, ls_taxcode}, lv_vatout, new PBDataType[]{PBDataType.String, PBDataType.String, PBDataType.String}, (PBTransaction)this.ids_data.itr_object);
				ls_countrytype = (PBString)lv_vatout[0];
				ls_transactiontype = (PBString)lv_vatout[1];
				ls_vatpercent = (PBString)lv_vatout[2];
			} while ((bool)!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
			// The rate arrives as a string and is converted with Dec before being cached.
			ld_vatpercent = new PBDecimal(PBSystemFunctions.Dec( ls_vatpercent ));
			// Save current values.;
			this.is_current_taxcode = ls_taxcode;
			this.is_current_vatopco = ls_opco;
			this.id_current_vatrate = new PBDecimal(ld_vatpercent);
		}
		// Each column is written only when the value differs or the column is null, so unchanged
		// columns are not set again.
		if ((bool)!PBSystemFunctions.IsNull( ld_vatpercent )) {
			if ((bool)(ls_taxcode != this.getitem((PBLong)(PBInt)1, (PBString)"quotelne_taxcode") | PBSystemFunctions.IsNull( this.getitem((PBLong)(PBInt)1, (PBString)"quotelne_taxcode") ))) {
				this.setitem((PBLong)(PBInt)1, (PBString)"quotelne_taxcode", ls_taxcode);
			}
			// The percentage is compared and stored in its string form.
			ls_vatpercent = PBSystemFunctions.String( ld_vatpercent );
			if ((bool)(ls_vatpercent != this.getitem((PBLong)(PBInt)1, (PBString)"quotelne_vatpercent") | PBSystemFunctions.IsNull( this.getitem((PBLong)(PBInt)1, (PBString)"quotelne_vatpercent") ))) {
				this.setitem((PBLong)(PBInt)1, (PBString)"quotelne_vatpercent", ls_vatpercent);
			}
		}
		return (PBInt)1;
	}
	#endregion	// Functions
}

