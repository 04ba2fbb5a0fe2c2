/*
 * Forwards load(id) to a c__n_intdata_contract internal object and returns its PBLong result.
 * getbaseinternalobject creates that object whenever the held one is null or destroyed and gives
 * it to setbaseinternalobject. getinternaldescendentobject casts it for use, and
 * getnewinternalobjectname returns the PowerBuilder name of that same class. The explicit PBAny
 * conversion rebuilds an instance from an unbounded any array or casts the stored value.
 */
using Sybase.PowerBuilder;
using System.Windows.Forms;
using System.ComponentModel.Design;
[Sybase.PowerBuilder.PBGroupAttribute("n_comdata_contract", Sybase.PowerBuilder.PBGroupType.NVO, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_contract:c__n_comdataobj_detail {

	[Sybase.PowerBuilder.PBFunctionAttribute("load", new string[] {"long"}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual Sybase.PowerBuilder.PBLong load( Sybase.PowerBuilder.PBLong id){
		return getinternaldescendentobject().load(id);
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getinternaldescendentobject", new string[] {}, Sybase.PowerBuilder.PBModifier.privat, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual c__n_intdata_contract getinternaldescendentobject(){
		return (c__n_intdata_contract)getbaseinternalobject();
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getnewinternalobjectname", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public override Sybase.PowerBuilder.PBString getnewinternalobjectname(){
		return new Sybase.PowerBuilder.PBString("n_intdata_contract");
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getbaseinternalobject", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public override c__n_internalobject getbaseinternalobject(){
		// A valid existing object skips this block, so repeated load calls share one internal
		// object.
		if ( ! Sybase.PowerBuilder.PBSystemFunctions.IsValid(io_baseinternalobject) ) {
			io_baseinternalobject = (c__n_intdata_contract)CreateInstance(typeof(c__n_intdata_contract), new object[0]);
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
	/// <summary>
	/// The constructor runs _init; the create and destroy overrides only call their base versions.
	/// </summary>
	public c__n_comdata_contract() {
		_init();
	}

	public static explicit operator c__n_comdata_contract(Sybase.PowerBuilder.PBAny v) {
		PBUnboundedAnyArray unboundedArray = v.Value as PBUnboundedAnyArray;
		if (unboundedArray is object) {
			c__n_comdata_contract newObject = new c__n_comdata_contract();
			// The new object is returned only if FromUnboundedAnyArray reports more than zero;
			// otherwise the result is null.
			return ((int)newObject.FromUnboundedAnyArray(unboundedArray)) <= 0 ? (c__n_comdata_contract) null : newObject;
		}

		// Other values are cast as is, so null stays null.
		return (c__n_comdata_contract)v.Value;
	}
}
