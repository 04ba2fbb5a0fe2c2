// PFC transaction pfc_n_tr (compfc.pbl, not part of this source): base of n_tr, written from its callers
// (connect, disconnect, commit, rollback, execute, name, user, copy, the owning application).
using Sybase.PowerBuilder;

[PBGroup("pfc_n_tr", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__pfc_n_tr : PBTransaction
{
    [PBVariable(VariableTypeKind.Instance, "is_name", null, "pfc_n_tr", null, null, PBModifier.Protected, "")]
    protected PBString is_name = PBString.DefaultValue;
    [PBVariable(VariableTypeKind.Instance, "ib_autorollback", null, "pfc_n_tr", null, null, PBModifier.Protected, "")]
    protected PBBoolean ib_autorollback = new PBBoolean(true);
    [PBVariable(VariableTypeKind.Instance, "io_application", null, "pfc_n_tr", null, null, PBModifier.Protected, "")]
    protected c__n_internal_application io_application;

    /// <summary>CONNECT USING this; returns SQLCode.</summary>
    public virtual PBLong of_connect() { return Connect(); }

    /// <summary>DISCONNECT USING this (rolled back first when autorollback is on); returns SQLCode.</summary>
    public virtual PBLong of_disconnect()
    {
        if (!IsConnected) return new PBLong(-1);
        if ((bool)ib_autorollback) Rollback();
        return Disconnect();
    }

    public virtual PBLong of_commit() { return Commit(); }
    public virtual PBLong of_rollback() { return Rollback(); }
    public virtual PBBoolean of_isconnected() { return new PBBoolean(IsConnected); }
    public virtual PBBoolean of_getautorollback() { return ib_autorollback; }
    public virtual PBInt of_setautorollback(PBBoolean ab_autorollback) { ib_autorollback = ab_autorollback; return new PBInt(1); }

    /// <summary>EXECUTE IMMEDIATE :as_sql USING this; returns SQLCode.</summary>
    public virtual PBLong of_execute(PBString as_sql)
    {
        Sybase.PowerBuilder.DB.PBSQL.Execute(null, new Sybase.PowerBuilder.DB.DBStatement(new string[] { (string)as_sql }), this);
        return SQLCode;
    }

    public virtual PBLong of_begin() { return new PBLong(0); }
    public virtual PBLong of_end() { return new PBLong(0); }

    public virtual PBInt of_setname(PBString as_name) { is_name = as_name; return new PBInt(1); }
    public virtual PBString of_getname() { return is_name; }

    /// <summary>Puts the user and password into the connection settings.</summary>
    public virtual void of_setuser(PBString as_userid, PBString as_password) { LogID = as_userid; LogPass = as_password; }

    /// <summary>Copies the connection settings to another transaction object.</summary>
    public virtual PBInt of_copyto(c__n_tr atr_target)
    {
        if (!(bool)PBSystemFunctions.IsValid(atr_target)) return new PBInt(-1);
        atr_target.DBMS = DBMS; atr_target.Database = Database; atr_target.UserID = UserID; atr_target.DBPass = DBPass;
        atr_target.LogID = LogID; atr_target.LogPass = LogPass; atr_target.ServerName = ServerName; atr_target.DBParm = DBParm;
        atr_target.Lock = Lock; atr_target.AutoCommit = AutoCommit;
        return new PBInt(1);
    }

    public virtual c__n_internal_application of_getapplication() { return io_application; }
    public virtual PBInt of_setapplication(c__n_internal_application ao_application) { io_application = ao_application; return new PBInt(1); }
}
