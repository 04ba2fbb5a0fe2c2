/*
 * Forwards load(id) to a c__n_intdata_contact_xtra internal object reached through getinternalobj,
 * which casts whatever getbaseinternalobject returns. That method creates the object on demand,
 * when the held one is null or no longer valid. It registers the new object through
 * setbaseinternalobject before returning it. The explicit PBAny conversion builds an instance from
 * an unbounded any array or casts the stored value.
 */
using Sybase.PowerBuilder;
using System.Windows.Forms;
using System.ComponentModel.Design;
[Sybase.PowerBuilder.PBGroupAttribute("n_comdata_contact_xtra", Sybase.PowerBuilder.PBGroupType.NVO, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_contact_xtra:c__n_comdataobj_detail {

	[Sybase.PowerBuilder.PBFunctionAttribute("load", new string[] {"long"}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual Sybase.PowerBuilder.PBLong load( Sybase.PowerBuilder.PBLong id){
		// Calling load is enough to create the internal object; no separate initialisation step is
		// needed first.
		return getinternalobj().load(id);
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getinternalobj", new string[] {}, Sybase.PowerBuilder.PBModifier.privat, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual c__n_intdata_contact_xtra getinternalobj(){
		return (c__n_intdata_contact_xtra)getbaseinternalobject();
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getnewinternalobjectname", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public override Sybase.PowerBuilder.PBString getnewinternalobjectname(){
		return new Sybase.PowerBuilder.PBString("n_intdata_contact_xtra");
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getbaseinternalobject", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public override c__n_internalobject getbaseinternalobject(){
		if ( ! Sybase.PowerBuilder.PBSystemFunctions.IsValid(io_baseinternalobject) ) {
			// The new instance is stored in io_baseinternalobject and given to
			// setbaseinternalobject, so later calls find it valid and reuse it.
			io_baseinternalobject = (c__n_intdata_contact_xtra)CreateInstance(typeof(c__n_intdata_contact_xtra), new object[0]);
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
	public c__n_comdata_contact_xtra() {
		_init();
	}

	public static explicit operator c__n_comdata_contact_xtra(Sybase.PowerBuilder.PBAny v) {
		PBUnboundedAnyArray unboundedArray = v.Value as PBUnboundedAnyArray;
		if (unboundedArray is object) {
			c__n_comdata_contact_xtra newObject = new c__n_comdata_contact_xtra();
			// Zero or a negative FromUnboundedAnyArray result makes the conversion return null
			// instead of the new object.
			return ((int)newObject.FromUnboundedAnyArray(unboundedArray)) <= 0 ? (c__n_comdata_contact_xtra) null : newObject;
		}

		return (c__n_comdata_contact_xtra)v.Value;
	}
}
