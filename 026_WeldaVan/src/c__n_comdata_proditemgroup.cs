/*
 * Wraps one product-item group and leaves all data work to a c__n_intdata_proditemgroup helper
 * that is created lazily. load forwards the group code and the operating-company code to that
 * helper in the same order, and returns the helper's long result as it is.
 */
using Sybase.PowerBuilder;

[PBGroupAttribute("n_comdata_proditemgroup", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comdata_proditemgroup : c__n_comdataobj_detail
{
	[PBFunctionAttribute("load", new string[]
	{
		"string",
		"string"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBLong load(PBString groupcode, PBString opcocode)
	{
		return getinternaldescendentobject().load(groupcode, opcocode);
	}

	[PBFunctionAttribute("getinternaldescendentobject", new string[]
	{
	}, (PBModifier)1, (PBFunctionType)4)]
	public virtual c__n_intdata_proditemgroup getinternaldescendentobject()
	{
		return (c__n_intdata_proditemgroup)getbaseinternalobject();
	}

	[PBFunctionAttribute("getnewinternalobjectname", new string[]
	{
	}, (PBModifier)0, (PBFunctionType)4)]
	public override PBString getnewinternalobjectname()
	{
		return new PBString("n_intdata_proditemgroup");
	}

	[PBFunctionAttribute("getbaseinternalobject", new string[]
	{
	}, (PBModifier)0, (PBFunctionType)4)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// The first call, or any call after the helper is no longer valid, creates a new helper
		// and registers it with the base class. Every later call returns the stored instance
		// without creating another.
		if (!PBSystemFunctions.IsValid(this.io_baseinternalobject))
		{
			this.io_baseinternalobject = (c__n_intdata_proditemgroup)base.CreateInstance(typeof(c__n_intdata_proditemgroup), new object[0]);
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

	public c__n_comdata_proditemgroup()
	{
		this._init();
	}

	/// <summary>
	/// When the value is an unbounded any-array, its contents fill a new instance, which is kept
	/// only if FromUnboundedAnyArray returns more than 0 and is otherwise replaced by null. Any
	/// other value is cast as it is and throws on a type mismatch.
	/// </summary>
	public static explicit operator c__n_comdata_proditemgroup(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray pBUnboundedAnyArray = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_proditemgroup val = new c__n_comdata_proditemgroup();
			if (val.FromUnboundedAnyArray(pBUnboundedAnyArray) > 0)
			{
				return val;
			}
			return null;
		}
		return (c__n_comdata_proditemgroup)v.Value;
	}
}
