/*
 * Wraps a list of quote lines held in a data object and turns a row's raw cell values into
 * formatted quantity and currency strings. Quantity formatting configures a shared quantity helper
 * from the row's type, decimals, factor and split flag, then hands it the raw cell text. Currency
 * formatting goes through a single-line quote-line object. The quote header, quote line and
 * product item helpers are each created through the application's object factory on first use and
 * then kept. Each is reloaded only when it is empty or holds a different record, so repeated calls
 * for the same row read the database once.
 */
using Sybase.PowerBuilder;

[PBGroup("n_intlist_quotelne", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 jdoe 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
[PBFieldInfoCollection("is_maintablename", "quotelne", typeof(PBString))]
internal class c__n_intlist_quotelne : c__n_internaldataobj_list
{
	[PBVariable(VariableTypeKind.Instance, "in_quotehdr", null, "n_intlist_quotelne", null, null, PBModifier.Protected, "")]
	protected c__n_comdata_quote in_quotehdr;
	[PBVariable(VariableTypeKind.Instance, "in_quoteline", null, "n_intlist_quotelne", null, null, PBModifier.Protected, "")]
	protected c__n_comdata_quoteline in_quoteline;
	[PBVariable(VariableTypeKind.Instance, "io_proditemquantity", null, "n_intlist_quotelne", null, null, PBModifier.Protected, "")]
	protected c__n_com_proditemquantity io_proditemquantity;
	[PBVariable(VariableTypeKind.Instance, "io_currencyvalue", null, "n_intlist_quotelne", null, null, PBModifier.Protected, "")]
	protected c__n_com_currencyvalue io_currencyvalue;
	[PBVariable(VariableTypeKind.Instance, "in_proditem_offline", null, "n_intlist_quotelne", null, null, PBModifier.Protected, "")]
	protected c__n_comdata_proditem in_proditem_offline;
		[PBFunction("getitemquantity", new[] {"long","string","integer","integer"}, PBModifier.Public, PBFunctionType.Public)]
	public virtual PBString getitemquantity (PBLong row, PBString column, PBInt formatstyle, PBInt roundingstyle)
	{
		PBString ls_itemquantity = PBString.DefaultValue;
		c__n_com_proditemquantity nvo_proditemqty = null;
		PBString ls_inputquantity = PBString.DefaultValue;
		// The cell is read before the bounds check below; a row past the last one then returns an
		// empty string instead of a formatted value.
		ls_inputquantity = this.getitem (row, column);
		if ((PBBoolean) ((PBLong) this.rowcount ()<row))
		{
			return new PBString ("");
		}
		// The returned helper is shared and has just been reconfigured for this row, so its
		// settings always reflect the most recent row asked for.
		nvo_proditemqty = this.getquantityobject (row);
		// A positive return from setquantity counts as success; zero or a negative value yields an
		// empty string rather than a partly formatted quantity.
		if ((PBBoolean) ((PBLong) nvo_proditemqty.setquantity (ls_inputquantity, new PBInt (0), roundingstyle)>(PBLong) new PBInt (0)))
		{
			ls_itemquantity = nvo_proditemqty.getquantity (formatstyle);
		}
		else
		{
			ls_itemquantity = new PBString ("");
		}
		return ls_itemquantity;
	}

		[PBFunction("getquantityobject", new[] {"long"}, PBModifier.Public, PBFunctionType.Public)]
	public virtual c__n_com_proditemquantity getquantityobject (PBLong row)
	{
		PBInt li_proditemqtydecimals = PBInt.DefaultValue;
		PBInt li_proditemqtyfactor = PBInt.DefaultValue;
		PBBoolean ib_allowsplit = PBBoolean.DefaultValue;
		PBString ls_quantitytype = PBString.DefaultValue;
		// The helper is created once and reused; every call overwrites its type, decimals, factor
		// and split settings.
		if ((PBBoolean) !PBSystemFunctions.IsValid ((PBPowerObject) this.io_proditemquantity))
		{
			this.io_proditemquantity = this.getappobj ().getobjectfactory ().getproditemquantity ();
		}
		// The type is upper-cased before it is passed on, so a type stored in lower case reaches
		// the helper in upper case.
		ls_quantitytype = ((PBString) PBSystemFunctions.Upper (this.getitem (row, new PBString("quotelne_qtytype"))));
		li_proditemqtydecimals = (PBInt) this.getitemnumber (row, new PBString("quotelne_qtydecimal"));
		li_proditemqtyfactor = (PBInt) this.getitemnumber (row, new PBString("quotelne_qtyfactor"));
		// Split is allowed only when the stored value equals exactly 1; 0 or 2, for example, both
		// give false.
		ib_allowsplit = (PBBoolean) (this.getitemnumber (row, new PBString("quotelne_allowsplit"))==new PBDecimal (1m));
		this.io_proditemquantity.setquantitytype (ls_quantitytype);
		this.io_proditemquantity.setquantitydecimals ((PBLong) li_proditemqtydecimals);
		this.io_proditemquantity.setquantityfactor ((PBLong) li_proditemqtyfactor);
		this.io_proditemquantity.setallowsplit (ib_allowsplit);
		return this.io_proditemquantity;
	}

		[PBFunction("getcurrencyobject", new[] {"long"}, PBModifier.Private, PBFunctionType.Public)]
	public virtual c__n_com_currencyvalue getcurrencyobject (PBLong row)
	{
		// The same helper instance is returned on every call after the first.
		if ((PBBoolean) !PBSystemFunctions.IsValid ((PBPowerObject) this.io_currencyvalue))
		{
			this.io_currencyvalue = this.getappobj ().getobjectfactory ().getcurrencyvalue ();
		}
		return this.io_currencyvalue;
	}

		[PBFunction("getitemcurrencymask", new[] {"long","string","string","integer","boolean"}, PBModifier.Public, PBFunctionType.Public)]
	public virtual PBString getitemcurrencymask (PBLong row, PBString column, PBString currencycode, PBInt formatstyle, PBBoolean includesymbol)
	{
		PBString currenytmask = PBString.DefaultValue;
		// The quote-line object holds only the line for this row, so it is always addressed at its
		// row 1; its result is then converted to a string.
		currenytmask = PBSystemFunctions.String ((PBAny) this.getquotelineobject (row).getitemcurrencymask ((PBLong) new PBInt (1), column, currencycode, formatstyle, includesymbol));
		return currenytmask;
	}

		[PBFunction("getitemcurrency", new[] {"long","string","string","integer","integer","boolean"}, PBModifier.Public, PBFunctionType.Public)]
	public virtual PBString getitemcurrency (PBLong row, PBString column, PBString currencycode, PBInt formatstyle, PBInt roundingstyle, PBBoolean includesymbol)
	{
		PBString lostringcurr = PBString.DefaultValue;
		// Same single-line lookup as the currency mask above, with rounding applied as well.
		lostringcurr = PBSystemFunctions.String ((PBAny) this.getquotelineobject (row).getitemcurrency ((PBLong) new PBInt (1), column, currencycode, formatstyle, roundingstyle, includesymbol));
		return lostringcurr;
	}

		[PBFunction("getproditemobject", new[] {"long"}, PBModifier.Private, PBFunctionType.Public)]
	public virtual c__n_comdata_proditem getproditemobject (PBLong row)
	{
		PBString ls_proditemref = PBString.DefaultValue;
		PBString ls_opco = PBString.DefaultValue;
		// The operating company code is read before the row count check and is passed to every
		// load below, including the empty-list case.
		ls_opco = this.getitem (row, new PBString("homecurrency_opco_code"));
		ls_proditemref = new PBString ("");
		if ((PBBoolean) !PBSystemFunctions.IsValid ((PBPowerObject) this.in_proditem_offline))
		{
			this.in_proditem_offline = this.getappobj ().getobjectfactory ().getproditem ();
		}
		if ((PBBoolean) (this.rowcount ()>(PBLong) new PBInt (0)))
		{
			ls_proditemref = this.getitem (row, new PBString("quotelne_cn_ref"));
			// Reloads when nothing is loaded yet or when the loaded product reference differs from
			// this row's. If rows 3 and 4 share a reference, asking for 3 and then 4 loads only
			// once.
			if ((PBBoolean) (this.in_proditem_offline.rowcount ()<(PBLong) new PBInt (1)))
			{
				this.in_proditem_offline.load (ls_opco, ls_proditemref);
			}
			else
				if ((PBBoolean) (this.in_proditem_offline.getitem ((PBLong) new PBInt (1), new PBString("proditem_prodref"))!=ls_proditemref))
				{
					this.in_proditem_offline.load (ls_opco, ls_proditemref);
				}
		}
		else
		{
			// With no rows in the list, the helper is loaded with an empty reference for the same
			// company.
			this.in_proditem_offline.load (ls_opco, new PBString (""));
		}
		return this.in_proditem_offline;
	}

		[PBFunction("getquoteheaderobject", new[] {"long"}, PBModifier.Private, PBFunctionType.Public)]
	public virtual c__n_comdata_quote getquoteheaderobject (PBLong row)
	{
		PBLong ll_quoteno = PBLong.DefaultValue;
		ll_quoteno = (PBLong) new PBInt (0);
		if ((PBBoolean) !PBSystemFunctions.IsValid ((PBPowerObject) this.in_quotehdr))
		{
			this.in_quotehdr = this.getappobj ().getobjectfactory ().getquote ();
		}
		if ((PBBoolean) (this.rowcount ()>(PBLong) new PBInt (0)))
		{
			// The quote number is converted from the cell value with Long before loading, while
			// the check below compares the raw cell values directly.
			ll_quoteno = PBSystemFunctions.Long ((PBAny) this.getitem (row, new PBString("quotelne_quoteno")));
			if ((PBBoolean) (this.in_quotehdr.rowcount ()<(PBLong) new PBInt (1)))
			{
				this.in_quotehdr.load (ll_quoteno);
			}
			else
				if ((PBBoolean) (this.in_quotehdr.getitem ((PBLong) new PBInt (1), new PBString("quotehdr_quoteno"))!=this.getitem (row, new PBString("quotelne_quoteno"))))
				{
					this.in_quotehdr.load (ll_quoteno);
				}
		}
		else
		{
			// An empty list loads quote number 0 into the helper.
			this.in_quotehdr.load ((PBLong) new PBInt (0));
		}
		return this.in_quotehdr;
	}

		[PBFunction("getquotelineobject", new[] {"long"}, PBModifier.Private, PBFunctionType.Public)]
	public virtual c__n_comdata_quoteline getquotelineobject (PBLong row)
	{
		PBLong ll_lineid = PBLong.DefaultValue;
		ll_lineid = (PBLong) new PBInt (0);
		if ((PBBoolean) !PBSystemFunctions.IsValid ((PBPowerObject) this.in_quoteline))
		{
			this.in_quoteline = this.getappobj ().getobjectfactory ().getquoteline ();
		}
		if ((PBBoolean) (this.rowcount ()>(PBLong) new PBInt (0)))
		{
			// The line id is read as a number and compared as a double against row 1 of the loaded
			// line to decide whether a reload is needed.
			ll_lineid = (PBLong) this.getitemnumber (row, new PBString("quotelne_lineid"));
			if ((PBBoolean) (this.in_quoteline.rowcount ()<(PBLong) new PBInt (1)))
			{
				this.in_quoteline.load (ll_lineid);
			}
			else
				if ((PBBoolean) (this.in_quoteline.getitemnumber ((PBLong) new PBInt (1), new PBString("quotelne_lineid"))!=(PBDouble) ll_lineid))
				{
					this.in_quoteline.load (ll_lineid);
				}
		}
		else
		{
			// An empty list loads line id 0.
			this.in_quoteline.load ((PBLong) new PBInt (0));
		}
		return this.in_quoteline;
	}

	#region events
	[PBEvent("create")]
	public override void create ()
	{
		base.create ();
	}

	[PBEvent("destroy")]
	public override void destroy ()
	{
		base.destroy ();
	}

	[PBEventToken(PBEventTokens.Line)]
	[PBEvent("constructor")]
	public override PBLong constructor ()
	{
		base.constructor ();
		// Binds the internal store to the quote-line list layout and sets the main table name,
		// repeating the default given in the field info attribute.
		this.ids_data.DataObject = new PBString("d_list_quotelne");
		this.is_maintablename = new PBString("quotelne");
		// Returns 0 from the constructor event.
		return (PBLong) new PBInt (0);
	}

	#endregion events

	#region constructors
	public c__n_intlist_quotelne ()
	{
		// Runs the generated initialisation for the instance.
		this._init ();
	}
	#endregion constructors

	#region user conversion method
	/// <summary>
	/// Converts the specified object into the current class type.
	/// </summary>
	/// <param name="v">An object value to be converted into the current type.</param>
	/// <returns>An instance of the current class.</returns>
	public static explicit operator c__n_intlist_quotelne (PBAny v)
	{
		// An unbounded any array is unpacked into a new instance; if FromUnboundedAnyArray returns
		// zero or less, the conversion yields null.
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray any = (PBUnboundedAnyArray) v.Value;
			c__n_intlist_quotelne newObj = new c__n_intlist_quotelne ();
			if (newObj.FromUnboundedAnyArray (any)>0)
				return newObj;
			else
				return null;
		}
		else
			return (c__n_intlist_quotelne) v.Value;
	}

	#endregion user conversion method
}
