	/*
	 * Exposes PAM-level operations of a c__n_intlist_probtypematrix internal object, created
	 * lazily and reused, alongside the generic behaviour of c__n_comdataobj_list. Each public PAM
	 * method fetches the internal list through getinternaldescendentlist and forwards to the
	 * method of the same name there, returning its result unchanged. The two methods taking string
	 * arrays route through a helper that first turns the PBArray argument into a
	 * PBUnboundedStringArray. The PBAny operator rebuilds an instance from an any-array or casts
	 * the held value.
	 */
	using Sybase.PowerBuilder;
	using WeldaVan;
	using WeldaVan.DotNetXmlApi;

[PBGroup("n_comlist_probtypematrix", PBGroupType.NonVisual, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comlist_probtypematrix : c__n_comdataobj_list {
    [PBFunction("getnextpamlevel", new string[]{"string"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt getnextpamlevel_1_345252223(
            [PBArray(typeof(PBString))]PBArray levelarray) {
        // The argument is made unbounded with ToUnbounded and handed to the helper together with
        // the internal list, created here if none is valid yet.
        return getnextpamlevel_1_345252223_1_348171050(getinternaldescendentlist(), (PBUnboundedStringArray)levelarray.ToUnbounded(typeof(PBString)));
    }
    /// <summary>
    /// Takes its target list explicitly, so it works with any c__n_intlist_probtypematrix, not only
    /// this wrapper's own.
    /// </summary>
    public PBInt getnextpamlevel_1_345252223_1_348171050(c__n_intlist_probtypematrix this__object, 
            [PBArray(typeof(PBString))]PBArray levelarray) {
        // A new unbounded array is filled by AssignFrom, and that array rather than the parameter
        // is what the internal list receives.
        var _levelarray = new PBUnboundedStringArray();
        _levelarray.AssignFrom(levelarray);
        var _returnVal = this__object.getnextpamlevel_1_345252223(_levelarray);
        return _returnVal;
    }
    [PBFunction("setpamlevel", new string[]{"integer"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt setpamlevel(PBInt level) {
        // Forwards the level unchanged; because getinternaldescendentlist creates the list on
        // demand, this can be the first call made.
        return getinternaldescendentlist().setpamlevel(level);
    }
    [PBFunction("getpamfieldname", new string[]{"integer"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBString getpamfieldname(PBInt fieldno) {
        // Returns the field name the internal list gives for fieldno, with no checking of its
        // range here.
        return getinternaldescendentlist().getpamfieldname(fieldno);
    }
    [PBFunction("buildpamfiltersql", new string[]{"string", "integer"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBString buildpamfiltersql_2_345252223(
            [PBArray(typeof(PBString))]PBArray levelarray, 
            PBInt extranetonly) {
        // Only the level array is converted, as in getnextpamlevel; extranetonly reaches the
        // internal list untouched.
        return buildpamfiltersql_2_345252223_307462151(getinternaldescendentlist(), (PBUnboundedStringArray)levelarray.ToUnbounded(typeof(PBString)), extranetonly);
    }
    public PBString buildpamfiltersql_2_345252223_307462151(c__n_intlist_probtypematrix this__object, 
            [PBArray(typeof(PBString))]PBArray levelarray, 
            PBInt extranetonly) {
        // Same conversion as in the getnextpamlevel helper: the internal list gets a newly built
        // unbounded array filled by AssignFrom.
        var _levelarray = new PBUnboundedStringArray();
        _levelarray.AssignFrom(levelarray);
        var _returnVal = this__object.buildpamfiltersql_2_345252223(_levelarray, extranetonly);
        return _returnVal;
    }
    [PBFunction("getinternaldescendentlist", new string[]{}, PBModifier.Protected, PBFunctionType.Function)]
    public virtual c__n_intlist_probtypematrix getinternaldescendentlist(){
	    return (c__n_intlist_probtypematrix)getbaseinternalobject();
    }
    [PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Public, PBFunctionType.Function)]
    public override PBString getnewinternalobjectname(){
        return new PBString("n_intlist_probtypematrix");
    }
    [PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Public, PBFunctionType.Function)]
    public override c__n_internalobject getbaseinternalobject(){
	    // Creation and registration through setbaseinternalobject happen only when the field fails
	    // IsValid; otherwise the existing list is returned.
	    if( !PBSystemFunctions.IsValid(io_baseinternalobject) ){
		    io_baseinternalobject = (c__n_intlist_probtypematrix)CreateInstance(typeof(c__n_intlist_probtypematrix));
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
    public c__n_comlist_probtypematrix() {
        _init();
    }
    
    /// <summary>
    /// An any-array yields a new instance if FromUnboundedAnyArray returns a positive value and
    /// null otherwise; other values are cast directly and throw InvalidCastException if of another
    /// type.
    /// </summary>
    public static explicit operator c__n_comlist_probtypematrix(PBAny v) {
        if (v.Value is PBUnboundedAnyArray) {
            var ar = (PBUnboundedAnyArray)v.Value;
            var result = new c__n_comlist_probtypematrix();
            if (result.FromUnboundedAnyArray(ar) > 0) {
                return result;   
            }
            return null;
        }
        return (c__n_comlist_probtypematrix)v.Value;
    }
}

