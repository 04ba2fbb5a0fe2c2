/*
 * Represents a single quote line as a one-row object whose data and pricing logic live in a
 * c__n_intdata_quotelne helper, created on first use by getbaseinternalobject. The calculate
 * methods and the line-position accessors accept only row 1 and return -1 for any other row
 * without touching the helper. For any other row, getitemquantity returns an empty string and
 * setitemquantity returns 0. The currency, tax, VAT, load, delay and validate calls pass straight
 * to the helper with no row check, so the helper alone decides how they treat a row.
 */
using Sybase.PowerBuilder;

[PBGroupAttribute("n_comdata_quoteline", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comdata_quoteline : c__n_comdataobj_detail
{
	[PBFunctionAttribute("calculatedefaults", new string[]
	{
		"long"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt calculatedefaults(PBLong row)
	{
		// The line holds exactly one row, so any other index, such as 0 or 2, gives -1. In that
		// case the helper's calculatedefaults, which takes no row, is never called.
		if (row != 1)
		{
			return new PBInt(-1);
		}
		return getinternalquoteline().calculatedefaults();
	}

	[PBFunctionAttribute("calculateprice", new string[]
	{
		"long"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt calculateprice(PBLong row)
	{
		if (row != 1)
		{
			return new PBInt(-1);
		}
		return getinternalquoteline().calculateprice();
	}

	[PBFunctionAttribute("calculatediscount", new string[]
	{
		"long"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt calculatediscount(PBLong row)
	{
		if (row != 1)
		{
			return new PBInt(-1);
		}
		return getinternalquoteline().calculatediscount();
	}

	[PBFunctionAttribute("setlineposition", new string[]
	{
		"long",
		"long"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt setlineposition(PBLong row, PBLong insertposition)
	{
		// After the row check, only insertposition is forwarded, and the helper never receives the
		// row.
		if (row != 1)
		{
			return new PBInt(-1);
		}
		return getinternalquoteline().setlineposition(insertposition);
	}

	[PBFunctionAttribute("getlineposition", new string[]
	{
		"long"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt getlineposition(PBLong row)
	{
		if (row != 1)
		{
			return new PBInt(-1);
		}
		return (PBInt)getinternalquoteline().getlineposition();
	}

	[PBFunctionAttribute("getitemquantity", new string[]
	{
		"long",
		"string",
		"integer",
		"integer"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBString getitemquantity(PBLong row, PBString column, PBInt formatstyle, PBInt roundingstyle)
	{
		// For a wrong row this returns an empty string instead of a status code. For row 1, the
		// row is still passed on, because the helper's quantity accessor takes it as an argument.
		if (row != 1)
		{
			return new PBString("");
		}
		return getinternalquoteline().getitemquantity(row, column, formatstyle, roundingstyle);
	}

	[PBFunctionAttribute("getitemcurrencymask", new string[]
	{
		"long",
		"string",
		"string",
		"integer",
		"boolean"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBString getitemcurrencymask(PBLong row, PBString column, PBString currencycode, PBInt formatstyle, PBBoolean includesymbol)
	{
		// There is no row guard here: row goes straight to the helper, so whatever the helper does
		// with a row other than 1 decides the result.
		return getinternalquoteline().getitemcurrencymask(row, column, currencycode, formatstyle, includesymbol);
	}

	[PBFunctionAttribute("getitemcurrency", new string[]
	{
		"long",
		"string",
		"string",
		"integer",
		"integer",
		"boolean"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBString getitemcurrency(PBLong row, PBString column, PBString currencycode, PBInt formatstyle, PBInt roundingstyle, PBBoolean includesymbol)
	{
		return getinternalquoteline().getitemcurrency(row, column, currencycode, formatstyle, roundingstyle, includesymbol);
	}

	[PBFunctionAttribute("setitemcurrency", new string[]
	{
		"long",
		"string",
		"string",
		"string",
		"integer",
		"integer"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt setitemcurrency(PBLong row, PBString column, PBString currencyvalue, PBString currencycode, PBInt formatstyle, PBInt roundingstyle)
	{
		return getinternalquoteline().setitemcurrency(row, column, currencyvalue, currencycode, formatstyle, roundingstyle);
	}

	[PBFunctionAttribute("setitemquantity", new string[]
	{
		"long",
		"string",
		"string",
		"integer",
		"integer"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt setitemquantity(PBLong row, PBString column, PBString formattedquantity, PBInt formatstyle, PBInt roundingstyle)
	{
		// Unlike the calculate methods, a row other than 1 gives 0 here rather than -1. For row 1,
		// the helper's result is cast to PBInt before it is returned.
		if (row != 1)
		{
			return new PBInt(0);
		}
		return (PBInt)getinternalquoteline().setitemquantity(row, column, formattedquantity, formatstyle, roundingstyle);
	}

	[PBFunctionAttribute("getinternalquoteline", new string[]
	{
	}, (PBModifier)1, (PBFunctionType)4)]
	public virtual c__n_intdata_quotelne getinternalquoteline()
	{
		// All line methods rely on this cast, which holds as long as the stored internal object
		// came from getbaseinternalobject below.
		return (c__n_intdata_quotelne)getbaseinternalobject();
	}

	[PBFunctionAttribute("validate", new string[]
	{
		"ref string",
		"boolean"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt validate_2_345252223([PBArrayAttribute(typeof(PBString))] ref PBArray as_errorlist, PBBoolean ab_allowchange)
	{
		// Here the error list is a ref parameter and is passed through directly. Unlike the quote
		// wrapper's by-value overload, an array that the helper puts in its place does reach the
		// caller.
		return this.validate_2_345252223_2_n_intda378094213(this.getinternalquoteline(), ref as_errorlist, ab_allowchange);
	}

	[PBFunctionAttribute("validate", new string[]
	{
		"ref string"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt validate_1_345252223([PBArrayAttribute(typeof(PBString))] ref PBArray as_errorlist)
	{
		// Leaving out ab_allowchange means true.
		return this.validate_2_345252223_2_n_intda378094213(this.getinternalquoteline(), ref as_errorlist, new PBBoolean(true));
	}

	[PBFunctionAttribute("load", new string[]
	{
		"long"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBLong load(PBLong lineid)
	{
		return getinternalquoteline().load(lineid);
	}

	[PBFunctionAttribute("getnewinternalobjectname", new string[]
	{
	}, (PBModifier)0, (PBFunctionType)4)]
	public override PBString getnewinternalobjectname()
	{
		return new PBString("n_intdata_quotelne");
	}

	[PBFunctionAttribute("calculatetax", new string[]
	{
		"long"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt calculatetax(PBLong row)
	{
		// Unlike the row-guarded calculations, tax sends its row straight to the helper.
		return getinternalquoteline().calculatetax(row);
	}

	[PBFunctionAttribute("calculatevatpercentage", new string[]
	{
		"boolean"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt calculatevatpercentage(PBBoolean resettaxcode)
	{
		return getinternalquoteline().calculatevatpercentage(resettaxcode);
	}

	[PBFunctionAttribute("getbaseinternalobject", new string[]
	{
	}, (PBModifier)0, (PBFunctionType)4)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// A new helper is created and registered only when the stored one is missing or no longer
		// valid. Otherwise the existing instance is returned, so a line loaded once stays
		// available to every later call.
		if (!PBSystemFunctions.IsValid(this.io_baseinternalobject))
		{
			this.io_baseinternalobject = (c__n_intdata_quotelne)base.CreateInstance(typeof(c__n_intdata_quotelne), new object[0]);
			this.setbaseinternalobject(this.io_baseinternalobject);
		}
		return this.io_baseinternalobject;
	}

	[PBFunctionAttribute("calculatepriceanddiscount", new string[]
	{
		"long"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt calculatepriceanddiscount(PBLong row)
	{
		// This uses the same row-1 guard as calculateprice. When the row check passes, the
		// helper's combined method is called without a row.
		if (row != 1)
		{
			return new PBInt(-1);
		}
		return getinternalquoteline().calculatepriceanddiscount();
	}

	[PBFunctionAttribute("delaycalculatetotals", new string[]
	{
		"boolean"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt delaycalculatetotals(PBBoolean delay)
	{
		// There is no row argument, so nothing is checked, and the flag goes to the helper exactly
		// as given.
		return getinternalquoteline().delaycalculatetotals(delay);
	}

	[PBEventAttribute("create")]
	public override void create()
	{
		base.create();
	}

	[PBEventAttribute("destroy")]
	public override void destroy()
	{
		base.destroy();
	}

	/// <summary>
	/// Lets both validate overloads share one call into the helper, passing the caller's error list
	/// by ref and returning the helper's status unchanged.
	/// </summary>
	public PBInt validate_2_345252223_2_n_intda378094213(c__n_intdata_quotelne this__object, ref PBArray as_errorlist, PBBoolean ab_allowchange)
	{
		PBInt pBInt = this__object.validate_2_345252223(ref as_errorlist, ab_allowchange);
		return pBInt;
	}

	public c__n_comdata_quoteline()
	{
		this._init();
	}

	/// <summary>
	/// An unbounded any-array is turned into a new line wrapper, which is returned only if
	/// FromUnboundedAnyArray reports a positive result and null otherwise. Any other value is cast
	/// directly and throws if it is not this type.
	/// </summary>
	public static explicit operator c__n_comdata_quoteline(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray pBUnboundedAnyArray = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_quoteline val = new c__n_comdata_quoteline();
			if (val.FromUnboundedAnyArray(pBUnboundedAnyArray) > 0)
			{
				return val;
			}
			return null;
		}
		return (c__n_comdata_quoteline)v.Value;
	}
}
