/*
 * Exposes the contract-extra data to callers through load. The call is forwarded to an internal
 * contract-extra object, which getbaseinternalobject creates on first use and caches in the
 * inherited io_baseinternalobject field. getinternaldescendentobject gives that cached object its
 * typed form so load can reach it. A PBAny holding an unbounded any array can be turned back into
 * a new instance.
 */
using System;
using Sybase.PowerBuilder;

	[PBGroup("n_comdata_contract_xtra", PBGroupType.Object, "", 
	"c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 qrs 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
	internal class c__n_comdata_contract_xtra : c__n_comdataobj_detail {
		/// <summary>
		/// Returns the internal object's result unchanged, and creates the internal object first if
		/// none is cached yet.
		/// </summary>
		[PBFunction("load", new string[] { "long" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong load(PBLong id) {
			return getinternaldescendentobject().load(id);
		}
		
		/// <summary>
		/// The downcast relies on getbaseinternalobject having built a c__n_intdata_contract_xtra.
		/// A cached object of any other type would make this cast throw InvalidCastException.
		/// </summary>
		[PBFunction("getinternaldescendentobject", new string[] { }, PBModifier.Protected, PBFunctionType.Function)]
		public virtual c__n_intdata_contract_xtra getinternaldescendentobject() {
			return ((c__n_intdata_contract_xtra)(getbaseinternalobject()));
		}
		
		[PBFunction("getnewinternalobjectname", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override PBString getnewinternalobjectname() {
			return "n_intdata_contract_xtra";
		}
		
		[PBFunction("getbaseinternalobject", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override c__n_internalobject getbaseinternalobject() {
			// The internal object is created only when the field is not valid, then registered
			// through setbaseinternalobject. Later calls reuse the same object instead of making
			// another.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = ((c__n_intdata_contract_xtra)(CreateInstance(typeof(c__n_intdata_contract_xtra))));
				setbaseinternalobject(io_baseinternalobject);
			}
			return io_baseinternalobject;
		}
		
		[PBEvent("create")]
		public override void create() {
			base.create();
		}
		
		[PBEvent("destroy")]
		public override void destroy() {
			base.destroy();
		}
		
		public c__n_comdata_contract_xtra() {
			_init();
		}
		
		public static explicit operator c__n_comdata_contract_xtra(PBAny v) {
        	// An unbounded any array is filled into a brand-new instance. A FromUnboundedAnyArray
        	// result of zero or less gives null rather than a partly filled object; any other
        	// value is cast directly.
        	if (v.Value is PBUnboundedAnyArray) {
            	PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
            	c__n_comdata_contract_xtra obj = new c__n_comdata_contract_xtra();
            	if (obj.FromUnboundedAnyArray(arr) > 0)
                	return obj;
            	return null;
        	}
        	return (c__n_comdata_contract_xtra)v.Value;
    	}
	}

