/*
 * Fronts a custom data object whose layout is supplied at runtime. Callers initialise it either
 * from a syntax string or from a table and report name, may set column defaults and an increment
 * field, and then load with string arguments. Each call goes to an internal custom object that
 * getbaseinternalobject creates on first use and caches in the inherited io_baseinternalobject
 * field. The load path passes through a helper that puts the argument array into an unbounded
 * string array before calling the internal load.
 */
using System;
using Sybase.PowerBuilder;

	[PBGroup("n_comdata_custom", PBGroupType.Object, "", 
	"c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 qrs 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
	internal class c__n_comdata_custom : c__n_comdataobj_detail {
		/// <summary>
		/// Downcasts the cached internal object. This succeeds when getbaseinternalobject created
		/// it as c__n_intdata_custom; an object of another type throws InvalidCastException.
		/// </summary>
		[PBFunction("getinternaldescendent", new string[] { }, PBModifier.Protected, PBFunctionType.Function)]
		public virtual c__n_intdata_custom getinternaldescendent() {
			return ((c__n_intdata_custom)(getbaseinternalobject()));
		}
		
		/// <summary>
		/// This overload takes a single syntax string, while the next takes a table name and a
		/// report name. Both return the internal object's result unchanged.
		/// </summary>
		[PBFunction("initialise", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong initialise(PBString syntax) {
			return getinternaldescendent().initialise(syntax);
		}
		
		[PBFunction("initialise", new string[] { "string", "string" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong initialise(PBString tablename, PBString reportname) {
			return getinternaldescendent().initialise(tablename, reportname);
		}
		
		/// <summary>
		/// Registered with PowerBuilder as load(string) and takes a PowerBuilder string array.
		/// ToUnbounded turns it into an unbounded string array, which is handed with the internal
		/// object to the helper below.
		/// </summary>
		[PBFunction("load", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong load_1_345252223([PBArray(typeof(PBString))] PBArray args) {
			return load_1_345252223_1_n_intdata_c1340996448(
				getinternaldescendent(), (PBUnboundedStringArray)args.ToUnbounded(typeof(PBString)));
		}
		
		/// <summary>
		/// Returns the internal object's string result rather than a numeric code.
		/// </summary>
		[PBFunction("setdefaultvalue", new string[] { "string", "string" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBString setdefaultvalue(PBString columnname, PBString defaultvalue) {
			return getinternaldescendent().setdefaultvalue(columnname, defaultvalue);
		}
		
		/// <summary>
		/// Forwards the field name and returns the internal object's result.
		/// </summary>
		[PBFunction("setincrementfield", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong setincrementfield(PBString dbfieldname) {
			return getinternaldescendent().setincrementfield(dbfieldname);
		}
		
		[PBFunction("getnewinternalobjectname", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override PBString getnewinternalobjectname() {
			return "n_intdata_custom";
		}
		
		[PBFunction("getbaseinternalobject", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
		public override c__n_internalobject getbaseinternalobject() {
			// An internal object is created and registered only when none valid is cached, so
			// initialise, load and the setters all act on the same object.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = ((c__n_intdata_custom)(CreateInstance(typeof(c__n_intdata_custom))));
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
		
		/// <summary>
		/// Receives the internal object as a parameter instead of looking it up. It assigns the
		/// arguments into a new unbounded string array before calling the internal
		/// load_1_345252223, and passes that return code back unchanged.
		/// </summary>
		public PBLong load_1_345252223_1_n_intdata_c1340996448(c__n_intdata_custom this__object, PBArray args)
		{
			PBArray	lpbarg_1 = new PBUnboundedStringArray();
			lpbarg_1.AssignFrom(args);
			
			PBLong lpbrc = this__object.load_1_345252223(lpbarg_1);
			
			return lpbrc;
		}
		
		public c__n_comdata_custom() {
			_init();
		}
		
		public static explicit operator c__n_comdata_custom(PBAny v) {
        	if (v.Value is PBUnboundedAnyArray) {
            	PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
            	c__n_comdata_custom obj = new c__n_comdata_custom();
            	if (obj.FromUnboundedAnyArray(arr) > 0)
                	return obj;
            	return null;
        	}
        	return (c__n_comdata_custom)v.Value;
    	}
	}

