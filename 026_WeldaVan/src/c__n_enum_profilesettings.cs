/*
 * Defines a fixed set of string constants for profile settings as a PowerBuilder non-visual
 * object. The section_ fields carry values such as "Email" or "Logon", and the fields after each
 * one share its prefix, for example section_email followed by email_system, email_addressprefix,
 * email_addresssuffix and email_defaultmailbox. All of the constants are static, so every instance
 * and every caller reads the same values. A static constructor fills them before the type is first
 * used. The remaining members handle the object's create and destroy order, cloning and conversion
 * from a PBAny.
 */
using System.Windows.Forms;
using Sybase.PowerBuilder;
using NetXlib = Sybase.PowerBuilder.Xlib;
using NetXlib2 = Sybase.PowerBuilder.Xlib.Win;

[PBAutoInstantiate]
[PBGroup("n_enum_profilesettings", PBGroupType.NonVisualObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
partial class c__n_enum_profilesettings : PBNonVisualObject 
{
    /// <summary>
    /// The base create runs first, and only then is the constructor event fired, so constructor
    /// handlers see an object whose base part is already set up.
    /// </summary>
    [PBEvent("create")]
    public override void create()
    {
        base.create();
        TriggerEvent(new PBString("constructor"));
    }

    /// <summary>
    /// The destructor event fires before the base teardown so that its handlers still run on a live
    /// object. Swapping the two calls would run them after base.destroy has released the base part.
    /// </summary>
    [PBEvent("destroy")]
    public override void destroy()
    {
        TriggerEvent(new PBString("destructor"));
        base.destroy();
    }

    /// <summary>
    /// The copy itself is made by base.Clone and only cast back to this class here. The static
    /// strings belong to the type, not to an instance, so they are shared rather than copied.
    /// </summary>
    public override object Clone()
    {
        c__n_enum_profilesettings __dest = (c__n_enum_profilesettings) base.Clone();
        return __dest;
    }

    /// <summary>
    /// Every instance is constructed through _init.
    /// </summary>
    public c__n_enum_profilesettings()
    {
        _init();
    }

    /// <summary>
    /// A PBAny holding an unbounded array builds a new instance from that array, and any other
    /// value is cast directly.
    /// </summary>
    public static explicit operator c__n_enum_profilesettings(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray arr = (PBUnboundedAnyArray)(v.Value);
            c__n_enum_profilesettings ent = new c__n_enum_profilesettings();

            // Only a result greater than zero counts as success. A result of zero or less gives
            // null instead of a partly filled object.
            if (ent.FromUnboundedAnyArray(arr) > 0)
                return ent;
            else
                return null;
        }
        else
        {
            // Under C# cast rules a null Value gives null, and a Value of any other type throws
            // InvalidCastException.
            return (c__n_enum_profilesettings)v.Value;
        }
    }

    /// <summary>
    /// C# runs this once, before the type's static fields are first read or an instance is created,
    /// so no caller sees an unset constant. Each value matches the initial-value text in the
    /// field's PBVariable attribute.
    /// </summary>
    static c__n_enum_profilesettings()
    {
        section_accountsystem = new PBString("Account System");
        // accountsystem_system and email_system both hold "System", so the two keys can only be
        // told apart by the section they are read under.
        accountsystem_system = new PBString("System");
        accountsystem_company = new PBString("Company");
        section_advancedsearches = new PBString("Advanced Searches");
        advancedsearches_defaultdirectory = new PBString("DefaultDirectory");
        section_email = new PBString("Email");
        email_system = new PBString("System");
        email_addressprefix = new PBString("Address Prefix");
        email_addresssuffix = new PBString("Address Suffix");
        email_defaultmailbox = new PBString("Default Mailbox");
        section_security = new PBString("Security");
        security_protocols = new PBString("Protocols");
        section_docs = new PBString("Docs");
        docs_externaldocsdir = new PBString("External Docs Dir");
        section_logon = new PBString("Logon");
        logon_defaultoffline = new PBString("DefaultOffline");
        logon_userid = new PBString("User Id");
        section_remote = new PBString("Remote");
        remote_autosynchopen = new PBString("AutoSynchOpen");
        remote_autosynchclose = new PBString("AutoSynchClose");
        section_donodisplay = new PBString("DoNotDisplay");
        donotdisplay_rightclickclose = new PBString("RightClickClose");
    }

    /// <summary>
    /// PBVariable records the PowerBuilder name and initial text, and PBConstant marks the field as
    /// a constant. Its value comes only from the static constructor above.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "section_accountsystem", null, "n_enum_profilesettings", "Account System", typeof(PBString), PBModifier.None, "= \"Account System\"")]
    [PBConstant()]
    public static PBString section_accountsystem;

    [PBConstant()]
    [PBVariable(VariableTypeKind.Instance, "accountsystem_system", null, "n_enum_profilesettings", "System", typeof(PBString), PBModifier.None, "= \"System\"")]
    public static PBString accountsystem_system;

    [PBVariable(VariableTypeKind.Instance, "accountsystem_company", null, "n_enum_profilesettings", "Company", typeof(PBString), PBModifier.None, "= \"Company\"")]
    [PBConstant()]
    public static PBString accountsystem_company;

    [PBVariable(VariableTypeKind.Instance, "section_advancedsearches", null, "n_enum_profilesettings", "Advanced Searches", typeof(PBString), PBModifier.None, "= \"Advanced Searches\"")]
    [PBConstant()]
    public static PBString section_advancedsearches;

    [PBVariable(VariableTypeKind.Instance, "advancedsearches_defaultdirectory", null, "n_enum_profilesettings", "DefaultDirectory", typeof(PBString), PBModifier.None, "= \"DefaultDirectory\"")]
    [PBConstant()]
    public static PBString advancedsearches_defaultdirectory;

    [PBVariable(VariableTypeKind.Instance, "section_email", null, "n_enum_profilesettings", "Email", typeof(PBString), PBModifier.None, "= \"Email\"")]
    [PBConstant()]
    public static PBString section_email;

    [PBVariable(VariableTypeKind.Instance, "email_system", null, "n_enum_profilesettings", "System", typeof(PBString), PBModifier.None, "= \"System\"")]
    [PBConstant()]
    public static PBString email_system;

    [PBConstant()]
    [PBVariable(VariableTypeKind.Instance, "email_addressprefix", null, "n_enum_profilesettings", "Address Prefix", typeof(PBString), PBModifier.None, "= \"Address Prefix\"")]
    public static PBString email_addressprefix;

    [PBVariable(VariableTypeKind.Instance, "email_addresssuffix", null, "n_enum_profilesettings", "Address Suffix", typeof(PBString), PBModifier.None, "= \"Address Suffix\"")]
    [PBConstant()]
    public static PBString email_addresssuffix;

    [PBConstant()]
    [PBVariable(VariableTypeKind.Instance, "email_defaultmailbox", null, "n_enum_profilesettings", "Default Mailbox", typeof(PBString), PBModifier.None, "= \"Default Mailbox\"")]
    public static PBString email_defaultmailbox;

    [PBVariable(VariableTypeKind.Instance, "section_security", null, "n_enum_profilesettings", "Security", typeof(PBString), PBModifier.None, "= \"Security\"")]
    [PBConstant()]
    public static PBString section_security;

    [PBConstant()]
    [PBVariable(VariableTypeKind.Instance, "security_protocols", null, "n_enum_profilesettings", "Protocols", typeof(PBString), PBModifier.None, "= \"Protocols\"")]
    public static PBString security_protocols;

    [PBVariable(VariableTypeKind.Instance, "section_docs", null, "n_enum_profilesettings", "Docs", typeof(PBString), PBModifier.None, "= \"Docs\"")]
    [PBConstant()]
    public static PBString section_docs;

    [PBVariable(VariableTypeKind.Instance, "docs_externaldocsdir", null, "n_enum_profilesettings", "External Docs Dir", typeof(PBString), PBModifier.None, "= \"External Docs Dir\"")]
    [PBConstant()]
    public static PBString docs_externaldocsdir;

    [PBVariable(VariableTypeKind.Instance, "section_logon", null, "n_enum_profilesettings", "Logon", typeof(PBString), PBModifier.None, "= \"Logon\"")]
    [PBConstant()]
    public static PBString section_logon;

    [PBVariable(VariableTypeKind.Instance, "logon_defaultoffline", null, "n_enum_profilesettings", "DefaultOffline", typeof(PBString), PBModifier.None, "= \"DefaultOffline\"")]
    [PBConstant()]
    public static PBString logon_defaultoffline;

    [PBConstant()]
    [PBVariable(VariableTypeKind.Instance, "logon_userid", null, "n_enum_profilesettings", "User Id", typeof(PBString), PBModifier.None, "= \"User Id\"")]
    public static PBString logon_userid;

    /// <summary>
    /// Holds "Remote", the group for remote_autosynchopen and remote_autosynchclose below.
    /// </summary>
    [PBConstant()]
    public static PBString section_remote;

    [PBVariable(VariableTypeKind.Instance, "remote_autosynchopen", null, "n_enum_profilesettings", "AutoSynchOpen", typeof(PBString), PBModifier.None, "= \"AutoSynchOpen\"")]
    [PBConstant()]
    public static PBString remote_autosynchopen;

    [PBVariable(VariableTypeKind.Instance, "remote_autosynchclose", null, "n_enum_profilesettings", "AutoSynchClose", typeof(PBString), PBModifier.None, "= \"AutoSynchClose\"")]
    [PBConstant()]
    public static PBString remote_autosynchclose;

    /// <summary>
    /// The field name section_donodisplay differs in spelling from its value "DoNotDisplay", and
    /// donotdisplay_rightclickclose shares the value's prefix.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "section_donodisplay", null, "n_enum_profilesettings", "DoNotDisplay", typeof(PBString), PBModifier.None, "= \"DoNotDisplay\"")]
    [PBConstant()]
    public static PBString section_donodisplay;

    [PBVariable(VariableTypeKind.Instance, "donotdisplay_rightclickclose", null, "n_enum_profilesettings", "RightClickClose", typeof(PBString), PBModifier.None, "= \"RightClickClose\"")]
    [PBConstant()]
    public static PBString donotdisplay_rightclickclose;
}
