/*
 * Message object whose create and destroy events fire its own constructor and destructor events
 * instead of calling the base class create and destroy.
 */
using Sybase.PowerBuilder;

[PBGroup("n_message", PBGroupType.PBOBJECT, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 usr 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_message:c__n_abs_message {

	[PBEvent("create")]
	public override void create () {
		// TriggerEvent runs the constructor event synchronously on creation, and destroy does the
		// same for the destructor event.
		this.TriggerEvent("constructor");
	}

	[PBEvent("destroy")]
	public override void destroy () {
		this.TriggerEvent("destructor");
	}

	public c__n_message () {
		_init();
	}

	public static explicit operator c__n_message(PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			var a = (PBUnboundedAnyArray)v.Value;
			var r = new c__n_message ();
			if (r.FromUnboundedAnyArray(a) > 0) return r;
			else return null;
		} else {
			return (c__n_message)v.Value;
		}
	}
}

