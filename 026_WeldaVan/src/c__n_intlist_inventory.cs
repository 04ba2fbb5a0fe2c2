/*
 * Wraps a list datastore over the inventory table. Its constructor event binds ids_data to
 * d_list_inventory, built from is_maintablename. Its quick-search SQL builder yields a null string
 * for every input.
 */
using System.ComponentModel;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using pfc; 

[Sybase.PowerBuilder.PBGroupAttribute("n_intlist_inventory", /*PBGroupType*/Sybase.PowerBuilder.PBGroupType.n_class, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_intlist_inventory : c__n_internaldataobj_list
{

	/// <summary>
	/// Ignores searchtext and always returns a null string.
	/// </summary>
	[Sybase.PowerBuilder.PBNoImplementAttribute, Sybase.PowerBuilder.PBFunctionAttribute("buildquicksearchdefaultsql", new string[] {"string"}, /*PBModifier*/Sybase.PowerBuilder.PBModifier.Protected, /*PBFunctionType*/Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual PBString buildquicksearchdefaultsql(PBString searchtext)
	{
		return PBString.NullValue;
	}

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
	/// d_list_inventory. The event always returns 0.
	/// </summary>
	[Sybase.PowerBuilder.PBEventAttribute("constructor"), Sybase.PowerBuilder.PBEventTokenAttribute(Sybase.PowerBuilder.PBEventTokens.pbm_constructor)]
	public override PBLong constructor()
	{
		PBLong retval = PBLong.DefaultValue;
		base.constructor();
		is_maintablename = "inventory";
		ids_data.DataObject = "d_list_" + is_maintablename;
		return 0;
	}

	#region "Constructors and implicit converters"

	public c__n_intlist_inventory()
	{
		_init();
	}

	/// <summary>
	/// An unbounded any array fills a new instance, or gives null if FromUnboundedAnyArray does not
	/// return a positive value. Anything else is cast directly, which throws InvalidCastException
	/// if the value is of another type.
	/// </summary>
	public static explicit operator c__n_intlist_inventory(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_intlist_inventory rtn = new c__n_intlist_inventory();
			if (rtn.FromUnboundedAnyArray(arr) > 0) return rtn;
			return null;
		}
		else
		{
			return ((c__n_intlist_inventory)v.Value);
		}
	}

	#endregion
}
