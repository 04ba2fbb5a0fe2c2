/*
 * Lets callers load a division budget by budget id through an internal division budget object.
 * getbaseinternalobject creates that object on first use, caches it in the inherited
 * io_baseinternalobject field, and registers it through setbaseinternalobject.
 * getinternaldescendentobject casts it for the typed load. The class also declares a public
 * PowerBuilder instance variable, io_detail. A PBAny wrapping an unbounded any array converts into
 * a new instance.
 */
using System;
using Sybase.PowerBuilder;

	[PBGroup("n_comdata_divisionbudget", PBGroupType.Object, "", 
	"c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 qrs 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
	internal class c__n_comdata_divisionbudget : c__n_comdataobj_detail {
		/// <summary>
		/// Declared to the PowerBuilder runtime as the public instance variable io_detail, and it
		/// starts out null.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance, "io_detail", null, "n_comdata_divisionbudget", null, null, PBModifier.Public, "")]
		public c__n_internaldataobj_detail io_detail = default(c__n_internaldataobj_detail);
		 
		/// <summary>
		/// The explicit PBLong cast ensures the internal load's result is returned as a PBLong.
		/// </summary>
		[PBFunction("load", new string[] { "long" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong load(PBLong budgetid) {
			return (PBLong)getinternaldescendentobject().load(budgetid);
		}
		
		/// <summary>
		/// The downcast matches the object getbaseinternalobject creates; a different cached type
		/// throws InvalidCastException.
		/// </summary>
		[PBFunction("getinternaldescendentobject", new string[] { }, PBModifier.Protected, PBFunctionType.Function)]
		public virtual c__n_intdata_divisionbudget getinternaldescendentobject() {
			return ((c__n_intdata_divisionbudget)(getbaseinternalobject()));
		}
		
		[PBFunction("getbaseinternalobject", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override c__n_internalobject getbaseinternalobject() {
			// The internal object is created and registered only when the field is not valid, so
			// each instance keeps one.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = ((c__n_intdata_divisionbudget)(CreateInstance(typeof(c__n_intdata_divisionbudget))));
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
		
		public c__n_comdata_divisionbudget() {
			_init();
		}
		
		public static explicit operator c__n_comdata_divisionbudget(PBAny v) {
        	if (v.Value is PBUnboundedAnyArray) {
            	PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
            	c__n_comdata_divisionbudget obj = new c__n_comdata_divisionbudget();
            	// Returns the new instance only for a positive fill result, and null otherwise.
            	if (obj.FromUnboundedAnyArray(arr) > 0)
                	return obj;
            	return null;
        	}
        	return (c__n_comdata_divisionbudget)v.Value;
    	}
	}

