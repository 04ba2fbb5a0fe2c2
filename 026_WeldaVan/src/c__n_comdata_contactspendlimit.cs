/*
 * Forwards load(limitid) to a c__n_intdata_contactspendlimit internal object, returning the result
 * as PBLong. The object is obtained through getinternaldescendentobject, which casts what
 * getbaseinternalobject returns. That method creates the object when the held one is null or
 * destroyed and registers it with setbaseinternalobject. The explicit PBAny conversion rebuilds an
 * instance from an unbounded any array or casts the stored value.
 */
using Sybase.PowerBuilder;
using System.Windows.Forms;
using System.ComponentModel.Design;
[Sybase.PowerBuilder.PBGroupAttribute("n_comdata_contactspendlimit", Sybase.PowerBuilder.PBGroupType.NVO, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_contactspendlimit:c__n_comdataobj_detail {

	/// <summary>
	/// Protected PowerBuilder instance variable of the general c__n_internaldataobj_detail type;
	/// the methods here use io_baseinternalobject instead.
	/// </summary>
	[Sybase.PowerBuilder.PBVariableAttribute(Sybase.PowerBuilder.VariableTypeKind.insvar, "io_detail", null, "n_comdata_contactspendlimit", null, null, Sybase.PowerBuilder.PBModifier.@protected, "")]
	public c__n_internaldataobj_detail  io_detail;

	/// <summary>
	/// The limit id is passed on as a long, and the result is converted back to PBLong.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("load", new string[] {"long"}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual Sybase.PowerBuilder.PBLong load( Sybase.PowerBuilder.PBLong limitid){
		return(Sybase.PowerBuilder.PBLong) getinternaldescendentobject().load(limitid);
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getinternaldescendentobject", new string[] {}, Sybase.PowerBuilder.PBModifier.privat, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual c__n_intdata_contactspendlimit getinternaldescendentobject(){
		// The cast expects io_baseinternalobject to hold a c__n_intdata_contactspendlimit, the
		// only type getbaseinternalobject here creates.
		return (c__n_intdata_contactspendlimit)getbaseinternalobject();
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getbaseinternalobject", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public override c__n_internalobject getbaseinternalobject(){
		if ( ! Sybase.PowerBuilder.PBSystemFunctions.IsValid(io_baseinternalobject) ) {
			io_baseinternalobject = (c__n_intdata_contactspendlimit)CreateInstance(typeof(c__n_intdata_contactspendlimit), new object[0]);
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
	public c__n_comdata_contactspendlimit() {
		_init();
	}

	public static explicit operator c__n_comdata_contactspendlimit(Sybase.PowerBuilder.PBAny v) {
		PBUnboundedAnyArray unboundedArray = v.Value as PBUnboundedAnyArray;
		if (unboundedArray is object) {
			c__n_comdata_contactspendlimit newObject = new c__n_comdata_contactspendlimit();
			// Zero or a negative result from FromUnboundedAnyArray makes the conversion return
			// null.
			return ((int)newObject.FromUnboundedAnyArray(unboundedArray)) <= 0 ? (c__n_comdata_contactspendlimit) null : newObject;
		}

		// Null passes through; a value of another type throws InvalidCastException.
		return (c__n_comdata_contactspendlimit)v.Value;
	}
}
