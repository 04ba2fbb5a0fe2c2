/*
 * Adds write access to the data object. Cell setters, null setting and save are forwarded to the
 * internal object viewed as c__n_internaldataobj_update, while reads still go through the
 * inherited getinternaldataobj.
 */
using Sybase.PowerBuilder;

[PBGroupAttribute("n_comdataobj_update", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 kmt 2. full build\\adminobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdataobj_update : c__n_comdataobj
{
	public c__n_comdataobj_update()
	{
		_init();
	}

	[PBFunctionAttribute("setitem", new string[] { "long", "string", "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt setitem(PBLong row, PBString column, PBString value)
	{
		// Returns whatever status the internal update object reports, and this class adds no
		// checks on row or column.
		return getinternaldataobjupdate().setitem(row, column, value);
	}

	[PBFunctionAttribute("save", new string[] { "boolean" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt save(PBBoolean autocommit)
	{
		// autocommit is forwarded unchanged, so whether the save is committed is left to the
		// internal update object.
		return getinternaldataobjupdate().save(autocommit);
	}

	[PBFunctionAttribute("setitemnumber", new string[] { "long", "string", "double" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt setitemnumber(PBLong row, PBString column, PBDouble value)
	{
		return getinternaldataobjupdate().setitemnumber(row, column, value);
	}

	[PBFunctionAttribute("setitemdatetime", new string[] { "long", "string", "datetime" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt setitemdatetime(PBLong row, PBString column, PBDateTime value)
	{
		return getinternaldataobjupdate().setitemdatetime(row, column, value);
	}

	[PBFunctionAttribute("getinternaldataobjupdate", new string[] { }, (PBModifier)1, (PBFunctionType)4)]
	public virtual c__n_internaldataobj_update getinternaldataobjupdate()
	{
		// The cast uses as, so a base internal object that is null or not a
		// c__n_internaldataobj_update yields null, and every setter and save then fails when
		// calling through it.
		return this.getbaseinternalobject() as c__n_internaldataobj_update;
	}

	[PBFunctionAttribute("setitemnull", new string[] { "long", "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt setitemnull(PBLong row, PBString column)
	{
		return getinternaldataobjupdate().setitemnull(row, column);
	}

	// Events
	[PBEventAttribute("create")]
	public override void create()
	{
		// Creation and destruction are left wholly to c__n_comdataobj and its base.
		base.create();
	}

	[PBEventAttribute("destroy")]
	public override void destroy()
	{
		base.destroy();
	}

	public static explicit operator c__n_comdataobj_update(PBAny av_value)
	{
		if (av_value.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray la_values = (PBUnboundedAnyArray)av_value.Value;
			c__n_comdataobj_update lo_object = new c__n_comdataobj_update();
			if (lo_object.FromUnboundedAnyArray(la_values) > 0)
			{
				return lo_object;
			}
			return null;
		}
		return (c__n_comdataobj_update)av_value.Value;
	}
}
