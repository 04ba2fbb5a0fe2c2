/*
 * Gives PowerBuilder code typed access to an OLE automation object that holds installation
 * settings. initialise creates io_installation and connects it to a fixed ProgID, and must run
 * before any other member is used. Every getter, and setcrmlibrarylist, forwards a call by method
 * name through __invoke_method, passing an argument count and an array of arguments. Each getter
 * casts the returned any to PBInt or PBString. deinitialise destroys the OLE object, and the
 * create and destroy events raise constructor and destructor around the base handling.
 */
using System.ComponentModel;
using Sybase.PowerBuilder;
using Win = Sybase.PowerBuilder.Win;

[PBGroupAttribute("n_dotnet_installation", PBGroupType.Subclass, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
class c__n_dotnet_installation : Sybase.PowerBuilder.PBNonVisualObject {
    
    /// <summary>
    /// Holds the OLE object that every forwarding method dereferences. It is created in initialise,
    /// destroyed in deinitialise, and exposed as-is by getdotnetinstallation.
    /// </summary>
    [PBVariableAttribute(VariableTypeKind.OleObject, "io_installation", null, "n_dotnet_installation", null, null, PBModifier.Protected, "")]
    protected PBOleObject io_installation;
    
    [PBFunctionAttribute("getinstallationscenario", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt getinstallationscenario() {
        // Calls with an argument count of 0 and an empty argument array, then casts the result to
        // PBInt.
        return (PBInt)(((PBExtObject)io_installation).__invoke_method(new PBString("getinstallationscenario"), new PBUInt((ushort)0), new PBUnboundedAnyArray(new Sybase.PowerBuilder.PBAny[] {}), true));
    }
    
    [PBFunctionAttribute("getdotnetinstallation", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBOleObject getdotnetinstallation() {
        // Returns the same OLE instance, so callers can reach members not wrapped here and share
        // its state with this object.
        return io_installation;
    }
    
    [PBFunctionAttribute("initialise", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt initialise() {
        PBInt li_rc = PBInt.DefaultValue;
        // Each call creates a fresh OleObject before connecting, so io_installation is replaced
        // every time initialise runs.
        io_installation = (PBOleObject)CreateInstance(typeof(PBOleObject));
        // connectToNewObject returns 0 on success and a non-zero code on failure, and that code is
        // passed back unchanged.
        li_rc = ((PBOmObject)io_installation).connectToNewObject(new PBString("WeldaVan.Configuration.Installation"));
        if (li_rc != 0) {
            return li_rc;
        }
        // On success the method returns PBInt.DefaultValue rather than the connect result.
        return PBInt.DefaultValue;
    }
    
    [PBFunctionAttribute("deinitialise", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt deinitialise() {
        // The IsValid check gives 1 only when an object was actually destroyed. Calling this
        // before initialise, or a second time, returns 0.
        if (Sybase.PowerBuilder.PBSystemFunctions.IsValid((PBPowerObject)io_installation)) {
            ((Sybase.PowerBuilder.IPBSession)Win.PBSession.CurrentSession).DestroyObject(io_installation);
            return new PBInt(1);
        }
        return new PBInt(0);
    }
    
    [PBFunctionAttribute("getdbengexepath", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBString getdbengexepath() {
        // Each string getter follows the same pattern: the method name, a count of 0 and an empty
        // argument array, with the any result cast to PBString.
        return (PBString)(((PBExtObject)io_installation).__invoke_method(new PBString("getdbengexepath"), new PBUInt((ushort)0), new PBUnboundedAnyArray(new Sybase.PowerBuilder.PBAny[] {}), true));
    }
    
    [PBFunctionAttribute("getdbsrvexepath", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBString getdbsrvexepath() {
        return (PBString)(((PBExtObject)io_installation).__invoke_method(new PBString("getdbsrvexepath"), new PBUInt((ushort)0), new PBUnboundedAnyArray(new Sybase.PowerBuilder.PBAny[] {}), true));
    }
    
    [PBFunctionAttribute("getcrmexedir", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBString getcrmexedir() {
        return (PBString)(((PBExtObject)io_installation).__invoke_method(new PBString("getcrmexedir"), new PBUInt((ushort)0), new PBUnboundedAnyArray(new Sybase.PowerBuilder.PBAny[] {}), true));
    }
    
    [PBFunctionAttribute("getcrmexename", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBString getcrmexename() {
        return (PBString)(((PBExtObject)io_installation).__invoke_method(new PBString("getcrmexename"), new PBUInt((ushort)0), new PBUnboundedAnyArray(new Sybase.PowerBuilder.PBAny[] {}), true));
    }
    
    [PBFunctionAttribute("getoutlookexepath", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBString getoutlookexepath() {
        return (PBString)(((PBExtObject)io_installation).__invoke_method(new PBString("getoutlookexepath"), new PBUInt((ushort)0), new PBUnboundedAnyArray(new Sybase.PowerBuilder.PBAny[] {}), true));
    }
    
    [PBFunctionAttribute("getrepmanexepath", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBString getrepmanexepath() {
        return (PBString)(((PBExtObject)io_installation).__invoke_method(new PBString("getrepmanexepath"), new PBUInt((ushort)0), new PBUnboundedAnyArray(new Sybase.PowerBuilder.PBAny[] {}), true));
    }
    
    [PBFunctionAttribute("gettemppath", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBString gettemppath() {
        return (PBString)(((PBExtObject)io_installation).__invoke_method(new PBString("gettemppath"), new PBUInt((ushort)0), new PBUnboundedAnyArray(new Sybase.PowerBuilder.PBAny[] {}), true));
    }
    
    [PBFunctionAttribute("getcrmlibrarylist", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBString getcrmlibrarylist() {
        // Reads the value that setcrmlibrarylist writes through the same OLE object.
        return (PBString)(((PBExtObject)io_installation).__invoke_method(new PBString("getcrmlibrarylist"), new PBUInt((ushort)0), new PBUnboundedAnyArray(new Sybase.PowerBuilder.PBAny[] {}), true));
    }
    
    [PBFunctionAttribute("getbasedatapath", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBString getbasedatapath() {
        return (PBString)(((PBExtObject)io_installation).__invoke_method(new PBString("getbasedatapath"), new PBUInt((ushort)0), new PBUnboundedAnyArray(new Sybase.PowerBuilder.PBAny[] {}), true));
    }
    
    /// <summary>
    /// Sends one argument with a count of 1 and discards whatever the OLE call returns.
    /// </summary>
    [PBFunctionAttribute("setcrmlibrarylist", new string[] {"string"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual void setcrmlibrarylist(PBString librarylist) {
        ((PBExtObject)io_installation).__invoke_method(new PBString("setcrmlibrarylist"), new PBUInt((ushort)1), new PBUnboundedAnyArray(new Sybase.PowerBuilder.PBAny[] {librarylist}), true);
    }
    
    [PBFunctionAttribute("getinstallationstring", new string[] {"string"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBString getinstallationstring(PBString id) {
        // Forwards id as the single argument, and the count of 1 must match the array length.
        return (PBString)(((PBExtObject)io_installation).__invoke_method(new PBString("getinstallationstring"), new PBUInt((ushort)1), new PBUnboundedAnyArray(new Sybase.PowerBuilder.PBAny[] {id}), true));
    }
    
    [PBFunctionAttribute("getinstallationstringbyname", new string[] {"string"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBString getinstallationstringbyname(PBString value) {
        PBString returnValue = PBString.DefaultValue;
        // Uses the same one-argument call as getinstallationstring, but passes a name, and routes
        // the result through a local before returning it.
        returnValue = ((PBString)(((PBExtObject)io_installation).__invoke_method(new PBString("getinstallationstringbyname"), new PBUInt((ushort)1), new PBUnboundedAnyArray(new Sybase.PowerBuilder.PBAny[] {value}), true)));
        return returnValue;
    }
    
    [PBEventAttribute("create")]
    public override void create() {
        base.create();
        // constructor fires only after base.create has finished, so any script it runs sees a
        // fully built object.
        TriggerEvent(new PBString("constructor"));
    }
    
    [PBEventAttribute("destroy")]
    public override void destroy() {
        // destructor fires before base.destroy, while the object is still intact.
        TriggerEvent(new PBString("destructor"));
        base.destroy();
    }
    
    public c__n_dotnet_installation() {
        _init();
    }
    
    /// <summary>
    /// A PBAny holding an unbounded any array is turned into a new instance, or null when
    /// FromUnboundedAnyArray returns 0 or less. Any other value is cast directly, which throws on
    /// an unrelated type.
    /// </summary>
    public static explicit operator c__n_dotnet_installation(Sybase.PowerBuilder.PBAny v) {
        if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
            Sybase.PowerBuilder.PBUnboundedAnyArray array = (Sybase.PowerBuilder.PBUnboundedAnyArray)v.Value;
            c__n_dotnet_installation ret = new c__n_dotnet_installation();
            if (ret.FromUnboundedAnyArray(array) > 0) {
                return ret;
            } else {
                return null;
            }
        } else {
            return (c__n_dotnet_installation)v.Value;
        }
    }
}
