/*
 * Forwards load(id) to an internal c__n_intdata_contact_e_sessions object. getbaseinternalobject
 * creates that object on first use, or after the held one stops being valid, and hands it to
 * setbaseinternalobject. getinternaldescendentobject only casts that object to its specific type.
 * The explicit PBAny conversion rebuilds an instance from an unbounded any array or casts the
 * stored value.
 */
using Sybase.PowerBuilder;
using System.Windows.Forms;
using System.ComponentModel.Design;
[Sybase.PowerBuilder.PBGroupAttribute("n_comdata_contact_e_sessions", Sybase.PowerBuilder.PBGroupType.NVO, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_contact_e_sessions:c__n_comdataobj_detail {

	[Sybase.PowerBuilder.PBFunctionAttribute("load", new string[] {"long"}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual Sybase.PowerBuilder.PBLong load( Sybase.PowerBuilder.PBLong id){
		// The internal object's load result is returned as is, so its meaning for success or
		// failure comes from that object.
		return getinternaldescendentobject().load(id);
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getinternaldescendentobject", new string[] {}, Sybase.PowerBuilder.PBModifier.privat, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual c__n_intdata_contact_e_sessions getinternaldescendentobject(){
		return (c__n_intdata_contact_e_sessions)getbaseinternalobject();
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getnewinternalobjectname", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public override Sybase.PowerBuilder.PBString getnewinternalobjectname(){
		return new Sybase.PowerBuilder.PBString("n_intdata_contact_e_sessions");
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getbaseinternalobject", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public override c__n_internalobject getbaseinternalobject(){
		// A null or destroyed io_baseinternalobject fails IsValid, so a fresh one replaces it; a
		// valid one is reused on every later call.
		if ( ! Sybase.PowerBuilder.PBSystemFunctions.IsValid(io_baseinternalobject) ) {
			io_baseinternalobject = (c__n_intdata_contact_e_sessions)CreateInstance(typeof(c__n_intdata_contact_e_sessions), new object[0]);
			setbaseinternalobject(io_baseinternalobject);
		}

		return io_baseinternalobject;
	}
	[Sybase.PowerBuilder.PBEventAttribute("create")]
	public override void create() {
		base.create();
	}
	[Sybase.PowerBuilder.PBEventAttribute("destroy")]
	public override void destroy() {
		base.destroy();
	}
	public c__n_comdata_contact_e_sessions() {
		_init();
	}

	public static explicit operator c__n_comdata_contact_e_sessions(Sybase.PowerBuilder.PBAny v) {
		PBUnboundedAnyArray unboundedArray = v.Value as PBUnboundedAnyArray;
		if (unboundedArray is object) {
			c__n_comdata_contact_e_sessions newObject = new c__n_comdata_contact_e_sessions();
			// Only a positive FromUnboundedAnyArray result keeps the new object; 0 or below gives
			// null.
			return ((int)newObject.FromUnboundedAnyArray(unboundedArray)) <= 0 ? (c__n_comdata_contact_e_sessions) null : newObject;
		}

		// Non-array values are cast directly, so null passes through as null.
		return (c__n_comdata_contact_e_sessions)v.Value;
	}
}
