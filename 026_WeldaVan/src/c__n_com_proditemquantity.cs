/*
 * Exposes product item quantity operations by forwarding them to a lazily created internal
 * quantity object. getbaseinternalobject builds that object on first use, keeps it in
 * io_baseinternalobject and registers it with setbaseinternalobject, and getinternaldescendent
 * casts it back to its concrete type. The quantity get and set calls pass their arguments straight
 * through to it. The setters write fields on that shared object, and only the quantity type setter
 * checks its input.
 */
using Sybase.PowerBuilder;

[PBGroup("n_com_proditemquantity", PBGroupType.UserObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_com_proditemquantity : c__n_comobj {
    [PBFunction("getinternaldescendent", new string[] {}, PBModifier.Private, PBFunctionType.Public)]
    public virtual c__n_internal_proditemquantity getinternaldescendent() {
        return (c__n_internal_proditemquantity) this.getbaseinternalobject();
    }
    [PBFunction("getquantity", new string[] {"integer"}, PBModifier.Public, PBFunctionType.Public)]
    public virtual PBString getquantity(PBInt @formatstyle) {
        return this.getinternaldescendent().getquantity(@formatstyle);
    }
    [PBFunction("setquantity", new string[] {"string", "integer", "integer"}, PBModifier.Public, PBFunctionType.Public)]
    public virtual PBInt setquantity(PBString @formattedquantity, PBInt @formatstyle, PBInt @roundingstyle) {
        return this.getinternaldescendent().setquantity(@formattedquantity, @formatstyle, @roundingstyle);
    }
    [PBFunction("setquantitytype", new string[] {"string"}, PBModifier.Public, PBFunctionType.Public)]
    public virtual PBInt setquantitytype(PBString @quantitytype) {
        // Both comparisons use the upper-cased input, so "f" and "d" are accepted as well. For
        // example, "d" is stored as "D" and returns 1, while "x" returns -1 and leaves the stored
        // type unchanged.
        if ((bool) (PBSystemFunctions.Upper(@quantitytype) == new PBString("F") | PBSystemFunctions.Upper(@quantitytype) == new PBString("D"))) {
            this.getinternaldescendent().quantitytype = PBSystemFunctions.Upper(@quantitytype);
            return new PBInt(1);
        }
        return new PBInt(-1);
    }
    [PBFunction("setquantitydecimals", new string[] {"long"}, PBModifier.Public, PBFunctionType.Public)]
    public virtual PBInt setquantitydecimals(PBLong @quantitydecimals) {
        // No range check is made, so any long is stored and the method reports success with 1. The
        // same holds for the factor and split setters below.
        this.getinternaldescendent().quantitydecimals = @quantitydecimals;
        return new PBInt(1);
    }
    [PBFunction("setquantityfactor", new string[] {"long"}, PBModifier.Public, PBFunctionType.Public)]
    public virtual PBInt setquantityfactor(PBLong @quantityfactor) {
        this.getinternaldescendent().quantityfactor = @quantityfactor;
        return new PBInt(1);
    }
    [PBFunction("setallowsplit", new string[] {"boolean"}, PBModifier.Public, PBFunctionType.Public)]
    public virtual PBInt setallowsplit(PBBoolean @allowsplit) {
        this.getinternaldescendent().allowsplit = @allowsplit;
        return new PBInt(1);
    }
    [PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.Public, PBFunctionType.Public)]
    public override PBString getnewinternalobjectname() {
        // This names the same type that getbaseinternalobject instantiates.
        return new PBString("n_internal_proditemquantity");
    }
    [PBFunction("getbaseinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.Public)]
    public override c__n_internalobject getbaseinternalobject() {
        // On the first call the field is not valid, so the object is created, stored and
        // registered. Later calls reuse it, so every setter and getter works on one shared
        // instance.
        if ((bool) !PBSystemFunctions.IsValid(this.io_baseinternalobject)) {
            this.io_baseinternalobject = (c__n_internal_proditemquantity) this.CreateInstance(typeof(c__n_internal_proditemquantity));
            this.setbaseinternalobject(this.io_baseinternalobject);
        }
        return this.io_baseinternalobject;
    }
    [PBEvent("create")]
    public override void create() {
        base.create();
    }
    [PBEvent("destroy")]
    public override void destroy() {
        base.destroy();
    }
    public c__n_com_proditemquantity() {
        this._init();
    }
    public static explicit operator c__n_com_proditemquantity(PBAny v) {
        // An array value is rebuilt into a new instance, and null is returned if
        // FromUnboundedAnyArray reports no success (a result of 0 or less). Any other value is
        // cast directly, which throws if it holds an unrelated type.
        if (v.Value is PBUnboundedAnyArray) {
            PBUnboundedAnyArray pbarr = (PBUnboundedAnyArray) v.Value;
            c__n_com_proditemquantity newObj = new c__n_com_proditemquantity();
            if (newObj.FromUnboundedAnyArray(pbarr) > 0) {
                return newObj;
            }
            return null;
        }
        return (c__n_com_proditemquantity) v.Value;
    }
}
