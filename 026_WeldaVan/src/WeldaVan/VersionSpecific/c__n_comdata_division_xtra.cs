/*
 * Gives callers load for the division-extra data, keyed by id, and forwards it to an internal
 * division-extra object. getbaseinternalobject builds that object when the inherited
 * io_baseinternalobject field holds no valid one, registers it through setbaseinternalobject, and
 * keeps it for later calls. getinternaldivisionxtra exposes it in typed form. A PBAny holding an
 * unbounded any array converts into a new, filled instance.
 */
using System;
using Sybase.PowerBuilder;

	[PBGroup("n_comdata_division_xtra", PBGroupType.Object, "", 
	"c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 qrs 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
	internal class c__n_comdata_division_xtra : c__n_comdataobj_detail {
		/// <summary>
		/// Returns the internal load's result unchanged.
		/// </summary>
		[PBFunction("load", new string[] { "long" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong load(PBLong id) {
			return getinternaldivisionxtra().load(id);
		}
		
		/// <summary>
		/// The cast matches the type created in getbaseinternalobject; a different cached type
		/// throws InvalidCastException.
		/// </summary>
		[PBFunction("getinternaldivisionxtra", new string[] { }, PBModifier.Protected, PBFunctionType.Function)]
		public virtual c__n_intdata_division_xtra getinternaldivisionxtra() {
			return ((c__n_intdata_division_xtra)(getbaseinternalobject()));
		}
		
		[PBFunction("getnewinternalobjectname", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override PBString getnewinternalobjectname() {
			return "n_intdata_division_xtra";
		}
		
		[PBFunction("getbaseinternalobject", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override c__n_internalobject getbaseinternalobject() {
			// The object is built lazily and then shared by every later call on this instance.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = ((c__n_intdata_division_xtra)(CreateInstance(typeof(c__n_intdata_division_xtra))));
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
		
		public c__n_comdata_division_xtra() {
			_init();
		}
		
		public static explicit operator c__n_comdata_division_xtra(PBAny v) {
        	if (v.Value is PBUnboundedAnyArray) {
            	PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
            	c__n_comdata_division_xtra obj = new c__n_comdata_division_xtra();
            	// A fill result of zero or less turns the conversion into null.
            	if (obj.FromUnboundedAnyArray(arr) > 0)
                	return obj;
            	return null;
        	}
        	return (c__n_comdata_division_xtra)v.Value;
    	}
	}

