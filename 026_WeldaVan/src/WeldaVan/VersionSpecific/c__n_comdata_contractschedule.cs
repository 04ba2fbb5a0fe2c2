/*
 * Offers contract schedule operations, loading by id and changing status by a status code. Each
 * call is forwarded to an internal contract schedule object. That object is built lazily in
 * getbaseinternalobject, stored in the inherited io_baseinternalobject field and registered
 * through setbaseinternalobject, then reached in typed form through getinternaldescendentobject. A
 * PBAny wrapping an unbounded any array can be converted into a fresh instance.
 */
using System;
using Sybase.PowerBuilder;

	[PBGroup("n_comdata_contractschedule", PBGroupType.Object, "", 
	"c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 qrs 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
	internal class c__n_comdata_contractschedule : c__n_comdataobj_detail {
		[PBFunction("load", new string[] { "long" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong load(PBLong id) {
			return getinternaldescendentobject().load(id);
		}
		
		/// <summary>
		/// Casts the cached internal object to its schedule type. This holds when
		/// getbaseinternalobject created it; a cached object of another type makes the cast throw
		/// InvalidCastException.
		/// </summary>
		[PBFunction("getinternaldescendentobject", new string[] { }, PBModifier.Protected, PBFunctionType.Function)]
		public virtual c__n_intdata_contractschedule getinternaldescendentobject() {
			return ((c__n_intdata_contractschedule)(getbaseinternalobject()));
		}
		
		/// <summary>
		/// The status code goes through untouched, and the internal object's return value comes
		/// back as is.
		/// </summary>
		[PBFunction("changestatus", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong changestatus(PBString statuscode) {
			return getinternaldescendentobject().changestatus(statuscode);
		}
		
		/// <summary>
		/// The returned name is the internal type that getbaseinternalobject instantiates, without
		/// its c__ prefix.
		/// </summary>
		[PBFunction("getnewinternalobjectname", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override PBString getnewinternalobjectname() {
			return "n_intdata_contractschedule";
		}
		
		[PBFunction("getbaseinternalobject", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override c__n_internalobject getbaseinternalobject() {
			// Creation and registration happen only while the field is not valid, so repeated
			// calls share one internal object.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = ((c__n_intdata_contractschedule)(CreateInstance(typeof(c__n_intdata_contractschedule))));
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
		
		public c__n_comdata_contractschedule() {
			_init();
		}
		
		public static explicit operator c__n_comdata_contractschedule(PBAny v) {
        	if (v.Value is PBUnboundedAnyArray) {
            	PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
            	c__n_comdata_contractschedule obj = new c__n_comdata_contractschedule();
            	// A positive fill result returns the new instance; zero or a negative result
            	// returns null.
            	if (obj.FromUnboundedAnyArray(arr) > 0)
                	return obj;
            	return null;
        	}
        	return (c__n_comdata_contractschedule)v.Value;
    	}
	}

