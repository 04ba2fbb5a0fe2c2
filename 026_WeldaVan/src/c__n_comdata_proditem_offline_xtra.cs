/*
 * Presents one extra product-item record through a wrapper that owns a c__n_intdata_proditem_xtra
 * helper, which is created on first use and registered with the base class. load passes the
 * operating company and product code to that helper and returns its long result unchanged. Every
 * call reaches the helper through getbaseinternalobject, so the helper always exists before any
 * work is done.
 */
using Sybase.PowerBuilder;

[PBGroupAttribute("n_comdata_proditem_offline_xtra", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comdata_proditem_offline_xtra : c__n_comdataobj_detail
{
	[PBFunctionAttribute("load", new string[]
	{
		"string",
		"string"
	}, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBLong load(PBString operatingcompany, PBString productcode)
	{
		return getinternaldescendentobject().load(operatingcompany, productcode);
	}

	[PBFunctionAttribute("getinternaldescendentobject", new string[]
	{
	}, (PBModifier)1, (PBFunctionType)4)]
	public virtual c__n_intdata_proditem_xtra getinternaldescendentobject()
	{
		return (c__n_intdata_proditem_xtra)getbaseinternalobject();
	}

	[PBFunctionAttribute("getnewinternalobjectname", new string[]
	{
	}, (PBModifier)0, (PBFunctionType)4)]
	public override PBString getnewinternalobjectname()
	{
		return new PBString("n_intdata_proditem_xtra");
	}

	[PBFunctionAttribute("getbaseinternalobject", new string[]
	{
	}, (PBModifier)0, (PBFunctionType)4)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// IsValid is false when the field holds no live object, either before the first call or
		// after the helper is destroyed. In that case a new helper is made and handed to
		// setbaseinternalobject, and later calls reuse that same instance.
		if (!PBSystemFunctions.IsValid(this.io_baseinternalobject))
		{
			this.io_baseinternalobject = (c__n_intdata_proditem_xtra)base.CreateInstance(typeof(c__n_intdata_proditem_xtra), new object[0]);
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

	public c__n_comdata_proditem_offline_xtra()
	{
		this._init();
	}

	/// <summary>
	/// An unbounded any-array is unpacked into a fresh instance, and the result is null when
	/// FromUnboundedAnyArray returns 0 or less. Any other value is cast directly, which throws if
	/// it is a different type.
	/// </summary>
	public static explicit operator c__n_comdata_proditem_offline_xtra(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray pBUnboundedAnyArray = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_proditem_offline_xtra val = new c__n_comdata_proditem_offline_xtra();
			if (val.FromUnboundedAnyArray(pBUnboundedAnyArray) > 0)
			{
				return val;
			}
			return null;
		}
		return (c__n_comdata_proditem_offline_xtra)v.Value;
	}
}
