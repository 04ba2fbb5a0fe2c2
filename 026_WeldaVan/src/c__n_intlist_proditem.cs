/*
 * Sets up the internal list object for the proditem table, binding its data store to a fixed
 * offline list DataWindow and excluding obsolete rows through the default exclusion SQL.
 */
using Sybase.PowerBuilder;

[PBGroup("n_intlist_proditem", PBGroupType.UserObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
partial class c__n_intlist_proditem : c__n_internaldataobj_list
{
	#region Forward Declarations
	/// <summary>
	/// Builds the clause from is_maintablename at call time, which gives "
	/// "dba"."proditem"."obsolete" = 0 " once the constructor has run.
	/// </summary>
	[PBFunction("builddefaultexclusionsql", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public override PBString builddefaultexclusionsql() {
		PBString ls_sql = PBString.DefaultValue;
	
		//BUILD DEFAULT EXCLUSION SQL
		ls_sql = " \"dba\".\"" + is_maintablename + "\".\"obsolete\" = 0 ";
	
		return ls_sql;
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
		is_dwlist = "d_list_proditem_offline";
		// The DataWindow name is a literal, so assigning it before the table name is set does no
		// harm.
		ids_data.DataObject = is_dwlist;
		is_maintablename = "proditem";
		
		//EXIT THE SCRIPT CODE
		return new PBLong(0);
	}
	
	[PBEvent("create")]
	public override void create() {
		base.create();
	}
	#endregion
	
	public c__n_intlist_proditem() {
		_init();
	}
	
	/// <summary>
	/// An unbounded any array yields a new filled instance, or null if the fill returns 0 or less;
	/// other values are cast.
	/// </summary>
	public static explicit operator c__n_intlist_proditem(PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray la_array = (PBUnboundedAnyArray)(object)v.Value;
			c__n_intlist_proditem lnv_object = new c__n_intlist_proditem();
			if (lnv_object.FromUnboundedAnyArray(la_array) > 0) {
				return lnv_object;
			}
			return null;
		}
		return (c__n_intlist_proditem)(object)v.Value;
	}
}
