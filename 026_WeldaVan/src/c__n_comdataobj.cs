/*
 * Exposes a data-holding object whose read, state, DataWindow and connection calls are forwarded
 * to an internal data object taken from the base class's internal-object slot. Only getitem
 * changes a result, turning null into an empty string. The other methods pass arguments and return
 * values through, apart from a few type conversions. Lifecycle events are left to the base class,
 * which fires constructor and destructor.
 */
using Sybase.PowerBuilder;

[PBGroupAttribute("n_comdataobj", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 kmt 2. full build\\galdavex.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdataobj : c__n_comobj
{
	public c__n_comdataobj()
	{
		_init();
	}

	/// <summary>
	/// The cast uses as, so it yields null when getbaseinternalobject returns null, as the
	/// c__n_comobj version does, or returns an object of another type. Every forwarding method
	/// below then fails on its call, so an override that returns a c__n_internaldataobj is
	/// required.
	/// </summary>
	[PBFunctionAttribute("getinternaldataobj", new string[] { }, (PBModifier)1, (PBFunctionType)4)]
	public virtual c__n_internaldataobj getinternaldataobj()
	{
		return this.getbaseinternalobject() as c__n_internaldataobj;
	}

	[PBFunctionAttribute("getxml", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBString getxml()
	{
		// getinternaldataobj is called afresh on each use rather than cached, so a replaced
		// internal object takes effect at once.
		return getinternaldataobj().getxml();
	}

	[PBFunctionAttribute("getxmldtd", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBString getxmldtd()
	{
		return getinternaldataobj().getxmldtd();
	}

	[PBFunctionAttribute("rowcount", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBLong rowcount()
	{
		return getinternaldataobj().rowcount();
	}

	[PBFunctionAttribute("getitem", new string[] { "long", "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBString getitem(PBLong row, PBString column)
	{
		PBString ls_data = null;

		// Null from the internal object becomes an empty string, so callers cannot tell a null
		// cell from an empty one here; isitemnull makes that distinction.
		ls_data = getinternaldataobj().getitem(row, column);
		if ((bool)PBSystemFunctions.IsNull(ls_data))
		{
			ls_data = new PBString("");
		}

		return ls_data;
	}

	[PBFunctionAttribute("setsourcexml", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt setsourcexml(PBString xml)
	{
		return getinternaldataobj().setsourcexml(xml);
	}

	[PBFunctionAttribute("cleardata", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt cleardata()
	{
		return getinternaldataobj().cleardata();
	}

	[PBFunctionAttribute("getitemnumber", new string[] { "long", "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBDouble getitemnumber(PBLong row, PBString column)
	{
		return (PBDouble)getinternaldataobj().getitemnumber(row, column);
	}

	[PBFunctionAttribute("getitemdatetime", new string[] { "long", "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBDateTime getitemdatetime(PBLong row, PBString column)
	{
		return getinternaldataobj().getitemdatetime(row, column);
	}

	[PBFunctionAttribute("getitemformatted", new string[] { "long", "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBString getitemformatted(PBLong row, PBString column)
	{
		return getinternaldataobj().getitemformatted(row, column);
	}

	[PBFunctionAttribute("sharedata", new string[] { "datawindow", "boolean" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt sharedata(Sybase.PowerBuilder.Win.PBDataWindow datawindow, PBBoolean automaticview)
	{
		// Shares this object's rows with the given DataWindow, passing automaticview through
		// unchanged.
		return getinternaldataobj().sharedata(datawindow, automaticview);
	}

	[PBFunctionAttribute("describedw", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBString describedw(PBString query)
	{
		return getinternaldataobj().describedw(query);
	}

	[PBFunctionAttribute("setfullstate", new string[] { "blob" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt setfullstate(PBBlob binarydata)
	{
		return getinternaldataobj().setfullstate(binarydata.ToPBBlob(-1));
	}

	[PBFunctionAttribute("getitemurlenc", new string[] { "long", "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBString getitemurlenc(PBLong row, PBString column)
	{
		return getinternaldataobj().getitemurlenc(row, column);
	}

	[PBFunctionAttribute("saveas", new string[] { "string", "long", "boolean" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBLong saveas(PBString filename, PBLong savetype, PBBoolean includecolumnheaders)
	{
		// savetype arrives as a long but is narrowed to PBInt for the internal call, so its value
		// must lie within the integer range.
		return getinternaldataobj().saveas(filename, (PBInt)savetype, includecolumnheaders);
	}

	[PBFunctionAttribute("setconnection", new string[] { "n_tr" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt setconnection(c__n_tr ao_transaction)
	{
		return getinternaldataobj().setconnection(ao_transaction);
	}

	[PBFunctionAttribute("isitemnull", new string[] { "long", "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBBoolean isitemnull(PBLong row, PBString column)
	{
		return getinternaldataobj().isitemnull(row, column);
	}

	[PBFunctionAttribute("modifydw", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBString modifydw(PBString syntax)
	{
		return getinternaldataobj().modifydw(syntax);
	}

	[PBFunctionAttribute("getdatawindowobjectname", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBString getdatawindowobjectname()
	{
		return getinternaldataobj().getdatawindowobjectname();
	}

	[PBFunctionAttribute("getfullstate", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBBlob getfullstate()
	{
		return getinternaldataobj().getfullstate();
	}

	// Events
	[PBEventAttribute("create")]
	public override void create()
	{
		// Defers only to the base create, which triggers constructor; triggering it here as well
		// would run constructor twice.
		base.create();
	}

	[PBEventAttribute("destroy")]
	public override void destroy()
	{
		// Likewise relies on the base destroy to trigger destructor once.
		base.destroy();
	}

	[PBEventTokenAttribute((PBEventTokens)168), PBEventAttribute("destructor")]
	public override PBLong destructor()
	{
		base.destructor();
		if ((bool)PBSystemFunctions.IsValid(this.io_baseinternalobject))
		{
			io_baseinternalobject.destructor();
		}

		return new PBLong(0);
	}

	public static explicit operator c__n_comdataobj(PBAny av_value)
	{
		// Follows the same Any conversion as the other classes. An unbounded array builds and
		// loads a new instance, which becomes null when loading returns zero or less, and any
		// other value is cast directly.
		if (av_value.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray la_values = (PBUnboundedAnyArray)av_value.Value;
			c__n_comdataobj lo_object = new c__n_comdataobj();
			if (lo_object.FromUnboundedAnyArray(la_values) > 0)
			{
				return lo_object;
			}
			return null;
		}
		return (c__n_comdataobj)av_value.Value;
	}
}
