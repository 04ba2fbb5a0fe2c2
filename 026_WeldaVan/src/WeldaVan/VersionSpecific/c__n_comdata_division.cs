/*
 * Exposes division operations, loading by division id and adding a note, and forwards both to an
 * internal division object. getbaseinternalobject creates that object when the inherited
 * io_baseinternalobject field has no valid one, registers it through setbaseinternalobject, and
 * reuses it afterwards. getinternaldivision provides the typed view that both operations use. A
 * PBAny wrapping an unbounded any array converts into a fresh instance.
 */
using System;
using Sybase.PowerBuilder;

	[PBGroup("n_comdata_division", PBGroupType.Object, "", 
	"c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 qrs 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
	internal class c__n_comdata_division : c__n_comdataobj_detail {
		[PBFunction("load", new string[] { "long" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong load(PBLong divisionid) {
			return getinternaldivision().load(divisionid);
		}
		
		/// <summary>
		/// Returns a PBInt, unlike load, which passes on the internal object's PBLong. A note added
		/// before any load still goes to the same lazily created internal object.
		/// </summary>
		[PBFunction("addnote", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBInt addnote(PBString note) {
			return getinternaldivision().addnote(note);
		}
		
		/// <summary>
		/// Downcasts the cached object; a cached object that is not a c__n_intdata_division throws
		/// InvalidCastException.
		/// </summary>
		[PBFunction("getinternaldivision", new string[] { }, PBModifier.Protected, PBFunctionType.Function)]
		public virtual c__n_intdata_division getinternaldivision() {
			return ((c__n_intdata_division)(getbaseinternalobject()));
		}
		
		[PBFunction("getnewinternalobjectname", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override PBString getnewinternalobjectname() {
			return "n_intdata_division";
		}
		
		[PBFunction("getbaseinternalobject", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override c__n_internalobject getbaseinternalobject() {
			// Creation and registration run only on the first call, or whenever the field is no
			// longer valid.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = ((c__n_intdata_division)(CreateInstance(typeof(c__n_intdata_division))));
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
		
		public c__n_comdata_division() {
			_init();
		}
		
		public static explicit operator c__n_comdata_division(PBAny v) {
        	if (v.Value is PBUnboundedAnyArray) {
            	PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
            	c__n_comdata_division obj = new c__n_comdata_division();
            	// The result is null when FromUnboundedAnyArray returns zero or less.
            	if (obj.FromUnboundedAnyArray(arr) > 0)
                	return obj;
            	return null;
        	}
        	return (c__n_comdata_division)v.Value;
    	}
	}

