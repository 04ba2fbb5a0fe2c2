/*
 * Presents a quote to callers as a thin layer over a c__n_intdata_quote helper, which holds the
 * data and does the arithmetic. Each public method gets the helper through getinternalquote, which
 * casts the object that getbaseinternalobject creates on first use. The method then returns the
 * helper's result unchanged, so status codes and values mean whatever the helper defines. The two
 * validate overloads meet in one method that makes the by-ref call into the helper.
 */
using Sybase.PowerBuilder;

[PBGroupAttribute("n_comdata_quote", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comdata_quote : c__n_comdataobj_detail
{
	[PBFunctionAttribute("load", new string[]
	{
		"long"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBLong load(PBLong quoteid)
	{
		return getinternalquote().load(quoteid);
	}

	[PBFunctionAttribute("calculatetotals", new string[]
	{
		"long"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt calculatetotals(PBLong row)
	{
		return getinternalquote().calculatetotals(row);
	}

	[PBFunctionAttribute("getlineno", new string[]
	{
		"long"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBDecimal getlineno(PBLong insertposition)
	{
		return getinternalquote().getlineno(insertposition);
	}

	[PBFunctionAttribute("of_copytosaleshistory", new string[]
	{
	}, (PBModifier)1, (PBFunctionType)4)]
	public virtual PBInt of_copytosaleshistory()
	{
		return getinternalquote().copytosaleshistory();
	}

	[PBFunctionAttribute("calculatedefaults", new string[]
	{
		"long"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt calculatedefaults(PBLong row)
	{
		return getinternalquote().calculatedefaults(row);
	}

	[PBFunctionAttribute("getinternalquote", new string[]
	{
	}, (PBModifier)1, (PBFunctionType)4)]
	public virtual c__n_intdata_quote getinternalquote()
	{
		// Every wrapper method goes through this cast. It holds as long as io_baseinternalobject
		// was filled by getbaseinternalobject below, which only ever creates a c__n_intdata_quote.
		return (c__n_intdata_quote)getbaseinternalobject();
	}

	[PBFunctionAttribute("setcurrency", new string[]
	{
		"long",
		"string"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt setcurrency(PBLong row, PBString currencycode)
	{
		return getinternalquote().setcurrency(row, currencycode);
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
		return getinternalquote().getitemcurrency(row, column, currencycode, formatstyle, roundingstyle, includesymbol);
	}

	[PBFunctionAttribute("calculatepromotions", new string[]
	{
		"long"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt calculatepromotions(PBLong row)
	{
		return getinternalquote().calculatepromotions(row);
	}

	[PBFunctionAttribute("validate", new string[]
	{
		"string",
		"boolean"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt validate_2_345252223([PBArrayAttribute(typeof(PBString))] PBArray as_errorlist, PBBoolean ab_allowchange)
	{
		// as_errorlist is not a ref parameter here, so it is first copied into a local variable
		// that can be passed by ref. If the helper assigns a new array, that array stays in the
		// local variable and never reaches the caller's variable.
		PBArray pBArray = as_errorlist;
		return this.validate_2_345252223_2_n_intda1269552227(this.getinternalquote(), ref pBArray, ab_allowchange);
	}

	[PBFunctionAttribute("validate", new string[]
	{
		"string"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt validate_1_345252223([PBArrayAttribute(typeof(PBString))] PBArray as_errorlist)
	{
		PBArray pBArray = as_errorlist;
		// Calling validate without ab_allowchange is the same as passing true. The list goes
		// through the same local-copy path as in the two-argument overload.
		return this.validate_2_345252223_2_n_intda1269552227(this.getinternalquote(), ref pBArray, new PBBoolean(true));
	}

	[PBFunctionAttribute("getnewinternalobjectname", new string[]
	{
	}, (PBModifier)0, (PBFunctionType)4)]
	public override PBString getnewinternalobjectname()
	{
		// Names the same type that getbaseinternalobject creates. Keep the two in step if the
		// helper type changes.
		return new PBString("n_intdata_quote");
	}

	[PBFunctionAttribute("calculatetax", new string[]
	{
		"boolean"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt calculatetax(PBBoolean resettaxcode)
	{
		return getinternalquote().calculatetax(resettaxcode);
	}

	[PBFunctionAttribute("getbaseinternalobject", new string[]
	{
	}, (PBModifier)0, (PBFunctionType)4)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// The helper is created only when the stored one is missing or no longer valid, and it is
		// registered with setbaseinternalobject. Repeated calls return the same instance, so state
		// loaded by load is still there for calculatetotals, validate and the other methods.
		if (!PBSystemFunctions.IsValid(this.io_baseinternalobject))
		{
			this.io_baseinternalobject = (c__n_intdata_quote)base.CreateInstance(typeof(c__n_intdata_quote), new object[0]);
			this.setbaseinternalobject(this.io_baseinternalobject);
		}
		return this.io_baseinternalobject;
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
	/// Takes the helper as an explicit argument so that both validate overloads share one call
	/// site. The error list goes through by ref, and the helper's status is returned unchanged.
	/// </summary>
	public PBInt validate_2_345252223_2_n_intda1269552227(c__n_intdata_quote this__object, ref PBArray as_errorlist, PBBoolean ab_allowchange)
	{
		PBInt pBInt = this__object.validate_2_345252223(ref as_errorlist, ab_allowchange);
		return pBInt;
	}

	public c__n_comdata_quote()
	{
		this._init();
	}

	/// <summary>
	/// An unbounded any-array is read into a new quote wrapper, which is returned only if
	/// FromUnboundedAnyArray gives a positive result and null otherwise. Any other value is cast
	/// directly and throws if it is not a c__n_comdata_quote.
	/// </summary>
	public static explicit operator c__n_comdata_quote(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray pBUnboundedAnyArray = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_quote val = new c__n_comdata_quote();
			if (val.FromUnboundedAnyArray(pBUnboundedAnyArray) > 0)
			{
				return val;
			}
			return null;
		}
		return (c__n_comdata_quote)v.Value;
	}
}
