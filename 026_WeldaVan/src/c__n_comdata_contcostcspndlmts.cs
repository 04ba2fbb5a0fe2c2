/*
 * Forwards a two-key load (contno plus divcostcode) to a c__n_intdata_contcostcspndlmts internal
 * object. getinternaldescendentobject casts the result of getbaseinternalobject. That method
 * builds the object when the held one fails IsValid and passes it to setbaseinternalobject, so the
 * first load sets everything up. getnewinternalobjectname names the same internal class. The
 * explicit PBAny conversion rebuilds an instance from an unbounded any array or casts the stored
 * value.
 */
using Sybase.PowerBuilder;
using System.Windows.Forms;
using System.ComponentModel.Design;
[Sybase.PowerBuilder.PBGroupAttribute("n_comdata_contcostcspndlmts", Sybase.PowerBuilder.PBGroupType.NVO, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_contcostcspndlmts:c__n_comdataobj_detail {

	/// <summary>
	/// Both keys reach the internal load in the same order, contno first, and its PBLong result is
	/// returned unchanged.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("load", new string[] {"long","string"}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual Sybase.PowerBuilder.PBLong load( Sybase.PowerBuilder.PBLong contno, Sybase.PowerBuilder.PBString divcostcode){
		return getinternaldescendentobject().load(contno, divcostcode);
	}

	[Sybase.PowerBuilder.PBFunctionAttribute("getinternaldescendentobject", new string[] {}, Sybase.PowerBuilder.PBModifier.privat, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual c__n_intdata_contcostcspndlmts getinternaldescendentobject(){
		return (c__n_intdata_contcostcspndlmts)getbaseinternalobject();
	}

	[Sybase.PowerBuilder.PBFunctionAttribute("getnewinternalobjectname", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public override Sybase.PowerBuilder.PBString getnewinternalobjectname(){
		return new Sybase.PowerBuilder.PBString("n_intdata_contcostcspndlmts");
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getbaseinternalobject", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public override c__n_internalobject getbaseinternalobject(){
		// Creation happens only while no valid internal object is held; once set, each call
		// returns the same instance.
		if ( ! Sybase.PowerBuilder.PBSystemFunctions.IsValid(io_baseinternalobject) ) {
			io_baseinternalobject = (c__n_intdata_contcostcspndlmts)CreateInstance(typeof(c__n_intdata_contcostcspndlmts), new object[0]);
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
	public c__n_comdata_contcostcspndlmts() {
		_init();
	}

	public static explicit operator c__n_comdata_contcostcspndlmts(Sybase.PowerBuilder.PBAny v) {
		PBUnboundedAnyArray unboundedArray = v.Value as PBUnboundedAnyArray;
		if (unboundedArray is object) {
			c__n_comdata_contcostcspndlmts newObject = new c__n_comdata_contcostcspndlmts();
			// Only a FromUnboundedAnyArray result above zero returns the filled object; 0 or below
			// gives null.
			return ((int)newObject.FromUnboundedAnyArray(unboundedArray)) <= 0 ? (c__n_comdata_contcostcspndlmts) null : newObject;
		}

		// Non-array values are cast directly.
		return (c__n_comdata_contcostcspndlmts)v.Value;
	}
}
