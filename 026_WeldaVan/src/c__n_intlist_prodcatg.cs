/*
 * Sets up the internal list object for the prodcatg table: the constructor records the table name
 * and derives the offline list DataWindow name from it, and the exclusion method turns the same
 * table name into a filter on the obsolete column.
 */
using Sybase.PowerBuilder;

[PBGroup("n_intlist_prodcatg", PBGroupType.UserObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
partial class c__n_intlist_prodcatg : c__n_internaldataobj_list
{
	#region Forward Declarations
	[PBFunction("buildquicksearchdefaultsql", new string[] {"string"}, PBModifier.Protected, PBFunctionType.Function), PBNoImplement]
	virtual public PBString buildquicksearchdefaultsql(PBString searchtext) {return PBString.NullValue;}
	/// <summary>
	/// Reads is_maintablename when called, so after the constructor it returns "
	/// "dba"."prodcatg"."obsolete" = 0 ", with a space at each end so it can be joined into a
	/// larger WHERE clause.
	/// </summary>
	[PBFunction("builddefaultexclusionsql", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public override PBString builddefaultexclusionsql() {
		PBString ls_sql = PBString.DefaultValue;
	
		//BUILD DEFAULT EXCLUSION SQL
		ls_sql = " \"dba\".\"" + is_maintablename + "\".\"obsolete\" = 0 ";
	
		return ls_sql;
	}
	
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
		
		is_maintablename = "prodcatg";
		// Must come after the table name is set: with "prodcatg" this builds
		// "d_list_prodcatg_offline".
		is_dwlist = "d_list_" + is_maintablename + "_offline";
		ids_data.DataObject = is_dwlist;
		
		//EXIT THE SCRIPT CODE
		return new PBLong(0);
	}
	
	#endregion
	
	public c__n_intlist_prodcatg() {
		_init();
	}
	
	/// <summary>
	/// A PBAny holding an unbounded any array becomes a new instance filled from that array, or
	/// null when the fill returns 0 or less; any other value is cast directly.
	/// </summary>
	public static explicit operator c__n_intlist_prodcatg(PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray la_array = (PBUnboundedAnyArray)(object)v.Value;
			c__n_intlist_prodcatg lnv_object = new c__n_intlist_prodcatg();
			if (lnv_object.FromUnboundedAnyArray(la_array) > 0) {
				return lnv_object;
			}
			return null;
		}
		return (c__n_intlist_prodcatg)(object)v.Value;
	}
}
