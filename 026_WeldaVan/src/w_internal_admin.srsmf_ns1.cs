/*
 * Same pattern as the customiser, but the constructor binds ids_data to d_admin_options and
 * conversion produces instances of this options class.
 */
using Sybase.PowerBuilder;

[PBGroup("n_internaladmin_options", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\adminobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_internaladmin_options : c__n_internaldataobj_admin
{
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

    [PBEvent("constructor")]
    [PBEventToken((PBEventTokens)76)]
    public override PBLong constructor()
    {
		base.constructor();
		// Done after base.constructor, so the base setup runs before the data object is chosen.
		ids_data.DataObject = new PBString("d_admin_options");
		return new PBLong(0);
	}

	public c__n_internaladmin_options()
	{
		_init();
	}

	public static explicit operator c__n_internaladmin_options(PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			var _array = (PBUnboundedAnyArray)v.Value;
			var _c = new c__n_internaladmin_options();
			return (_c.FromUnboundedAnyArray(_array) > 0 ? _c : null);
		}
		// Values that are not an unbounded any array are cast directly to this type.
		return (c__n_internaladmin_options)v.Value;
	}
}
