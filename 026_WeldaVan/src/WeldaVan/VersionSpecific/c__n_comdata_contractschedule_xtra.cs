/*
 * Gives callers load for the contract schedule extra data and forwards it to an internal contract
 * schedule extra object. That object is created the first time getbaseinternalobject finds no
 * valid one in the inherited io_baseinternalobject field, and it is registered through
 * setbaseinternalobject. It is then downcast by getinternaldescendentobject for the typed load. A
 * PBAny conversion builds a new instance from an unbounded any array.
 */
using System;
using Sybase.PowerBuilder;

	[PBGroup("n_comdata_contractschedule_xtra", PBGroupType.Object, "", 
	"c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 qrs 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
	internal class c__n_comdata_contractschedule_xtra : c__n_comdataobj_detail {
		[PBFunction("load", new string[] { "long" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong load(PBLong id) {
			return getinternaldescendentobject().load(id);
		}
		
		/// <summary>
		/// The downcast matches the type created in getbaseinternalobject. A different object
		/// cached in the field would make it throw InvalidCastException.
		/// </summary>
		[PBFunction("getinternaldescendentobject", new string[] { }, PBModifier.Protected, PBFunctionType.Function)]
		public virtual c__n_intdata_contractschedule_xtra getinternaldescendentobject() {
			return ((c__n_intdata_contractschedule_xtra)(getbaseinternalobject()));
		}
		
		/// <summary>
		/// This name is the internal type created below, without the c__ prefix.
		/// </summary>
		[PBFunction("getnewinternalobjectname", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override PBString getnewinternalobjectname() {
			return "n_intdata_contractschedule_xtra";
		}
		
		[PBFunction("getbaseinternalobject", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override c__n_internalobject getbaseinternalobject() {
			// The object is built lazily and kept for reuse. setbaseinternalobject is called only
			// for a newly created object.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = ((c__n_intdata_contractschedule_xtra)(CreateInstance(typeof(c__n_intdata_contractschedule_xtra))));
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
		
		public c__n_comdata_contractschedule_xtra() {
			_init();
		}
		
		public static explicit operator c__n_comdata_contractschedule_xtra(PBAny v) {
        	if (v.Value is PBUnboundedAnyArray) {
            	PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
            	c__n_comdata_contractschedule_xtra obj = new c__n_comdata_contractschedule_xtra();
            	// A fill result above zero keeps the new instance; otherwise the conversion yields
            	// null.
            	if (obj.FromUnboundedAnyArray(arr) > 0)
                	return obj;
            	return null;
        	}
        	return (c__n_comdata_contractschedule_xtra)v.Value;
    	}
	}

