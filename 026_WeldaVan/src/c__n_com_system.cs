/*
 * Provides system options, primary key numbers and connection details by late-bound calls to a COM
 * object, WeldaVan.PsSystem. The constructor event connects io_dotnetsystem to that object and
 * raises a runtime error if the connection fails, so it must run before any other method. Each
 * method passes its arguments as an array together with the method name and argument count. The
 * one- and two-argument getsystemoption overloads fill the missing opco and usercode with empty
 * strings and end in the three-argument call. getbaseinternalobject returns null, so this class
 * does not use an internal object.
 */
using Sybase.PowerBuilder;

[PBGroup("n_com_system", PBGroupType.UserObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_com_system : c__n_comobj {
    [PBVariable(VariableTypeKind.Instance, "io_dotnetsystem", null, "n_com_system", null, null, PBModifier.Public, "")]
    public PBOleObject io_dotnetsystem;
    [PBFunction("getsystemoption", new string[] {"string", "string"}, PBModifier.Public, PBFunctionType.Public)]
    public virtual PBString getsystemoption(PBString @optionname, PBString @opco) {
        // An empty usercode is passed, so the COM call always receives three arguments.
        return this.getsystemoption(@optionname, @opco, new PBString(""));
    }
    [PBFunction("getsystemoption", new string[] {"string", "string", "string"}, PBModifier.Public, PBFunctionType.Public)]
    public virtual PBString getsystemoption(PBString @optionname, PBString @opco, PBString @usercode) {
        // The COM call is made late-bound by name with an argument count, so the name and count
        // must match the methods exposed by WeldaVan.PsSystem.
        return (PBString) this.io_dotnetsystem.__invoke_method(new PBString("getsystemoption"), new PBUInt((ushort)3), new PBUnboundedAnyArray(new PBAny[]{@optionname, @opco, @usercode}), PBBoolean.True);
    }
    [PBFunction("getsystemoption", new string[] {"string"}, PBModifier.Public, PBFunctionType.Public)]
    public virtual PBString getsystemoption(PBString @optionname) {
        // This passes an empty opco through the two-argument overload. For example,
        // getsystemoption("X") becomes a COM call with ("X", "", "").
        return this.getsystemoption(@optionname, new PBString(""));
    }
    [PBFunction("getnextprimary", new string[] {"string"}, PBModifier.Public, PBFunctionType.Public)]
    public virtual PBLong getnextprimary(PBString @incrementname) {
        // The COM result is cast to a long, so the COM side must return a value that converts to
        // one.
        return (PBLong) this.io_dotnetsystem.__invoke_method(new PBString("getnextprimary"), new PBUInt((ushort)1), new PBUnboundedAnyArray(new PBAny[]{@incrementname}), PBBoolean.True);
    }
    [PBFunction("getconnectionparameters", new string[] {"string"}, PBModifier.Public, PBFunctionType.Public)]
    public virtual PBString getconnectionparameters(PBString @connectionname) {
        return (PBString) this.io_dotnetsystem.__invoke_method(new PBString("getconnectionparameters"), new PBUInt((ushort)1), new PBUnboundedAnyArray(new PBAny[]{@connectionname}), PBBoolean.True);
    }
    [PBFunction("setsystemoption", new string[] {"string", "string", "string"}, PBModifier.Public, PBFunctionType.Public)]
    public virtual PBLong setsystemoption(PBString @optionname, PBString @opco, PBString @value) {
        // The result is passed back unchanged as a long, and nothing in this class interprets it.
        return (PBLong) this.io_dotnetsystem.__invoke_method(new PBString("setsystemoption"), new PBUInt((ushort)3), new PBUnboundedAnyArray(new PBAny[]{@optionname, @opco, @value}), PBBoolean.True);
    }
    [PBFunction("getextensionid", new string[] {"string"}, PBModifier.Public, PBFunctionType.Public)]
    public virtual PBString getextensionid(PBString @connectionname) {
        return (PBString) this.io_dotnetsystem.__invoke_method(new PBString("getextensionid"), new PBUInt((ushort)1), new PBUnboundedAnyArray(new PBAny[]{@connectionname}), PBBoolean.True);
    }
    [PBFunction("getconnectionname", new string[] {"string", "string"}, PBModifier.Public, PBFunctionType.Public)]
    public virtual PBString getconnectionname(PBString @opco, PBString @modulename) {
        return (PBString) this.io_dotnetsystem.__invoke_method(new PBString("getconnectionname"), new PBUInt((ushort)2), new PBUnboundedAnyArray(new PBAny[]{@opco, @modulename}), PBBoolean.True);
    }
    [PBFunction("getbaseinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.Public)]
    public override c__n_internalobject getbaseinternalobject() {
        // The result is always null, because this object forwards to COM and never creates an
        // internal object.
        c__n_internalobject local_n_com_system_getbaseinternalobject_result = null;
        local_n_com_system_getbaseinternalobject_result = null;
        return local_n_com_system_getbaseinternalobject_result;
    }
    [PBEvent("create")]
    public override void create() {
        base.create();
    }
    [PBEvent("destroy")]
    public override void destroy() {
        base.destroy();
    }
    [PBEvent("constructor")]
    [PBEventToken(PBEventTokens.TryCatch|PBEventTokens.AnonArrays)]
    public override PBLong constructor() {
        PBInt @connectresult = PBInt.DefaultValue;
        PBRuntimeError @er = null;
        PBLong local_n_com_system_constructor_result = PBLong.DefaultValue;
        base.constructor();
        // The OLE object has to be created before connectToNewObject can bind it to the registered
        // COM class.
        this.io_dotnetsystem = (PBOleObject) this.CreateInstance(typeof(PBOleObject));
        @connectresult = this.io_dotnetsystem.connectToNewObject(new PBString("WeldaVan.PsSystem"));
        // Any non-zero result counts as failure, and a runtime error is thrown instead of a return
        // value. On success the event returns 0.
        if ((bool) (@connectresult != new PBInt(0))) {
            @er = (PBRuntimeError) this.CreateInstance(typeof(PBRuntimeError));
            @er.Text = new PBString("Failed to create WeldaVan.PsSystem from within the n_com_system object");
            throw new PBRuntimeErrorE(@er);
        }
        return new PBLong(0);
    }
    public c__n_com_system() {
        this._init();
    }
    /// <summary>
    /// This follows the same conversion rules as the other COM wrappers. An array value is rebuilt,
    /// and null is returned if that fails. Any other value is cast directly.
    /// </summary>
    public static explicit operator c__n_com_system(PBAny v) {
        if (v.Value is PBUnboundedAnyArray) {
            PBUnboundedAnyArray pbarr = (PBUnboundedAnyArray) v.Value;
            c__n_com_system newObj = new c__n_com_system();
            if (newObj.FromUnboundedAnyArray(pbarr) > 0) {
                return newObj;
            }
            return null;
        }
        return (c__n_com_system) v.Value;
    }
}
