/*
 * Lets callers load a division cost centre by two keys, a division number and a cost centre code.
 * The call is forwarded to an internal division cost centre object. That object is created on
 * first use by getbaseinternalobject, cached in the inherited io_baseinternalobject field and
 * registered through setbaseinternalobject. getinternaldescendentobject then casts it for the
 * typed load. A PBAny holding an unbounded any array converts into a new instance.
 */
using System;
using Sybase.PowerBuilder;

	[PBGroup("n_comdata_divcostcentre", PBGroupType.Object, "", 
	"c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 qrs 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
	internal class c__n_comdata_divcostcentre : c__n_comdataobj_detail {
		/// <summary>
		/// Both keys pass through in order. For example, load(3, "CC1") becomes the internal
		/// load(3, "CC1"), and its result is returned.
		/// </summary>
		[PBFunction("load", new string[] { "long", "string" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong load(PBLong divno, PBString costcentrecode) {
			return getinternaldescendentobject().load(divno, costcentrecode);
		}
		
		/// <summary>
		/// The cast assumes the cached object is the cost centre type created below; another type
		/// throws InvalidCastException.
		/// </summary>
		[PBFunction("getinternaldescendentobject", new string[] { }, PBModifier.Protected, PBFunctionType.Function)]
		public virtual c__n_intdata_divcostcentre getinternaldescendentobject() {
			return ((c__n_intdata_divcostcentre)(getbaseinternalobject()));
		}
		
		[PBFunction("getnewinternalobjectname", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override PBString getnewinternalobjectname() {
			return "n_intdata_divcostcentre";
		}
		
		[PBFunction("getbaseinternalobject", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override c__n_internalobject getbaseinternalobject() {
			// A new internal object is made only when the field is not valid, so later loads reuse
			// it.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = ((c__n_intdata_divcostcentre)(CreateInstance(typeof(c__n_intdata_divcostcentre))));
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
		
		public c__n_comdata_divcostcentre() {
			_init();
		}
		
		public static explicit operator c__n_comdata_divcostcentre(PBAny v) {
        	if (v.Value is PBUnboundedAnyArray) {
            	PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
            	c__n_comdata_divcostcentre obj = new c__n_comdata_divcostcentre();
            	// A positive fill result returns the instance, and any other result returns null.
            	if (obj.FromUnboundedAnyArray(arr) > 0)
                	return obj;
            	return null;
        	}
        	return (c__n_comdata_divcostcentre)v.Value;
    	}
	}

