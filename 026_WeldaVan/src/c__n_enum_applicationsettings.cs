/*
 * Declares four public static string constants: the section name Preferences and three key names,
 * GhostscriptEnabled, AutoSpellCheckEnabled and AutoOpenRecentRecords. create fires the
 * constructor event after ancestor setup, and destroy fires the destructor event before ancestor
 * teardown. The PBAny conversion unpacks an unbounded any array into a new instance, returning
 * null when that fails, or casts the value directly.
 */
using Sybase.PowerBuilder;

[PBGroup("n_enum_applicationsettings" , PBGroupType.UserObject , "" , @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 pelradex 2. full build\intnlobj.pbl" , null , "dotnetxmlapi")]
[PBAutoInstantiate()]
internal partial class c__n_enum_applicationsettings : PBNonVisualObject
{
    [PBEvent("create")]
    public override void create ()
    {
        base.create();

        this.TriggerEvent(new PBString("constructor"));
    }
    [PBEvent("destroy")]
    public override void destroy ()
    {
        this.TriggerEvent(new PBString("destructor"));

        base.destroy();
    }
    public override object Clone()
    {
        c__n_enum_applicationsettings clone = (c__n_enum_applicationsettings)base.Clone();

        return clone;
    }
    public c__n_enum_applicationsettings()
    {
        this._init();
    }
    /// <summary>
    /// FromUnboundedAnyArray must return more than 0 for the new instance to be kept; otherwise the
    /// caller gets null.
    /// </summary>
    public static explicit operator c__n_enum_applicationsettings(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray anyArray = (PBUnboundedAnyArray)v.Value;
            c__n_enum_applicationsettings instance = new c__n_enum_applicationsettings();
            if (instance.FromUnboundedAnyArray(anyArray) > 0)
            {
                return instance;
            }
            return null;
        }
        return (c__n_enum_applicationsettings)v.Value;
    }

    /// <summary>
    /// Static, so callers read it through the class without an instance. Each value here matches
    /// the initial value text in its PBVariable attribute, and the three key constants below follow
    /// the same pattern.
    /// </summary>
    [PBVariable(VariableTypeKind.VarConst , "section_preferences" , null , "n_enum_applicationsettings" , "Preferences" , typeof(PBString) , PBModifier.Public , "= \"Preferences\"")]

    [PBConstant()]
    public static PBString section_preferences = new PBString("Preferences");


    [PBConstant()] 
    [PBVariable(VariableTypeKind.VarConst , "preferences_ghostscriptenabled" , null , "n_enum_applicationsettings" , "GhostscriptEnabled" , typeof(PBString) , PBModifier.Public , "= \"GhostscriptEnabled\"")]

    public static PBString preferences_ghostscriptenabled = new PBString("GhostscriptEnabled");


    [PBVariable(VariableTypeKind.VarConst , "preferences_autospellcheckenabled" , null , "n_enum_applicationsettings" , "AutoSpellCheckEnabled" , typeof(PBString) , PBModifier.Public , "= \"AutoSpellCheckEnabled\"")]

    [PBConstant()]
    public static PBString preferences_autospellcheckenabled = new PBString("AutoSpellCheckEnabled");


    [PBVariable(VariableTypeKind.VarConst , "preferences_autoopenrecentrecords" , null , "n_enum_applicationsettings" , "AutoOpenRecentRecords" , typeof(PBString) , PBModifier.Public , "= \"AutoOpenRecentRecords\"")]

    [PBConstant()]
    public static PBString preferences_autoopenrecentrecords = new PBString("AutoOpenRecentRecords");
}
