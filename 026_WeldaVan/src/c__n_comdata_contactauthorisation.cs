/*
 * Forwards load(limitid) to a c__n_intdata_contactauthorisation internal object and returns its
 * result as PBLong. getbaseinternalobject creates that object when the held one fails IsValid and
 * hands it to setbaseinternalobject. getinternaldescendentobject casts it to its concrete type for
 * the call. The explicit PBAny conversion rebuilds an instance from an unbounded any array or
 * casts the stored value.
 */
using Sybase.PowerBuilder;
using System.Windows.Forms;
using System.ComponentModel.Design;
[Sybase.PowerBuilder.PBGroupAttribute("n_comdata_contactauthorisation", Sybase.PowerBuilder.PBGroupType.NVO, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_contactauthorisation:c__n_comdataobj_detail {

	/// <summary>
	/// Declared as a protected PowerBuilder instance variable of type c__n_internaldataobj_detail;
	/// the methods below work through io_baseinternalobject.
	/// </summary>
	[Sybase.PowerBuilder.PBVariableAttribute(Sybase.PowerBuilder.VariableTypeKind.insvar, "io_detail", null, "n_comdata_contactauthorisation", null, null, Sybase.PowerBuilder.PBModifier.@protected, "")]
	public c__n_internaldataobj_detail  io_detail;

	/// <summary>
	/// The limit id is passed on as a long, and the result is converted back to PBLong.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("load", new string[] {"long"}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual Sybase.PowerBuilder.PBLong load( Sybase.PowerBuilder.PBLong limitid){
		// Going through getinternaldescendentobject means the first load creates the internal
		// object.
		return(Sybase.PowerBuilder.PBLong) getinternaldescendentobject().load(limitid);
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getinternaldescendentobject", new string[] {}, Sybase.PowerBuilder.PBModifier.privat, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual c__n_intdata_contactauthorisation getinternaldescendentobject(){
		return (c__n_intdata_contactauthorisation)getbaseinternalobject();
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getbaseinternalobject", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public override c__n_internalobject getbaseinternalobject(){
		// A null or destroyed object fails IsValid and is replaced; a valid one is returned as is.
		if ( ! Sybase.PowerBuilder.PBSystemFunctions.IsValid(io_baseinternalobject) ) {
			io_baseinternalobject = (c__n_intdata_contactauthorisation)CreateInstance(typeof(c__n_intdata_contactauthorisation), new object[0]);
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
	public c__n_comdata_contactauthorisation() {
		_init();
	}

	public static explicit operator c__n_comdata_contactauthorisation(Sybase.PowerBuilder.PBAny v) {
		PBUnboundedAnyArray unboundedArray = v.Value as PBUnboundedAnyArray;
		if (unboundedArray is object) {
			c__n_comdata_contactauthorisation newObject = new c__n_comdata_contactauthorisation();
			// FromUnboundedAnyArray must report more than zero for the new object to be returned;
			// otherwise the result is null.
			return ((int)newObject.FromUnboundedAnyArray(unboundedArray)) <= 0 ? (c__n_comdata_contactauthorisation) null : newObject;
		}

		return (c__n_comdata_contactauthorisation)v.Value;
	}
}
