/*
 * Subclass of the internal admin data-object base that, when constructed, binds the inherited
 * ids_data to d_admin_required_fields and converts PBAny values into instances of itself.
 */
using Sybase.PowerBuilder;

[PBGroup("n_internaladmin_customiser", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\adminobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_internaladmin_customiser : c__n_internaldataobj_admin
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
		// Assigned after the base constructor event has run, so the base setup comes first.
		ids_data.DataObject = new PBString("d_admin_required_fields");
		return new PBLong(0);
	}

	public c__n_internaladmin_customiser()
	{
		_init();
	}

	public static explicit operator c__n_internaladmin_customiser(PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			var _array = (PBUnboundedAnyArray)v.Value;
			var _c = new c__n_internaladmin_customiser();
			// A positive FromUnboundedAnyArray result means the array filled the new instance;
			// otherwise null is returned.
			return (_c.FromUnboundedAnyArray(_array) > 0 ? _c : null);
		}
		return (c__n_internaladmin_customiser)v.Value;
	}
}
