/*
 * Reads formatted quantities through a c__n_intlist_stockbywarehouse that the list base class
 * holds and that is created on first use. getitemquantity checks the row against rowcount and then
 * passes the row, column, format style and rounding style to the inner object. The inner object's
 * string comes back unchanged.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comlist_stockbywarehouse", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 xyz 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comlist_stockbywarehouse : c__n_comdataobj_list
{
	
	[PBFunction("getitemquantity", new string[] {"long", "string", "integer", "integer"}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBString getitemquantity(PBLong row, PBString column, PBInt formatstyle, PBInt roundingstyle)
	{
		// A row past the end returns an empty string without reaching the inner object. For
		// example, with 3 rows, row 4 gives "" while row 3 is passed on. Rows of zero or below are
		// not caught here.
		if ((bool) (row > rowcount()))
		{
			return new PBString("");
		}
		return getinternaldescendentobject().getitemquantity(row, column, formatstyle, roundingstyle);
	}
	
	[PBFunction("getinternaldescendentobject", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_intlist_stockbywarehouse getinternaldescendentobject()
	{
		// The cast holds because getbaseinternalobject only stores a
		// c__n_intlist_stockbywarehouse.
		return (c__n_intlist_stockbywarehouse) getbaseinternalobject();
	}
	
	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.None, PBFunctionType.Function)]
	public override PBString getnewinternalobjectname()
	{
		return new PBString("n_intlist_stockbywarehouse");
	}
	
	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.None, PBFunctionType.Function)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// The inner object is recreated whenever the held reference is not valid, including after
		// destroy, and is then registered with the base.
		if ((bool) ! PBSystemFunctions.IsValid(io_baseinternalobject)) {
			io_baseinternalobject = (c__n_intlist_stockbywarehouse) (CreateInstance(typeof(c__n_intlist_stockbywarehouse), new object[0]));
			setbaseinternalobject(io_baseinternalobject);
		}
		return io_baseinternalobject;
	}
	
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
	
	public c__n_comlist_stockbywarehouse()
	{
		_init();
	}
	
	public static explicit operator c__n_comlist_stockbywarehouse(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray anyArray = (PBUnboundedAnyArray) (v.Value);
			c__n_comlist_stockbywarehouse result = new c__n_comlist_stockbywarehouse();
			// A non-positive load result makes the conversion return null.
			if (result.FromUnboundedAnyArray(anyArray) > 0)
			{
				return result;
			}
			return null;
		}
		return (c__n_comlist_stockbywarehouse) (v.Value);
	}
}
