/*
 * Exposes an internal application object through a public facade: almost every method of the base
 * facade fetches that object with getinternalapplication() and forwards the call, handing back its
 * result unchanged. Two subclasses differ in how the internal object is set up when they are
 * constructed. The shared variant creates one only when no valid one is reachable, while the
 * threadsafe variant always creates its own, flags it threadsafe, sets its error mode and destroys
 * it in its destructor. A list data-object facade forwards retrieval, criteria, sort and limit
 * calls to an internal list object obtained by casting the base internal object. Every forwarded
 * call needs the constructor to have installed the internal application first.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

[PBGroup("n_comapp", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
partial class c__n_comapp : c__n_comobj
{
    /// <summary>
    /// Holds the internal application instance that a subclass constructor creates and passes to
    /// setinternalapplication; the threadsafe destructor destroys it when it is still valid.
    /// </summary>
    [PBVariable((VariableTypeKind)2, "io_internalapp_pointer", (string)null, "n_comapp", (object)null, (Type)null, (PBModifier)1, "")]
    protected c__n_internal_application io_internalapp_pointer;

    [PBFunction("setuserid", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt setuserid(PBString userid)
    {
        // Pure pass-through: the status code comes from the internal application, so its meaning
        // is defined there.
        return getinternalapplication().setuserid(userid);
    }

    [PBFunction("getuserid", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString getuserid()
    {
        return getinternalapplication().getuserid();
    }

    [PBFunction("setpassword", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt setpassword(PBString password)
    {
        return getinternalapplication().setpassword(password);
    }

    [PBFunction("setprofile", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt setprofile(PBString profilename)
    {
        // The public name is setprofile, but it forwards to setprofilename on the internal object;
        // getprofile below mirrors this with getprofilename.
        return getinternalapplication().setprofilename(profilename);
    }

    [PBFunction("initialise", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt initialise()
    {
        try
        {
            // The inner catches turn the three .NET exception kinds into runtime error codes 0, 1
            // and 2 through PBRuntimeError.Throw. The throw that follows each one means no catch
            // block falls through, which C# requires because the method must return a value.
            try
            {
                return getinternalapplication().initialise();
            }
            catch (DivideByZeroException)
            {
                PBRuntimeError.Throw((RuntimeErrorCode)0);
                throw new Exception();
            }
            catch (NullReferenceException)
            {
                PBRuntimeError.Throw((RuntimeErrorCode)1);
                throw new Exception();
            }
            catch (IndexOutOfRangeException)
            {
                PBRuntimeError.Throw((RuntimeErrorCode)2);
                throw new Exception();
            }
        }
        catch (PBThrowableE)
        {
            return new PBInt(-1);
        }
    }

    [PBFunction("isconnected", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBBoolean isconnected()
    {
        return getinternalapplication().isconnected();
    }

    [PBFunction("locklogin", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt locklogin()
    {
        // Always passes true, so this facade can lock the login but offers no call that unlocks
        // it.
        return getinternalapplication().setlocklogin(new PBBoolean(true));
    }

    [PBFunction("setapplicationid", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt setapplicationid(PBString applicationid)
    {
        return getinternalapplication().setapplicationid(applicationid);
    }

    [PBFunction("setdeveloperid", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt setdeveloperid(PBString developerid)
    {
        return getinternalapplication().setdeveloperid(developerid);
    }

    [PBFunction("getprofile", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString getprofile()
    {
        return getinternalapplication().getprofilename();
    }

    [PBFunction("getpassword", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString getpassword()
    {
        return getinternalapplication().getpassword();
    }

    [PBFunction("getaccountsconnected", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBBoolean getaccountsconnected()
    {
        return getinternalapplication().getaccountsconnected();
    }

    [PBFunction("setaccountscompany", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt setaccountscompany(PBString accountscompany)
    {
        return this.getinternalapplication().setaccountscompany(accountscompany);
    }

    [PBFunction("getaccountscompany", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString getaccountscompany()
    {
        return this.getinternalapplication().getaccountscompany();
    }

    [PBFunction("getinternalapplicationobj", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual c__n_internal_application getinternalapplicationobj()
    {
        return getinternalapplication();
    }

    [PBFunction("disconnectxmlapi", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt disconnectxmlapi()
    {
        // Closes the system connection only when the internal application reports a connection.
        // Otherwise it returns 0 without touching the connection manager, so calling it twice is
        // harmless.
        if ((bool)getinternalapplication().isconnected())
        {
            return getinternalapplication().getconnectionmanager().closesystemconnection();
        }
        return new PBInt(0);
    }

    [PBFunction("getmajorversion", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt getmajorversion()
    {
        // Major version is the code version divided by 100 and then converted to an integer. For
        // example, a code version of 1234 gives 12.34, which becomes 12.
        return (PBInt)((PBDouble)getinternalapplication().getversionmanager()
            .getcodeversion() / (PBDouble)new PBInt(100));
    }

    [PBFunction("getminorversion", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt getminorversion()
    {
        // Minor version is the remainder after dividing by 100. For a code version of 1234 this is
        // Mod(1234, 100) = 34, so major and minor together split the same number.
        return (PBInt)PBSystemFunctions.Mod((PBDouble)getinternalapplication().getversionmanager()
            .getcodeversion(), (PBDouble)new PBInt(100));
    }

    [PBFunction("getpatchversion", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt getpatchversion()
    {
        // The patch number comes from its own getter on the version manager and is not derived
        // from the code version.
        return getinternalapplication().getversionmanager().getcodepatch();
    }

    [PBFunction("getinitialthreadsafe", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBBoolean getinitialthreadsafe()
    {
        // The base facade reports false; the threadsafe subclass overrides this to return true.
        return new PBBoolean(false);
    }

    [PBFunction("getebfversion", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt getebfversion()
    {
        return getinternalapplication().getversionmanager().getebfebf();
    }

    [PBFunction("getsystemoption", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString getsystemoption(PBString option)
    {
        return getinternalapplication().getsystemoption(option);
    }

    [PBFunction("getdbxmlapiversion", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString getdbxmlapiversion()
    {
        return getinternalapplication().getdbxmlapiversion();
    }

    [PBFunction("getsystemoption", new string[] { "string", "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString getsystemoption(PBString option, PBString opco)
    {
        return getinternalapplication().getsystemoption(option, opco);
    }

    [PBFunction("getobjectfactory", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual c__n_com_objectfactory getobjectfactory()
    {
        return getinternalapplication().getobjectfactory();
    }

    [PBFunction("getxmlapicodeversion", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString getxmlapicodeversion()
    {
        return getinternalapplication().getversionmanager().getxmlapiversionstring();
    }

    [PBFunction("initialiseusingsts", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBLong initialiseusingsts(PBString as_connectionname)
    {
        try
        {
            // Uses the same exception translation as initialise. The internal result is widened to
            // PBLong, and a PBThrowableE is reported as -1.
            try
            {
                return (PBLong)getinternalapplication().initialiseusingsts(as_connectionname);
            }
            catch (DivideByZeroException)
            {
                PBRuntimeError.Throw((RuntimeErrorCode)0);
                throw new Exception();
            }
            catch (NullReferenceException)
            {
                PBRuntimeError.Throw((RuntimeErrorCode)1);
                throw new Exception();
            }
            catch (IndexOutOfRangeException)
            {
                PBRuntimeError.Throw((RuntimeErrorCode)2);
                throw new Exception();
            }
        }
        catch (PBThrowableE)
        {
            return (PBLong)new PBInt(-1);
        }
    }

    [PBFunction("setconnectionstring", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBLong setconnectionstring(PBString as_connectionstring)
    {
        return getinternalapplication().setconnectionstring(as_connectionstring);
    }

    [PBFunction("getconnectionstring", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString getconnectionstring()
    {
        // Goes through getinternalapplicationobj instead of calling getinternalapplication
        // directly. The result is the same unless a subclass overrides getinternalapplicationobj.
        return getinternalapplicationobj().getconnectionstring();
    }

    [PBFunction("getlasterrortext", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString getlasterrortext()
    {
        return getinternalapplication().getlasterrortext();
    }

    [PBFunction("setpbdpath", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt setpbdpath(PBString as_pbdpath)
    {
        return getinternalapplication().setpbdpath(as_pbdpath);
    }

    [PBFunction("getpbdpath", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString getpbdpath()
    {
        return getinternalapplication().getpbdpath();
    }

    [PBFunction("setappobjectid", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt setappobjectid(PBString appobjectid)
    {
        // The parameter is passed by ref to the internal method, but it is this method's own
        // by-value copy. Any change the internal method makes to it does not reach this method's
        // caller.
        return getinternalapplicationobj().setappobjectid(ref appobjectid);
    }

    /// <summary>
    /// The create and destroy events only chain to the ancestor; instance setup happens in the
    /// constructor events of the subclasses.
    /// </summary>
    [PBEvent("create")]
    public override void create()
    {
        base.create();
    }

    [PBEvent("destroy")]
    public override void destroy()
    {
        base.destroy();
    }

    /// <summary>
    /// Starts false. Each subclass constructor sets it to true when it creates the internal
    /// application itself.
    /// </summary>
    [PBVariable((VariableTypeKind)2, "ib_internalappcreator", (string)null, "n_comapp", (object)false, typeof(PBBoolean), (PBModifier)1, "= false")]
    protected PBBoolean ib_internalappcreator = new PBBoolean(false);

    /// <summary>
    /// Starts false. The shared constructor keeps it false and the threadsafe constructor sets it
    /// true before passing it to setthreadsafe on the new internal object.
    /// </summary>
    [PBVariable((VariableTypeKind)2, "ib_threadsafe", (string)null, "n_comapp", (object)false, typeof(PBBoolean), (PBModifier)1, "= false")]
    protected PBBoolean ib_threadsafe = new PBBoolean(false);

    public c__n_comapp()
    {
        this._init();
    }

    /// <summary>
    /// When the PBAny wraps an unbounded any array, a fresh instance is filled from that array and
    /// returned only if FromUnboundedAnyArray reports a positive count; zero or less gives null.
    /// Any other value is cast directly, so a null value yields null and a value of an unrelated
    /// type raises InvalidCastException.
    /// </summary>
    public static explicit operator c__n_comapp(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray array = (PBUnboundedAnyArray)v.Value;
            c__n_comapp c__n_comapp = new c__n_comapp();
            if (c__n_comapp.FromUnboundedAnyArray(array) > 0)
            {
                return c__n_comapp;
            }
            return null;
        }
        return (c__n_comapp)v.Value;
    }
}

[PBGroup("n_comapp_shared", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
partial class c__n_comapp_shared : c__n_comapp
{
    [PBEvent("create")]
    public override void create()
    {
        base.create();
    }

    [PBEvent("destroy")]
    public override void destroy()
    {
        base.destroy();
    }

    [PBEventToken((PBEventTokens)76)]
    [PBEvent("constructor")]
    public override PBLong constructor()
    {
        // The ancestor constructor runs first, so anything it sets up is visible to the IsValid
        // check below.
        base.constructor();
        ib_threadsafe = new PBBoolean(false);
        // Creates an internal application only when none is valid yet, so an instance that is
        // already reachable is reused rather than replaced.
        if (!(bool)PBSystemFunctions.IsValid((PBPowerObject)getinternalapplication()))
        {
            io_internalapp_pointer = (c__n_internal_application)base.CreateInstance(typeof(c__n_internal_application), new object[0]);
            // The thread-safety flag is set before setinternalapplication installs the object, so
            // it is configured before any forwarded call can reach it.
            io_internalapp_pointer.setthreadsafe(ib_threadsafe);
            setinternalapplication(io_internalapp_pointer);
            ib_internalappcreator = new PBBoolean(true);
            // Reads the profile through the newly installed internal application; the returned
            // value is not kept.
            getprofile();
        }
        // Always reports 0, even when an existing internal application was reused.
        return new PBLong(0);
    }

    public c__n_comapp_shared()
    {
        this._init();
    }

    public static explicit operator c__n_comapp_shared(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray array = (PBUnboundedAnyArray)v.Value;
            c__n_comapp_shared c__n_comapp_shared = new c__n_comapp_shared();
            if (c__n_comapp_shared.FromUnboundedAnyArray(array) > 0)
            {
                return c__n_comapp_shared;
            }
            return null;
        }
        return (c__n_comapp_shared)v.Value;
    }
}

[PBFieldInfoCollection(new object[] { "ib_threadsafe", true, typeof(PBBoolean) })]
[PBGroup("n_comapp_threadsafe", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
partial class c__n_comapp_threadsafe : c__n_comapp
{
    [PBFunction("getinitialthreadsafe", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public override PBBoolean getinitialthreadsafe()
    {
        // Reports true, in contrast to false in the base facade.
        return new PBBoolean(true);
    }

    [PBFunction("gettransaction", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual c__n_tr gettransaction()
    {
        // Only this variant exposes the system connection object, through a transaction accessor.
        return getinternalapplication().getsystemconnection();
    }

    [PBEvent("create")]
    public override void create()
    {
        base.create();
    }

    [PBEvent("destroy")]
    public override void destroy()
    {
        base.destroy();
    }

    [PBEventToken((PBEventTokens)76)]
    [PBEvent("constructor")]
    public override PBLong constructor()
    {
        base.constructor();
        ib_threadsafe = new PBBoolean(true);
        // Unlike the shared variant there is no IsValid check: a new internal application is
        // always created, and any one installed earlier is replaced by setinternalapplication.
        io_internalapp_pointer = (c__n_internal_application)base.CreateInstance(typeof(c__n_internal_application), new object[0]);
        io_internalapp_pointer.setthreadsafe(ib_threadsafe);
        setinternalapplication(io_internalapp_pointer);
        ib_internalappcreator = new PBBoolean(true);
        getprofile();
        // Must come after setinternalapplication, because getinternalapplicationobj reads the
        // object back through getinternalapplication. The error mode is set to 4 on that object's
        // error handler.
        getinternalapplicationobj().geterror().setmode((PBLong)(PBInt)4);
        return new PBLong(0);
    }

    [PBEventToken((PBEventTokens)168)]
    [PBEvent("destructor")]
    public override PBLong destructor()
    {
        // The ancestor destructor runs before the cleanup below. Each DestroyObject call is
        // guarded by IsValid, so an object that is missing or already destroyed is skipped.
        base.destructor();
        if ((bool)PBSystemFunctions.IsValid((PBPowerObject)io_internal_application_threadsafe))
        {
            ((IPBSession)PBSession.CurrentSession).DestroyObject(io_internal_application_threadsafe);
        }
        if ((bool)PBSystemFunctions.IsValid((PBPowerObject)io_internalapp_pointer))
        {
            ((IPBSession)PBSession.CurrentSession).DestroyObject(io_internalapp_pointer);
        }
        return new PBLong(0);
    }

    public c__n_comapp_threadsafe()
    {
        this._init();
    }

    public static explicit operator c__n_comapp_threadsafe(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray array = (PBUnboundedAnyArray)v.Value;
            c__n_comapp_threadsafe c__n_comapp_threadsafe = new c__n_comapp_threadsafe();
            if (c__n_comapp_threadsafe.FromUnboundedAnyArray(array) > 0)
            {
                return c__n_comapp_threadsafe;
            }
            return null;
        }
        return (c__n_comapp_threadsafe)v.Value;
    }
}

[PBGroup("n_comdataobj_list", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
partial class c__n_comdataobj_list : c__n_comdataobj
{
    [PBFunction("getinternaldataobjlist", new string[] { }, (PBModifier)1, (PBFunctionType)4)]
    public virtual c__n_internaldataobj_list getinternaldataobjlist()
    {
        // Relies on the base internal object being a list object; every list-specific call below
        // goes through this cast.
        return (c__n_internaldataobj_list)getbaseinternalobject();
    }

    [PBFunction("retrieve", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBLong retrieve()
    {
        // The row count or status comes straight from the internal list's retrieve.
        return getinternaldataobjlist().retrieve();
    }

    [PBFunction("addselectcriteria", new string[] { "string", "string", "integer" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBLong addselectcriteria(PBString field, PBString value, PBInt matchtype)
    {
        // The internal result is converted to PBLong so this facade's signature stays fixed
        // whatever type the internal method returns.
        return (PBLong)getinternaldataobjlist().addselectcriteria(field, value, matchtype);
    }

    [PBFunction("addselectcriteriasql", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBLong addselectcriteriasql(PBString sql)
    {
        return (PBLong)getinternaldataobjlist().addselectcriteriasql(sql);
    }

    [PBFunction("clearselectcriteria", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBLong clearselectcriteria()
    {
        // Clears the criteria added through addselectcriteria and addselectcriteriasql before a
        // new retrieve is built.
        return (PBLong)getinternaldataobjlist().clearselectcriteria();
    }

    [PBFunction("getsqlselect", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString getsqlselect()
    {
        // This accessor and the three after it use getinternaldataobj rather than the list
        // accessor, so they work on whatever internal data object the base class supplies.
        return getinternaldataobj().getsqlselect();
    }

    [PBFunction("setsqlselect", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt setsqlselect(PBString sql)
    {
        return getinternaldataobj().setsqlselect(sql);
    }

    [PBFunction("getfilter", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString getfilter()
    {
        return getinternaldataobj().getfilter();
    }

    [PBFunction("setfilter", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt setfilter(PBString filter)
    {
        return getinternaldataobj().setfilter(filter);
    }

    [PBFunction("buildquicksearchsql", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString buildquicksearchsql(PBString searchtext)
    {
        // Returns only the SQL text built from the search text; retrievequicksearch is the call
        // that actually retrieves.
        return getinternaldataobjlist().buildquicksearchsql(searchtext);
    }

    [PBFunction("builddefaultexclusionsql", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBString builddefaultexclusionsql()
    {
        return getinternaldataobjlist().builddefaultexclusionsql();
    }

    [PBFunction("retrievequicksearch", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBLong retrievequicksearch(PBString searchtext)
    {
        return getinternaldataobjlist().retrievequicksearch(searchtext);
    }

    [PBFunction("setsort", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt setsort(PBString sort)
    {
        // The internal result is narrowed to PBInt to match this facade's integer return type.
        return (PBInt)getinternaldataobjlist().setsort(sort);
    }

    [PBFunction("setsqlsort", new string[] { "string", "boolean" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt setsqlsort(PBString sort, PBBoolean cleardefaultsort)
    {
        // cleardefaultsort is passed through unchanged, so the internal list decides whether the
        // new sort replaces a default sort.
        return (PBInt)getinternaldataobjlist().setsqlsort(sort, cleardefaultsort);
    }

    [PBFunction("setretrievelimit", new string[] { "long", "long" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt setretrievelimit(PBLong top, PBLong start)
    {
        // Arguments keep their order: top, meaning the row limit, first, then the start position.
        return (PBInt)getinternaldataobjlist().setretrievelimit(top, start);
    }

    [PBFunction("setretrievemethod", new string[] { "integer" }, (PBModifier)0, (PBFunctionType)4)]
    public virtual PBInt setretrievemethod(PBInt retrievetype)
    {
        return getinternaldataobjlist().setretrievemethod(retrievetype);
    }

    [PBEvent("create")]
    public override void create()
    {
        base.create();
    }

    [PBEvent("destroy")]
    public override void destroy()
    {
        base.destroy();
    }

    public c__n_comdataobj_list()
    {
        this._init();
    }

    public static explicit operator c__n_comdataobj_list(PBAny v)
    {
        // Same conversion rule as the other facades: array contents populate a new instance, which
        // is returned only on a positive count, and any other value is cast directly.
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray array = (PBUnboundedAnyArray)v.Value;
            c__n_comdataobj_list c__n_comdataobj_list = new c__n_comdataobj_list();
            if (c__n_comdataobj_list.FromUnboundedAnyArray(array) > 0)
            {
                return c__n_comdataobj_list;
            }
            return null;
        }
        return (c__n_comdataobj_list)v.Value;
    }
}
