/*
 * Wraps a COM profile object, created from a ProgID string, behind typed get and set calls for two
 * stores: plain profile settings and database settings keyed by the current publisher. Every
 * accessor goes through getdotnetprofile, which connects io_profile on first use, so callers need
 * not call initialise first. Boolean and long values are turned into strings before crossing the
 * COM boundary and parsed back on reads, with booleans stored as "1" or "0". The publisher name is
 * fetched once from the COM object and cached in is_currentpublisher. The destructor releases the
 * COM object when this object is destroyed.
 */
using Sybase.PowerBuilder;

[PBGroup("n_dotnet_profile", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
partial class c__n_dotnet_profile : Sybase.PowerBuilder.PBNonVisualObject {
    /// <summary>
    /// The connected COM object shared by every method; it stays unset until initialise runs and is
    /// released in the destructor.
    /// </summary>
    [PBVariable(VariableTypeKind.InstanceVariable, "io_profile", null, "n_dotnet_profile", null, null, PBModifier.Protected, "")]
    protected Sybase.PowerBuilder.PBOleObject io_profile;
    /// <summary>
    /// Returns 1 at once when io_profile is already valid, so repeated calls do not reconnect.
    /// Otherwise it creates a new OLE object and returns the result of connectToNewObject, which in
    /// PowerBuilder is 0 on success and negative on failure.
    /// </summary>
    [PBFunction("initialise", new string[]{}, PBModifier.Public, PBFunctionType.Function)]
    public virtual Sybase.PowerBuilder.PBInt initialise() {
        Sybase.PowerBuilder.PBInt ReturnValue = Sybase.PowerBuilder.PBInt.DefaultValue;
        if (Sybase.PowerBuilder.PBSystemFunctions.IsValid(io_profile)) {
            return new PBInt(1);
        }
        io_profile = (PBOleObject)CreateInstance(typeof(PBOleObject), new object[0]);
        ReturnValue = io_profile.connectToNewObject(new PBString(@"WeldaVan.AppProfile"));
        return ReturnValue;
    }
    /// <summary>
    /// Lazy accessor used by every other method. It calls initialise only when io_profile is not
    /// valid and returns io_profile whatever initialise reported, so a failed connection shows up
    /// at the caller's later method invocation.
    /// </summary>
    [PBFunction("getdotnetprofile", new string[]{}, PBModifier.Public, PBFunctionType.Function)]
    public virtual Sybase.PowerBuilder.PBOleObject getdotnetprofile() {
        if (! Sybase.PowerBuilder.PBSystemFunctions.IsValid(io_profile)) {
            initialise();
        }
        return io_profile;
    }
    /// <summary>
    /// Forwards the three strings unchanged to the COM method of the same name; no publisher is
    /// passed, unlike the database setters.
    /// </summary>
    [PBFunction("setprofilesetting", new string[]{"string","string","string"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual void setprofilesetting(Sybase.PowerBuilder.PBString sectionname, Sybase.PowerBuilder.PBString settingname, Sybase.PowerBuilder.PBString settingvalue) {
        PBOleObject ole_profile = null;
        ole_profile = getdotnetprofile();
        ole_profile.__invoke_method(new PBString(@"setprofilesetting"), new PBUInt(3), new PBUnboundedAnyArray(new PBAny[]{sectionname,settingname,settingvalue}), PBBoolean.True);
    }
    /// <summary>
    /// Writes true as "1" and false as "0", matching the only form the boolean getters read back as
    /// true.
    /// </summary>
    [PBFunction("setprofilesetting", new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual void setprofilesetting(Sybase.PowerBuilder.PBString sectionname, Sybase.PowerBuilder.PBString settingname, Sybase.PowerBuilder.PBBoolean settingvalue) {
        Sybase.PowerBuilder.PBString ls_settingvalue = Sybase.PowerBuilder.PBString.DefaultValue;
        PBOleObject ole_profile = null;
        if (settingvalue) {
            ls_settingvalue = new PBString(@"1");
        }
        else {
            ls_settingvalue = new PBString(@"0");
        }
        ole_profile = getdotnetprofile();
        ole_profile.__invoke_method(new PBString(@"setprofilesetting"), new PBUInt(3), new PBUnboundedAnyArray(new PBAny[]{sectionname,settingname,ls_settingvalue}), PBBoolean.True);
    }
    /// <summary>
    /// The long is sent as its string form, e.g. 42 becomes "42", and the long getter parses it
    /// back with Long.
    /// </summary>
    [PBFunction("setprofilesetting", new string[]{"string","string","long"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual void setprofilesetting(Sybase.PowerBuilder.PBString sectionname, Sybase.PowerBuilder.PBString settingname, Sybase.PowerBuilder.PBLong settingvalue) {
        PBOleObject ole_profile = null;
        ole_profile = getdotnetprofile();
        ole_profile.__invoke_method(new PBString(@"setprofilesetting"), new PBUInt(3), new PBUnboundedAnyArray(new PBAny[]{sectionname,settingname,PBSystemFunctions.String(settingvalue)}), PBBoolean.True);
    }
    /// <summary>
    /// The default string goes to the COM object, which decides what to return when the setting is
    /// absent; the result is cast straight to PBString.
    /// </summary>
    [PBFunction("getprofilesetting", new string[]{"string","string","string"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual Sybase.PowerBuilder.PBString getprofilesetting(Sybase.PowerBuilder.PBString sectionname, Sybase.PowerBuilder.PBString settingname, Sybase.PowerBuilder.PBString defaultvalue) {
        PBOleObject ole_profile = null;
        ole_profile = getdotnetprofile();
        return (Sybase.PowerBuilder.PBString)ole_profile.__invoke_method(new PBString(@"getprofilesetting"), new PBUInt(3), new PBUnboundedAnyArray(new PBAny[]{sectionname,settingname,defaultvalue}), PBBoolean.True);
    }
    /// <summary>
    /// Database calls take four arguments, with the cached publisher name placed before section,
    /// setting and default.
    /// </summary>
    [PBFunction("getdatabasesetting", new string[]{"string","string","string"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual Sybase.PowerBuilder.PBString getdatabasesetting(Sybase.PowerBuilder.PBString sectionname, Sybase.PowerBuilder.PBString settingname, Sybase.PowerBuilder.PBString defaultvalue) {
        PBOleObject ole_profile = null;
        ole_profile = getdotnetprofile();
        return (Sybase.PowerBuilder.PBString)ole_profile.__invoke_method(new PBString(@"getdatabasesetting"), new PBUInt(4), new PBUnboundedAnyArray(new PBAny[]{getcurrentpublisher(),sectionname,settingname,defaultvalue}), PBBoolean.True);
    }
    /// <summary>
    /// Queries the COM object only while the cache is null or blank after trimming, so a publisher
    /// that comes back blank is asked for again on the next call.
    /// </summary>
    [PBFunction("getcurrentpublisher", new string[]{}, PBModifier.Public, PBFunctionType.Function)]
    public virtual Sybase.PowerBuilder.PBString getcurrentpublisher() {
        if (Sybase.PowerBuilder.PBSystemFunctions.IsNull(is_currentpublisher) || Sybase.PowerBuilder.PBSystemFunctions.Trim(is_currentpublisher) == new PBString(@"")) {
            is_currentpublisher = (Sybase.PowerBuilder.PBString)getdotnetprofile().__invoke_method(new PBString(@"getcurrentpublisher"), new PBUInt(0), new PBUnboundedAnyArray(new PBAny[]{}), PBBoolean.True);
        }
        return is_currentpublisher;
    }
    /// <summary>
    /// The default is encoded as "1" or "0" and sent along, and the reply is reused in the same
    /// variable. Only an exact "1" maps to true; "0", "true", "Y" or any other text returns false.
    /// </summary>
    [PBFunction("getdatabasesetting", new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual Sybase.PowerBuilder.PBBoolean getdatabasesetting(Sybase.PowerBuilder.PBString sectionname, Sybase.PowerBuilder.PBString settingname, Sybase.PowerBuilder.PBBoolean defaultvalue) {
        Sybase.PowerBuilder.PBString ls_defaultvalue = Sybase.PowerBuilder.PBString.DefaultValue;
        PBOleObject ole_profile = null;
        if (defaultvalue) {
            ls_defaultvalue = new PBString(@"1");
        }
        else {
            ls_defaultvalue = new PBString(@"0");
        }
        ole_profile = getdotnetprofile();
        ls_defaultvalue = (Sybase.PowerBuilder.PBString)ole_profile.__invoke_method(new PBString(@"getdatabasesetting"), new PBUInt(4), new PBUnboundedAnyArray(new PBAny[]{getcurrentpublisher(),sectionname,settingname,ls_defaultvalue}), PBBoolean.True);
        if (ls_defaultvalue == new PBString(@"1")) {
            return new PBBoolean(true);
        }
        else {
            return new PBBoolean(false);
        }
    }
    /// <summary>
    /// The default travels as a string, e.g. 5 as "5", and the reply passes through PBAny into
    /// Long; in PowerBuilder, Long returns 0 for text that is not a valid number.
    /// </summary>
    [PBFunction("getdatabasesetting", new string[]{"string","string","long"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual Sybase.PowerBuilder.PBLong getdatabasesetting(Sybase.PowerBuilder.PBString sectionname, Sybase.PowerBuilder.PBString settingname, Sybase.PowerBuilder.PBLong defaultvalue) {
        PBOleObject ole_profile = null;
        ole_profile = getdotnetprofile();
        return PBSystemFunctions.Long((Sybase.PowerBuilder.PBAny)ole_profile.__invoke_method(new PBString(@"getdatabasesetting"), new PBUInt(4), new PBUnboundedAnyArray(new PBAny[]{getcurrentpublisher(),sectionname,settingname,PBSystemFunctions.String(defaultvalue)}), PBBoolean.True));
    }
    /// <summary>
    /// Same encoding as the database variant: a default of true is sent as "1", and the stored
    /// value is true only if it equals "1" exactly.
    /// </summary>
    [PBFunction("getprofilesetting", new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual Sybase.PowerBuilder.PBBoolean getprofilesetting(Sybase.PowerBuilder.PBString sectionname, Sybase.PowerBuilder.PBString settingname, Sybase.PowerBuilder.PBBoolean defaultvalue) {
        Sybase.PowerBuilder.PBString ls_value = Sybase.PowerBuilder.PBString.DefaultValue;
        Sybase.PowerBuilder.PBString ls_defaultvalue = Sybase.PowerBuilder.PBString.DefaultValue;
        PBOleObject ole_profile = null;
        if (defaultvalue) {
            ls_defaultvalue = new PBString(@"1");
        }
        else {
            ls_defaultvalue = new PBString(@"0");
        }
        ole_profile = getdotnetprofile();
        ls_value = (Sybase.PowerBuilder.PBString)ole_profile.__invoke_method(new PBString(@"getprofilesetting"), new PBUInt(3), new PBUnboundedAnyArray(new PBAny[]{sectionname,settingname,ls_defaultvalue}), PBBoolean.True);
        if (ls_value == new PBString(@"1")) {
            return new PBBoolean(true);
        }
        else {
            return new PBBoolean(false);
        }
    }
    /// <summary>
    /// A stored "120" returns 120, while a stored value that is not numeric comes back as 0 rather
    /// than as the given default.
    /// </summary>
    [PBFunction("getprofilesetting", new string[]{"string","string","long"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual Sybase.PowerBuilder.PBLong getprofilesetting(Sybase.PowerBuilder.PBString sectionname, Sybase.PowerBuilder.PBString settingname, Sybase.PowerBuilder.PBLong defaultvalue) {
        Sybase.PowerBuilder.PBString ls_value = Sybase.PowerBuilder.PBString.DefaultValue;
        PBOleObject ole_profile = null;
        ole_profile = getdotnetprofile();
        ls_value = (Sybase.PowerBuilder.PBString)ole_profile.__invoke_method(new PBString(@"getprofilesetting"), new PBUInt(3), new PBUnboundedAnyArray(new PBAny[]{sectionname,settingname,PBSystemFunctions.String(defaultvalue)}), PBBoolean.True);
        return PBSystemFunctions.Long(ls_value);
    }
    /// <summary>
    /// Writes under the current publisher, so getcurrentpublisher may make a COM call first if its
    /// cache is empty.
    /// </summary>
    [PBFunction("setdatabasesetting", new string[]{"string","string","string"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual void setdatabasesetting(Sybase.PowerBuilder.PBString sectionname, Sybase.PowerBuilder.PBString settingname, Sybase.PowerBuilder.PBString settingvalue) {
        PBOleObject ole_profile = null;
        ole_profile = getdotnetprofile();
        ole_profile.__invoke_method(new PBString(@"setdatabasesetting"), new PBUInt(4), new PBUnboundedAnyArray(new PBAny[]{getcurrentpublisher(),sectionname,settingname,settingvalue}), PBBoolean.True);
    }
    /// <summary>
    /// Encodes the boolean as "1" or "0" so the boolean database getter reads it back.
    /// </summary>
    [PBFunction("setdatabasesetting", new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual void setdatabasesetting(Sybase.PowerBuilder.PBString sectionname, Sybase.PowerBuilder.PBString settingname, Sybase.PowerBuilder.PBBoolean settingvalue) {
        Sybase.PowerBuilder.PBString ls_string = Sybase.PowerBuilder.PBString.DefaultValue;
        PBOleObject ole_profile = null;
        if (settingvalue) {
            ls_string = new PBString(@"1");
        }
        else {
            ls_string = new PBString(@"0");
        }
        ole_profile = getdotnetprofile();
        ole_profile.__invoke_method(new PBString(@"setdatabasesetting"), new PBUInt(4), new PBUnboundedAnyArray(new PBAny[]{getcurrentpublisher(),sectionname,settingname,ls_string}), PBBoolean.True);
    }
    /// <summary>
    /// The long is stored as its string form, e.g. -3 as "-3".
    /// </summary>
    [PBFunction("setdatabasesetting", new string[]{"string","string","long"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual void setdatabasesetting(Sybase.PowerBuilder.PBString sectionname, Sybase.PowerBuilder.PBString settingname, Sybase.PowerBuilder.PBLong settingvalue) {
        PBOleObject ole_profile = null;
        ole_profile = getdotnetprofile();
        ole_profile.__invoke_method(new PBString(@"setdatabasesetting"), new PBUInt(4), new PBUnboundedAnyArray(new PBAny[]{getcurrentpublisher(),sectionname,settingname,PBSystemFunctions.String(settingvalue)}), PBBoolean.True);
    }
    /// <summary>
    /// Single-argument COM call that passes the name through and casts the reply to PBString.
    /// </summary>
    [PBFunction("getappkeyworddata", new string[]{"string"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual Sybase.PowerBuilder.PBString getappkeyworddata(Sybase.PowerBuilder.PBString name) {
        PBOleObject ole_profile = getdotnetprofile();
        return (Sybase.PowerBuilder.PBString)ole_profile.__invoke_method(new PBString(@"getappkeyworddata"), new PBUInt(1), new PBUnboundedAnyArray(new PBAny[]{name}), PBBoolean.True);
    }
    /// <summary>
    /// The base creation runs before the constructor event, so the constructor sees an initialised
    /// object.
    /// </summary>
    [PBEvent("create")]
    public override void create() {
        base.create();
        TriggerEvent(new PBString(@"constructor"));
    }
    /// <summary>
    /// The destructor event fires before base teardown, letting it release io_profile while the
    /// object is still intact.
    /// </summary>
    [PBEvent("destroy")]
    public override void destroy() {
        TriggerEvent(new PBString(@"destructor"));
        base.destroy();
    }
    /// <summary>
    /// Destroys the COM object only when it is valid, so an object that never connected is
    /// destroyed without touching the session. It returns 0 either way.
    /// </summary>
    [PBEvent("destructor")]
    [PBEventToken(PBEventTokens.DESTRUCTOR)]
    public override Sybase.PowerBuilder.PBLong destructor() {
        Sybase.PowerBuilder.PBLong ReturnValue = Sybase.PowerBuilder.PBLong.DefaultValue;
        if (Sybase.PowerBuilder.PBSystemFunctions.IsValid(io_profile)) {
            ((IPBSession)Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(io_profile);
        }
        return new PBLong(0);
    }
    /// <summary>
    /// Publisher cache filled on demand by getcurrentpublisher and shared by all database getters
    /// and setters.
    /// </summary>
    [PBVariable(VariableTypeKind.InstanceVariable, "is_currentpublisher", null, "n_dotnet_profile", null, null, PBModifier.Protected, "")]
    protected Sybase.PowerBuilder.PBString is_currentpublisher = Sybase.PowerBuilder.PBString.DefaultValue;
    public c__n_dotnet_profile() : base() {
        _init();
    }
    /// <summary>
    /// An any holding an unbounded array builds a fresh instance and fills it with
    /// FromUnboundedAnyArray, returning null unless that call reports a count above zero. Any other
    /// value is cast directly, which throws if the value is of another type.
    /// </summary>
    public static explicit operator c__n_dotnet_profile(Sybase.PowerBuilder.PBAny v) {
        if (v.Value is PBUnboundedAnyArray) {
            PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
            c__n_dotnet_profile temp = new c__n_dotnet_profile();
            if (temp.FromUnboundedAnyArray(arr) > 0) {
                return temp;
            } else {
                return null;
            }
        } else {
            return (c__n_dotnet_profile)v.Value;
        }
    }
}
