/*
 * Wraps a list datastore over the lactnlog table, binding ids_data in its constructor event to a
 * DataObject named after the table.
 */
using System.ComponentModel;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using pfc; 

[Sybase.PowerBuilder.PBGroupAttribute("n_intlist_lactnlog", /*PBGroupType*/Sybase.PowerBuilder.PBGroupType.n_class, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_intlist_lactnlog : c__n_internaldataobj_list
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
	/// is_maintablename is set first because the DataObject name is built from it, giving
	/// d_list_lactnlog. The event always returns 0.
	/// </summary>
	[Sybase.PowerBuilder.PBEventAttribute("constructor"), Sybase.PowerBuilder.PBEventTokenAttribute(Sybase.PowerBuilder.PBEventTokens.pbm_constructor)]
	public override PBLong constructor()
	{
		PBLong retval = PBLong.DefaultValue;
		base.constructor();
		is_maintablename = "lactnlog";
		ids_data.DataObject = "d_list_" + is_maintablename;
		return 0;
	}

	#region "Constructors and implicit converters"

	public c__n_intlist_lactnlog()
	{
		_init();
	}

	/// <summary>
	/// An unbounded any array fills a new instance, or gives null if FromUnboundedAnyArray does not
	/// return a positive value. Anything else is cast directly, throwing InvalidCastException if
	/// the value is of another type.
	/// </summary>
	public static explicit operator c__n_intlist_lactnlog(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_intlist_lactnlog rtn = new c__n_intlist_lactnlog();
			if (rtn.FromUnboundedAnyArray(arr) > 0) return rtn;
			return null;
		}
		else
		{
			return ((c__n_intlist_lactnlog)v.Value);
		}
	}

	#endregion
}
