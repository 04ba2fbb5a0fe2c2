/*
 * Works out price, cost, discount and tax for the quote line in row 1 and writes the results back
 * into that row. Inputs come from row 1 of the quote header object and from the line's own
 * columns. They go as retrieval arguments to a short-lived datastore bound to
 * d_sp_calculateforcrm, whose first result row is then copied into the line. Two boolean arguments
 * choose whether the price and discount columns are overwritten, while the tax columns are always
 * written. The constructor binds the detail data object, and dataitemchanged clears the grouping
 * columns when the group flag is turned off.
 */
using Sybase.PowerBuilder;
using static Sybase.PowerBuilder.PBSystemFunctions;
using Sybase.PowerBuilder.WinWebDataWindowCommon;


internal partial class c__n_intdata_quotelne : c__n_internaldataobj_detail
{
#region functions

	/// <summary>
	/// Returns 1 after writing, or the datastore's row count when it is below 1, in which case no
	/// column is changed. For example, a failed retrieve returning -1 makes this return -1, and an
	/// empty result returns 0.
	/// </summary>
	[PBFunction("calculatepriceanddiscount", new [] {"boolean","boolean"}, PBModifier.Public, PBFunctionType.None)]
	public virtual PBInt calculatepriceanddiscount(PBBoolean ab_price, PBBoolean ab_discount)
	{
		PBString ls_opco = PBString.DefaultValue;
		PBString ls_buyer = PBString.DefaultValue;
		PBString ls_ledg = PBString.DefaultValue;
		PBString ls_whse = PBString.DefaultValue;
		PBString ls_fcurr = PBString.DefaultValue;
		PBDecimal ld_qty = new PBDecimal(0);
		PBLong ll_quoteno = PBLong.DefaultValue;
		c__n_ds lds_calcprice = null;
		PBLong ll_homeprice = PBLong.DefaultValue;
		PBLong ll_homeselldec = PBLong.DefaultValue;
		PBLong ll_fcurrprice = PBLong.DefaultValue;
		PBLong ll_fcurrselldec = PBLong.DefaultValue;
		PBLong ll_homecost = PBLong.DefaultValue;
		PBLong ll_homecostdec = PBLong.DefaultValue;
		PBLong ll_discount = PBLong.DefaultValue;
		PBLong ll_taxvalue = PBLong.DefaultValue;
		PBDecimal ll_taxrate = new PBDecimal(0);
		PBString ls_linedesc = PBString.DefaultValue;
		PBString ls_pricetype = PBString.DefaultValue;
		PBString ls_taxcode = PBString.DefaultValue;
		PBInt li_overwrite = PBInt.DefaultValue;
		PBInt li_allowlinediscount = PBInt.DefaultValue;
		PBInt li_allowoveralldiscount = PBInt.DefaultValue;
		PBInt li_allowsettlementdiscount = PBInt.DefaultValue;
		PBInt li_rows = PBInt.DefaultValue;
		PBInt li_return = PBInt.DefaultValue;
		PBString ls_homecurr = PBString.DefaultValue;

		if (((bool) ab_price))
		{
			li_allowlinediscount = 1;
		}
		else
		{
			li_allowlinediscount = 0;
		}
		if (((bool) ab_discount))
		{
			li_allowlinediscount = 1;
		}
		else
		{
			li_allowlinediscount = 0;
		}
		// Every header value is read from row 1 of the header object, and every line value from
		// row 1 of this object, so only a single line row is ever recalculated.
		ll_quoteno = getquoteheaderobject().getitemnumber(1, "quotehdr_quoteno");
		ls_fcurr = getquoteheaderobject().getitem(1, "quotehdr_fcurr");
		// A null foreign currency is passed as an empty string, so the retrieval always receives a
		// non-null currency argument.
		if (((bool) PBSystemFunctions.IsNull(ls_fcurr)))
		{
			ls_fcurr = "";
		}
		ls_opco = getquoteheaderobject().getitem(1, "quotehdr_opco_code");
		ls_ledg = getquoteheaderobject().getitem(1, "defaultledger");
		ld_qty = PBSystemFunctions.Dec(getitemquantity(1, "quotelne_qty", 2, 1));
		ls_buyer = getitem(1, "quotelne_cn_ref");
		ls_whse = getitem(1, "quotelne_warehousecode");
		ls_taxcode = getitem(1, "quotelne_taxcode");
		// The datastore is created for this call only and needs its transaction object set before
		// Retrieve can run.
		lds_calcprice = (c__n_ds) CreateInstance(typeof(c__n_ds), new object[0]);
		lds_calcprice.DataObject = "d_sp_calculateforcrm";
		lds_calcprice.of_settransobject(io_transactionobject);
		// Arguments are matched to the data object's retrieval arguments by position, so this
		// order must stay in step with d_sp_calculateforcrm.
		li_rows = lds_calcprice.Retrieve(ls_opco, ls_buyer, ls_fcurr, 
					ld_qty, ls_ledg, ll_quoteno, ls_whse, ls_taxcode, 
					1, 1);
		if (((bool) (li_rows < 1)))
		{
			//error occurred stop now
			return li_rows;
		}
		// Only the first result row is used. Each raw amount comes with its own decimals column,
		// and both are copied into the line together.
		ll_homeprice = lds_calcprice.GetItemNumber(1, "home_price_raw");
		ll_homeselldec = lds_calcprice.GetItemNumber(1, "home_selldecimals");
		ll_fcurrprice = lds_calcprice.GetItemNumber(1, "foreign_price_raw");
		ll_fcurrselldec = lds_calcprice.GetItemNumber(1, "foreign_selldecimals");
		ll_homecost = lds_calcprice.GetItemNumber(1, "home_cost_raw");
		ll_homecostdec = lds_calcprice.GetItemNumber(1, "home_costdecimals");
		ll_discount = lds_calcprice.GetItemNumber(1, "discount_raw");
		ls_linedesc = lds_calcprice.GetItemString(1, "linedesc");
		ls_pricetype = lds_calcprice.GetItemString(1, "pricetype");
		li_allowlinediscount = lds_calcprice.GetItemNumber(1, "allowlinediscount");
		li_allowoveralldiscount = lds_calcprice.GetItemNumber(1, "allowoveralldiscount");
		li_allowsettlementdiscount = lds_calcprice.GetItemNumber(1, "allowsettlementdiscount");
		ls_taxcode = lds_calcprice.GetItemString(1, "taxcode");
		ll_taxrate = lds_calcprice.GetItemNumber(1, "taxrate");
		ll_taxvalue = lds_calcprice.GetItemNumber(1, "taxvalue_raw");
		ls_homecurr = "";

		// With ab_price false, the description, sell prices, price type and cost keep their
		// current values.
		if (((bool) ab_price))
		{
			this.setitem(1, "quotelne_desc", ls_linedesc);
			this.setitemnumber(1, "quotelne_price", ll_homeprice);
			this.setitemnumber(1, "quotelne_selldecimals", ll_homeselldec);
			this.setitemnumber(1, "quotelne_fcurrprice", ll_fcurrprice);
			// Applies only on the price path: a null foreign sell-decimals value is stored as 2,
			// so quotelne_fselldecimals is never set to null here.
			if (((bool) PBSystemFunctions.IsNull(ll_fcurrselldec)))
			{
				ll_fcurrselldec = 2;
			}
			this.setitemnumber(1, "quotelne_fselldecimals", ll_fcurrselldec);
			this.setitem(1, "quotelne_sellpricetype", ls_pricetype);
			this.setitemnumber(1, "quotelne_costdecimals", ll_homecostdec);
			this.setitemnumber(1, "quotelne_costprice", ll_homecost);
		}

		// The discount is overwritten only when ab_discount is true, independently of ab_price.
		if (((bool) ab_discount))
		{
			this.setitemnumber(1, "quotelne_discount", ll_discount);
		}

		// Runs for every successful retrieve, even when both flags are false, so the tax code can
		// be replaced by the one the calculation returned.
		this.setitem(1, "quotelne_taxcode", ls_taxcode);
		this.setitemnumber(1, "quotelne_vatpercent", ll_taxrate);
		this.setitemnumber(1, "quotelne_taxvalue", ll_taxvalue);


		return new PBInt(1);
	}

	/// <summary>
	/// Always returns 1. The flag it stores is reset to false by the constructor.
	/// </summary>
	[PBFunction("delaycalculatetotals", new [] {"boolean"}, PBModifier.Public, PBFunctionType.None)]
	public virtual PBInt delaycalculatetotals(PBBoolean delay)
	{
		ib_delaycalculateheadertotals = delay;

		return new PBInt(1);
	}
#endregion

	#region init

	partial void _init();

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
		// Base construction runs first so the ids_data datastore exists before its data object and
		// table name are assigned here.
		base.constructor();
		ids_data.DataObject = "d_detail_quotelne";
		is_maintablename = "quotelne";
		ib_delaycalculateheadertotals = new PBBoolean(false);

		return new PBLong(0);
	}

	[PBEvent("dataitemchanged")]
	public override PBLong dataitemchanged(PBLong row, PBDWObject dwo, PBString data)
	{
		// The base handler runs before the grouping check, and its return value is ignored because
		// this handler always returns 0.
		base.dataitemchanged(row, dwo, data);

		// Triggers only for row 1, a valid column object named quotelne_thisisagroup, and new data
		// that is null or anything other than "1". For example, unticking the box with "0" clears
		// the settings, while "1" leaves them as they are.
		if (((bool) (row == 1 & !PBSystemFunctions.IsNull(new PBAny(dwo)) & PBSystemFunctions.IsValid(dwo)))
			&& ((bool) (dwo["name", PBBoolean.True] == (PBAny) new PBString("quotelne_thisisagroup")))
			&& !((bool) (!PBSystemFunctions.IsNull(data) & data == "1")))
		{
			// Resets every group-related option together, so no leftover table, page, subtotal or
			// title settings survive once the line is no longer a group.
			this.setitem(1, "quotelne_thisisagroup", "0");
			this.setitem(1, "quotelne_pricewithgroupp", "0");
			this.setitem(1, "quotelne_subtotalgroup", "0");
			this.setitem(1, "quotelne_newtableforgroup", "0");
			this.setitem(1, "quotelne_newpageforgroup", "0");
			this.setitem(1, "quotelne_grouptitle", "");
		}

		return new PBLong(0);
	}
	#endregion

	/// <summary>
	/// Forwards to validate_3_1718855842 on the given instance. The error list and superseded chain
	/// are passed by reference, so the callee's changes reach the caller.
	/// </summary>
	private PBInt validate_3_1718855842_3_n_intd527009404(c__n_intdata_quotelne this__object, ref PBArray as_errorlist, PBBoolean ab_allowchange, ref PBArray as_supersededchain)
	{
		PBInt __power_builder_result;

		__power_builder_result = this__object.validate_3_1718855842(ref as_errorlist, ab_allowchange, ref as_supersededchain);

		return __power_builder_result;
	}


	/// <summary>
	/// Calls of_saferetrieve_1_1875022546 with a new unbounded array filled from args through
	/// AssignFrom, rather than with args itself.
	/// </summary>
	public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
	{
		PBInt __power_builder_result;
		PBArray args__ = new PBUnboundedAnyArray();
		args__.AssignFrom(args);

		__power_builder_result = this__object.of_saferetrieve_1_1875022546(args__);

		return __power_builder_result;

	}

	#region variables
	/// <summary>
	/// Starts as true, while the other flags below begin at the PBBoolean default.
	/// </summary>
	[PBVariable(VariableTypeKind.InstanceVariable, "ib_calculatetax", null, "n_intdata_quotelne", true, typeof(PBBoolean), PBModifier.Protected, "= true" )]
	protected PBBoolean ib_calculatetax = new PBBoolean(true);

	[PBVariable(VariableTypeKind.InstanceVariable, "ib_allowlinediscount", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBBoolean ib_allowlinediscount = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "ib_allowoveralldiscount", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBBoolean ib_allowoveralldiscount = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "ib_allowsettlementdiscont", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBBoolean ib_allowsettlementdiscont = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "ib_specialcategprice", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBBoolean ib_specialcategprice = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "il_discountpercent", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBLong il_discountpercent = PBLong.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "ii_exists_disctypes", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBInt ii_exists_disctypes = PBInt.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "ii_exists_disctypeg", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBInt ii_exists_disctypeg = PBInt.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "ii_exists_disctypea", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBInt ii_exists_disctypea = PBInt.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "is_exists_disctypesledgerid", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBString is_exists_disctypesledgerid = PBString.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "is_exists_disctypeopco", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBString is_exists_disctypeopco = PBString.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "ii_exists_cptypes", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBInt ii_exists_cptypes = PBInt.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "is_exists_sptypesledgerid", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBString is_exists_sptypesledgerid = PBString.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "is_exists_sptypeopco", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBString is_exists_sptypeopco = PBString.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "ii_exists_stockbywarehouse_sellprice", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBInt ii_exists_stockbywarehouse_sellprice = PBInt.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "ii_exists_stockbywarehouse_costprice", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBInt ii_exists_stockbywarehouse_costprice = PBInt.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "is_exists_stockbywarehouse_opco", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBString is_exists_stockbywarehouse_opco = PBString.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "is_current_taxcode", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBString is_current_taxcode = PBString.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "is_current_vatopco", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBString is_current_vatopco = PBString.DefaultValue;

	[PBVariable(VariableTypeKind.InstanceVariable, "id_current_vatrate", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBDecimal id_current_vatrate = new PBDecimal(0);

	/// <summary>
	/// These three strings start as empty strings rather than at the PBString default.
	/// </summary>
	[PBVariable(VariableTypeKind.InstanceVariable, "is_current_homecurrequivalent", null, "n_intdata_quotelne", "", typeof(PBString), PBModifier.Protected, "= ''" )]
	protected PBString is_current_homecurrequivalent = new PBString("");

	[PBVariable(VariableTypeKind.InstanceVariable, "is_current_homecurrequivalent_opco", null, "n_intdata_quotelne", "", typeof(PBString), PBModifier.Protected, "= ''" )]
	protected PBString is_current_homecurrequivalent_opco = new PBString("");

	[PBVariable(VariableTypeKind.InstanceVariable, "is_addresscountry", null, "n_intdata_quotelne", "", typeof(PBString), PBModifier.Protected, "= ''" )]
	protected PBString is_addresscountry = new PBString("");

	[PBVariable(VariableTypeKind.InstanceVariable, "is_bespokefunctionsexist", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBString is_bespokefunctionsexist = PBString.DefaultValue;

	/// <summary>
	/// Stored by delaycalculatetotals and set to false by the constructor.
	/// </summary>
	[PBVariable(VariableTypeKind.InstanceVariable, "ib_delaycalculateheadertotals", null, "n_intdata_quotelne", null, null, PBModifier.Protected, "" )]
	protected PBBoolean ib_delaycalculateheadertotals = PBBoolean.DefaultValue;
#endregion

#region construction and destruction

	/// <summary>
	/// If no part of the class implements _init, this call has no effect.
	/// </summary>
	public c__n_intdata_quotelne()
	{
		this._init();
	}

	/// <summary>
	/// A PBAny holding an unbounded any array is turned into a new instance through
	/// FromUnboundedAnyArray, and the cast gives null when that call does not return a positive
	/// value. Any other value is cast directly, which throws InvalidCastException if it is some
	/// unrelated type.
	/// </summary>
	public static explicit operator c__n_intdata_quotelne(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray a = (PBUnboundedAnyArray) v.Value;
            var b = new c__n_intdata_quotelne();
            return b.FromUnboundedAnyArray(a) > 0 ? b : null;
		}
		return (c__n_intdata_quotelne) v.Value;
	}
	#endregion
}
