// 006's SystemOptionsAdmin.SetOpCo(opco) and SetUser(userCode) call setopco and setuser on the system options
// admin object, which 026 does not hold in any form. With an operating company set, the object works on that
// company's own options (dba.options_homecurrency, d_admin_options_opco); with a user set, on that user's own
// values, kept as 006's AppProfile keeps a user's settings (dba.system_usersettings, for every publisher, section
// "options": d_admin_options_user); "" goes back to the general ones (d_admin_options). The last call counts.
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific
{
    public partial class n_comadmin_options
    {
        public virtual short setopco(string opco)
        {
            c__dotnetxmlapi.InitSession(__nvo__.Session);
            short result = (short)((c__n_comadmin_options)__nvo__).setopco(new PBString(opco));
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual short setuser(string usercode)
        {
            c__dotnetxmlapi.InitSession(__nvo__.Session);
            short result = (short)((c__n_comadmin_options)__nvo__).setuser(new PBString(usercode));
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }
    }
}

internal partial class c__n_comadmin_options
{
    [PBFunction("setopco", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt setopco(PBString opco) { return getinternalobjdescendent().setopco(opco); }

    [PBFunction("setuser", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt setuser(PBString usercode) { return getinternalobjdescendent().setuser(usercode); }
}

internal partial class c__n_internaladmin_options
{
    protected PBString is_opco = new PBString("");
    protected PBString is_user = new PBString("");

    [PBFunction("setopco", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt setopco(PBString opco) { return setscope(opco, new PBString("")); }

    [PBFunction("setuser", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt setuser(PBString usercode) { return setscope(new PBString(""), usercode); }

    // The values the object works on: a user's own, else an operating company's, else the general options.
    private PBInt setscope(PBString opco, PBString usercode)
    {
        is_opco = PBSystemFunctions.IsNull(opco) ? new PBString("") : PBSystemFunctions.Trim(opco);
        is_user = PBSystemFunctions.IsNull(usercode) ? new PBString("") : PBSystemFunctions.Trim(usercode);
        ids_data.DataObject = is_user != new PBString("") ? new PBString("d_admin_options_user")
            : is_opco != new PBString("") ? new PBString("d_admin_options_opco") : new PBString("d_admin_options");
        ids_data.of_settransobject(io_transactionobject);
        return new PBInt(1);
    }

    [PBFunction("retrieve", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public override PBLong retrieve()
    {
        if (is_opco == new PBString("") && is_user == new PBString("")) return base.retrieve();
        PBArray args = new PBUnboundedAnyArray();
        args.AssignFrom(new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] { 1, 1 }, false), new PBString[] { is_user != new PBString("") ? is_user : is_opco }).ToUnbounded(typeof(PBAny)));
        return (PBLong)ids_data.of_saferetrieve_1_1875022546(args);
    }

    [PBFunction("new", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public override PBInt @new()
    {
        PBInt row = base.@new();
        if (is_opco != new PBString("") && row > new PBInt(0)) ids_data.SetItem(row, new PBString("options_opco_code"), is_opco);
        if (is_user != new PBString("") && row > new PBInt(0))
        {
            ids_data.SetItem(row, new PBString("options_usercode"), is_user);
            ids_data.SetItem(row, new PBString("options_publisher"), new PBString("%"));
            ids_data.SetItem(row, new PBString("options_sectionname"), new PBString("options"));
        }
        return row;
    }
}
