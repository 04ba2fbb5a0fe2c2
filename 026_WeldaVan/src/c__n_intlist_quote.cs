/*
 * Sets up the internal list object for quotes: the data store uses the d_list_quote DataWindow
 * while the main table name is quotehdr, so neither name is derived from the other.
 */
using Sybase.PowerBuilder;

[PBGroup("n_intlist_quote", PBGroupType.UserObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
partial class c__n_intlist_quote : c__n_internaldataobj_list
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
		is_dwlist = "d_list_quote";
		ids_data.DataObject = is_dwlist;
		is_maintablename = "quotehdr";
		
		//EXIT THE SCRIPT CODE
		return new PBLong(0);
	}
	#endregion
	
	public c__n_intlist_quote() {
		_init();
	}
	
	/// <summary>
	/// An unbounded any array is unpacked into a new instance, giving null if the fill returns 0 or
	/// less; any other value is cast, which throws InvalidCastException for a non-null value of
	/// another type.
	/// </summary>
	public static explicit operator c__n_intlist_quote(PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray la_array = (PBUnboundedAnyArray)(object)v.Value;
			c__n_intlist_quote lnv_object = new c__n_intlist_quote();
			if (lnv_object.FromUnboundedAnyArray(la_array) > 0) {
				return lnv_object;
			}
			return null;
		}
		return (c__n_intlist_quote)(object)v.Value;
	}
}
