/*
 * Wraps a list datastore for the lead table, whose constructor event stores the list name in
 * is_dwlist and loads it into ids_data.
 */
using System.ComponentModel;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using pfc; 

[Sybase.PowerBuilder.PBGroupAttribute("n_intlist_lead", /*PBGroupType*/Sybase.PowerBuilder.PBGroupType.n_class, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_intlist_lead : c__n_internaldataobj_list
{

	[Sybase.PowerBuilder.PBEventAttribute("create")]
	public override void create()
	{
		base.create();
	}

	[Sybase.PowerBuilder.PBEventAttribute("destroy")]
	public override void destroy()
	{
		base.destroy();
	}

	/// <summary>
	/// is_dwlist is set before DataObject is assigned from it, and is_maintablename is set after.
	/// The event always returns 0.
	/// </summary>
	[Sybase.PowerBuilder.PBEventAttribute("constructor"), Sybase.PowerBuilder.PBEventTokenAttribute(Sybase.PowerBuilder.PBEventTokens.pbm_constructor)]
	public override PBLong constructor()
	{
		PBLong retval = PBLong.DefaultValue;
		base.constructor();
		is_dwlist = "d_list_lead";
		ids_data.DataObject = is_dwlist;
		is_maintablename = "lead";
		return 0;
	}

	#region "Constructors and implicit converters"

	public c__n_intlist_lead()
	{
		_init();
	}

	/// <summary>
	/// An unbounded any array is loaded into a new instance, which is null unless
	/// FromUnboundedAnyArray returns a positive value. Any other value is cast directly and throws
	/// InvalidCastException if it is of another type.
	/// </summary>
	public static explicit operator c__n_intlist_lead(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_intlist_lead rtn = new c__n_intlist_lead();
			if (rtn.FromUnboundedAnyArray(arr) > 0) return rtn;
			return null;
		}
		else
		{
			return ((c__n_intlist_lead)v.Value);
		}
	}

	#endregion
}
