/*
 * Configures a list object over the base internal list: the constructor binds its data store to
 * the "d_list_sledger_offline" data object with main table "sledger", and the default exclusion
 * SQL it supplies is empty.
 */
using Sybase.PowerBuilder;

[PBGroup("n_intlist_sledger", PBGroupType.PBOBJECT, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 usr 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_intlist_sledger:c__n_internaldataobj_list {

	[PBFunction("builddefaultexclusionsql", new string[] {}, PBModifier.PUBLIC, PBFunctionType.PBEVENT)]
	public override PBString builddefaultexclusionsql () {
		PBString	ls_sqlclauses;
		
		// Returning an empty string means this list contributes no exclusion clauses.
		ls_sqlclauses = "";
		
		return ls_sqlclauses;
	}

	[PBEvent("create")]
	public override void create () {
		base.create ();
	}

	[PBEvent("destroy")]
	public override void destroy () {
		base.destroy ();
	}

	[PBEvent("constructor")]
	[PBEventToken(PBEventTokens.PBEID_NAME_CONSTRUCTOR)]
	public override PBLong constructor () {
		PBLong		l_Rc = PBLong.DefaultValue;
		base.constructor ();
		// is_dwlist is set first so that the data store and the instance variable hold the same
		// data object name.
		is_dwlist     = "d_list_sledger_offline";
		ids_data.DataObject = is_dwlist;

		is_maintablename = "sledger";

		return 0;
	}

	public c__n_intlist_sledger () {
		_init();
	}

	public static explicit operator c__n_intlist_sledger(PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			var a = (PBUnboundedAnyArray)v.Value;
			var r = new c__n_intlist_sledger ();
			if (r.FromUnboundedAnyArray(a) > 0) return r;
			else return null;
		} else {
			return (c__n_intlist_sledger)v.Value;
		}
	}
}

