/*
 * Fronts a product-item grouping, identified by a group code, an operating-company code and a
 * product reference, with a c__n_intdata_proditemgrouping helper that does the loading. load hands
 * all three keys to the helper in order and returns its long result untouched. The helper is
 * created the first time getbaseinternalobject runs.
 */
using Sybase.PowerBuilder;

[PBGroupAttribute("n_comdata_proditemgrouping", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comdata_proditemgrouping : c__n_comdataobj_detail
{
	[PBFunctionAttribute("load", new string[]
	{
		"string",
		"string",
		"string"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBLong load(PBString groupcode, PBString opcocode, PBString prodref)
	{
		return getinternaldescendentobject().load(groupcode, opcocode, prodref);
	}

	[PBFunctionAttribute("getinternaldescendentobject", new string[]
	{
	}, (PBModifier)1, (PBFunctionType)4)]
	public virtual c__n_intdata_proditemgrouping getinternaldescendentobject()
	{
		return (c__n_intdata_proditemgrouping)getbaseinternalobject();
	}

	[PBFunctionAttribute("getnewinternalobjectname", new string[]
	{
	}, (PBModifier)0, (PBFunctionType)4)]
	public override PBString getnewinternalobjectname()
	{
		return new PBString("n_intdata_proditemgrouping");
	}

	[PBFunctionAttribute("getbaseinternalobject", new string[]
	{
	}, (PBModifier)0, (PBFunctionType)4)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// When no valid helper is stored yet, one is created and registered through
		// setbaseinternalobject, so that the base class and this wrapper share the same object.
		// When a valid helper is already stored, it is returned as it is.
		if (!PBSystemFunctions.IsValid(this.io_baseinternalobject))
		{
			this.io_baseinternalobject = (c__n_intdata_proditemgrouping)base.CreateInstance(typeof(c__n_intdata_proditemgrouping), new object[0]);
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

	public c__n_comdata_proditemgrouping()
	{
		this._init();
	}

	/// <summary>
	/// An unbounded any-array becomes a new instance when FromUnboundedAnyArray reports a positive
	/// count, and null when it does not. Any other value goes through a plain cast, which throws if
	/// the value is of another type.
	/// </summary>
	public static explicit operator c__n_comdata_proditemgrouping(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray pBUnboundedAnyArray = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_proditemgrouping val = new c__n_comdata_proditemgrouping();
			if (val.FromUnboundedAnyArray(pBUnboundedAnyArray) > 0)
			{
				return val;
			}
			return null;
		}
		return (c__n_comdata_proditemgrouping)v.Value;
	}
}
