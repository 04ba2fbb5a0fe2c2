/*
 * Offers callers load for delivery locations, keyed by location id, and forwards the call to an
 * internal delivery locations object. getbaseinternalobject creates that object when the inherited
 * io_baseinternalobject field holds no valid one, registers it through setbaseinternalobject, and
 * reuses it afterwards. getinternaldescendentobject downcasts it for the typed load. A PBAny
 * containing an unbounded any array converts into a freshly filled instance.
 */
using System;
using Sybase.PowerBuilder;

	[PBGroup("n_comdata_deliverylocations", PBGroupType.Object, "", 
	"c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 qrs 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
	internal class c__n_comdata_deliverylocations : c__n_comdataobj_detail {
		/// <summary>
		/// The location id goes straight to the internal load, whose return value comes back
		/// unchanged.
		/// </summary>
		[PBFunction("load", new string[] { "long" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong load(PBLong locationid) {
			return getinternaldescendentobject().load(locationid);
		}
		
		/// <summary>
		/// The cast holds for the object getbaseinternalobject creates. Any other type cached in
		/// the field throws InvalidCastException.
		/// </summary>
		[PBFunction("getinternaldescendentobject", new string[] { }, PBModifier.Protected, PBFunctionType.Function)]
		public virtual c__n_intdata_deliverylocations getinternaldescendentobject() {
			return ((c__n_intdata_deliverylocations)(getbaseinternalobject()));
		}
		
		[PBFunction("getnewinternalobjectname", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override PBString getnewinternalobjectname() {
			return "n_intdata_deliverylocations";
		}
		
		[PBFunction("getbaseinternalobject", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override c__n_internalobject getbaseinternalobject() {
			// Lazy creation keeps one internal object per instance across calls.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = ((c__n_intdata_deliverylocations)(CreateInstance(typeof(c__n_intdata_deliverylocations))));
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
		
		public c__n_comdata_deliverylocations() {
			_init();
		}
		
		public static explicit operator c__n_comdata_deliverylocations(PBAny v) {
        	if (v.Value is PBUnboundedAnyArray) {
            	PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
            	c__n_comdata_deliverylocations obj = new c__n_comdata_deliverylocations();
            	// If FromUnboundedAnyArray returns zero or less, the caller gets null instead of
            	// the new instance.
            	if (obj.FromUnboundedAnyArray(arr) > 0)
                	return obj;
            	return null;
        	}
        	return (c__n_comdata_deliverylocations)v.Value;
    	}
	}

