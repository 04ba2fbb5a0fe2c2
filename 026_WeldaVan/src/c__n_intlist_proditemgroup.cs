/*
 * Sets up the internal list object for the proditemgroup table, with the data store's DataWindow
 * name built from the table name; no exclusion SQL is overridden here.
 */
using Sybase.PowerBuilder;

[PBGroup("n_intlist_proditemgroup", PBGroupType.UserObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
partial class c__n_intlist_proditemgroup : c__n_internaldataobj_list
{
	#region Forward Declarations
	[PBEvent("create")]
	public override void create() {
		base.create();
	}
	
	[PBEvent("destroy")]
	public override void destroy() {
		base.destroy();
	}
	
	[PBEvent("constructor"), PBEventToken(PBEventTokens.VoidToken)]
	public override PBLong constructor() {
		PBLong ll_rc = PBLong.DefaultValue;
		
		//call inherited
		base.constructor();
		
		//DO OTHER EVENT CODING
		is_maintablename = "proditemgroup";
		// Gives "d_list_proditemgroup", without the "_offline" suffix that the prodcatg and
		// proditem lists use, and this constructor leaves is_dwlist unassigned.
		ids_data.DataObject = "d_list_" + is_maintablename;
		
		//EXIT THE SCRIPT CODE
		return new PBLong(0);
	}
	
	#endregion
	
	public c__n_intlist_proditemgroup() {
		_init();
	}
	
	/// <summary>
	/// Returns null when the array fill returns 0 or less.
	/// </summary>
	public static explicit operator c__n_intlist_proditemgroup(PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray la_array = (PBUnboundedAnyArray)(object)v.Value;
			c__n_intlist_proditemgroup lnv_object = new c__n_intlist_proditemgroup();
			if (lnv_object.FromUnboundedAnyArray(la_array) > 0) {
				return lnv_object;
			}
			return null;
		}
		return (c__n_intlist_proditemgroup)(object)v.Value;
	}
}
