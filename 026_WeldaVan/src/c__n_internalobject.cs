/*
 * Keeps two protected references for the object that holds them: an application object and an OLE
 * object. setapplication stores the application and asks it to build its library list. getappobj
 * returns the stored application, and getappname returns its name or an empty string when no valid
 * one is set. The destructor clears both references.
 */
using System.Windows.Forms;
using Sybase.PowerBuilder;
using NetXlib = Sybase.PowerBuilder.Xlib;
using NetXlib2 = Sybase.PowerBuilder.Xlib.Win;

[PBGroup("n_internalobject", PBGroupType.NonVisualObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
partial class c__n_internalobject : PBNonVisualObject 
{
    /// <summary>
    /// The field is typed as PBNonVisualObject, but getappobj casts it to
    /// c__n_internal_application. setapplication stores only that type.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "io_application", null, "n_internalobject", null, null, PBModifier.Protected, "")]
    protected PBNonVisualObject io_application;

    [PBVariable(VariableTypeKind.Instance, "io_dotnetobject", null, "n_internalobject", null, null, PBModifier.Protected, "")]
    protected PBOleObject io_dotnetobject;

    /// <summary>
    /// Together with deactivate, this event is marked PBNoImplement and returns a null long.
    /// </summary>
    [PBEvent("activate")]
    [PBEventToken(PBEventTokens.pbm_component_activate)]
    [PBNoImplement()]
    public virtual PBLong activate()
    {
        return PBLong.NullValue;
    }

    [PBEvent("deactivate")]
    [PBEventToken(PBEventTokens.pbm_component_deactivate)]
    [PBNoImplement()]
    public virtual PBLong deactivate()
    {
        return PBLong.NullValue;
    }

    [PBFunction("getappname", new string[0], PBModifier.Public, PBFunctionType.PublicFunction)]
    public virtual PBString getappname()
    {
        // If no application is set, or the set one is no longer valid, the name falls back to an
        // empty string instead of failing.
        if ((bool) PBSystemFunctions.IsValid(getappobj()))
        {
            return getappobj().getappname();
        }
        return new PBString("");
    }

    [PBFunction("setapplication", new[] {"n_internal_application"}, PBModifier.None, PBFunctionType.PublicFunction)]
    public virtual PBInt setapplication(c__n_internal_application ao_application)
    {
        // The field must be stored before getappobj is called, because getappobj reads it.
        // Reversing the order would call buildlibrarylist on the previous application.
        io_application = ao_application;
        getappobj().buildlibrarylist();
        return new PBInt(1);
    }

    [PBFunction("getappobj", new string[0], PBModifier.None, PBFunctionType.PublicFunction)]
    public virtual c__n_internal_application getappobj()
    {
        return (c__n_internal_application) io_application;
    }

    [PBFunction("setdotnetobject", new[] {"oleobject"}, PBModifier.None, PBFunctionType.PublicFunction)]
    public virtual PBInt setdotnetobject(PBOleObject dotnetobject)
    {
        io_dotnetobject = dotnetobject;
        return new PBInt(1);
    }

    [PBFunction("getdotnetobject", new string[0], PBModifier.None, PBFunctionType.PublicFunction)]
    public virtual PBOleObject getdotnetobject()
    {
        return io_dotnetobject;
    }

    [PBEvent("create")]
    public override void create()
    {
        base.create();
        TriggerEvent(new PBString("constructor"));
    }

    [PBEvent("destroy")]
    public override void destroy()
    {
        // Firing the destructor event first clears both references before the base destroy runs.
        TriggerEvent(new PBString("destructor"));
        base.destroy();
    }

    [PBEvent("destructor")]
    [PBEventToken(PBEventTokens.pbm_destructor)]
    public override PBLong destructor()
    {
        // Setting the fields to null only drops this object's hold on the two objects; it does not
        // destroy them.
        io_application = null;
        io_dotnetobject = null;
        return new PBLong(0);
    }

    public c__n_internalobject()
    {
        _init();
    }

    /// <summary>
    /// An unbounded array fills a new instance, or gives null if filling fails, and any other value
    /// is cast directly.
    /// </summary>
    public static explicit operator c__n_internalobject(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray arr = (PBUnboundedAnyArray)(v.Value);
            c__n_internalobject ent = new c__n_internalobject();

            if (ent.FromUnboundedAnyArray(arr) > 0)
                return ent;
            else
                return null;
        }
        else
        {
            return (c__n_internalobject)v.Value;
        }
    }
}
