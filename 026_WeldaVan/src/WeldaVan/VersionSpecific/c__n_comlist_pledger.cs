	/*
	 * Connects this list wrapper to a c__n_intlist_pledger internal object that
	 * getbaseinternalobject creates the first time none valid is held, registers with
	 * setbaseinternalobject and reuses after that. getinternaldescendentlist returns it typed as
	 * the pledger list, and the PBAny operator turns dynamic values back into this class.
	 */
	using Sybase.PowerBuilder;
	using WeldaVan;
	using WeldaVan.DotNetXmlApi;

[PBGroup("n_comlist_pledger", PBGroupType.NonVisual, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comlist_pledger : c__n_comdataobj_list {
    [PBFunction("getinternaldescendentlist", new string[]{}, PBModifier.Protected, PBFunctionType.Function)]
    public virtual c__n_intlist_pledger getinternaldescendentlist(){
	    return (c__n_intlist_pledger)getbaseinternalobject();
    }
    [PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Public, PBFunctionType.Function)]
    public override PBString getnewinternalobjectname(){
        return new PBString("n_intlist_pledger");
    }
    [PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Public, PBFunctionType.Function)]
    public override c__n_internalobject getbaseinternalobject(){
	    // IsValid decides whether to create; a valid existing object is returned without
	    // re-registration.
	    if( !PBSystemFunctions.IsValid(io_baseinternalobject) ){
		    io_baseinternalobject = (c__n_intlist_pledger)CreateInstance(typeof(c__n_intlist_pledger));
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
    public c__n_comlist_pledger() {
        _init();
    }
    
    /// <summary>
    /// Any-array input is loaded into a new instance, returned only if FromUnboundedAnyArray gives
    /// a positive result, otherwise null.
    /// </summary>
    public static explicit operator c__n_comlist_pledger(PBAny v) {
        if (v.Value is PBUnboundedAnyArray) {
            var ar = (PBUnboundedAnyArray)v.Value;
            var result = new c__n_comlist_pledger();
            if (result.FromUnboundedAnyArray(ar) > 0) {
                return result;   
            }
            return null;
        }
        return (c__n_comlist_pledger)v.Value;
    }
}

