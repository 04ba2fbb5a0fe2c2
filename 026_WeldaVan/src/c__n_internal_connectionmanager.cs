/*
 * Opens and tracks one ODBC database transaction object and exposes it to callers. initialise is
 * the main path: it fetches or lazily creates the connection, reuses it when the application is
 * already connected as the same user, and otherwise closes it, builds the connect parameters and
 * connects. After a successful connect it runs a fixed authentication statement. checkidle is
 * called from the companion timer object to run a small query once the connection's idle time
 * passes a limit. The destructor frees the connection only if this object created it rather than
 * receiving it through setsystemconnection.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;


[PBGroupAttribute("n_internal_connectionmanager", PBGroupType.Standard, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_internal_connectionmanager : c__n_internalobject
{
    /// <summary>
    /// Connection shared by every method here; getsystemconnection creates it on first use, or
    /// setsystemconnection replaces it with a caller's transaction.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "io_systemconnection", null, "n_internal_connectionmanager", null, null, PBModifier.Private, "")]
    protected c__n_tr io_systemconnection;

    [PBVariable(VariableTypeKind.Instance, "io_timer", null, "n_internal_connectionmanager", null, null, PBModifier.Private, "")]
    protected c__n_internal_connectionmanager_timer io_timer;

    /// <summary>
    /// Set from SQLErrText only when of_connect fails; a later successful connect does not clear
    /// it.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "is_lasterrortext", null, "n_internal_connectionmanager", null, null, PBModifier.Public, "")]
    public PBString is_lasterrortext = PBString.DefaultValue;

    [PBConstant]
    [PBVariable(VariableTypeKind.Instance, "log_section", null, "n_internal_connectionmanager", "n_internal_connectionmanager", typeof(PBString), PBModifier.Protected, "= \"n_internal_connectionmanager\"")]
    protected static PBString log_section = new PBString("n_internal_connectionmanager");

    /// <summary>
    /// Executed right after each successful of_connect; its result becomes the value initialise
    /// returns.
    /// </summary>
    [PBConstant]
    [PBVariable(VariableTypeKind.Instance, "oem_connection_param", null, "n_internal_connectionmanager", "SET TEMPORARY OPTION CONNECTION_AUTHENTICATION='Company=WeldaVan Ltd;Application=WeldaVan CRM;Signature=<oem-signature>'", typeof(PBString), PBModifier.Protected, "= \"SET TEMPORARY OPTION CONNECTION_AUTHENTICATION='Company=WeldaVan Ltd;Application=WeldaVan CRM;Signature=<oem-signature>'\"")]
    protected static PBString oem_connection_param = new PBString("SET TEMPORARY OPTION CONNECTION_AUTHENTICATION='Company=WeldaVan Ltd;Application=WeldaVan CRM;Signature=<oem-signature>'");

    [PBVariable(VariableTypeKind.Instance, "ib_securelogon", null, "n_internal_connectionmanager", null, null, PBModifier.Private, "")]
    protected PBBoolean ib_securelogon = PBBoolean.DefaultValue;

    /// <summary>
    /// Becomes true once setsystemconnection accepts a caller's transaction, so the destructor
    /// leaves that object to its owner.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "ib_systemconnectionpassedin", null, "n_internal_connectionmanager", false, typeof(PBBoolean), PBModifier.Private, "= false")]
    protected PBBoolean ib_systemconnectionpassedin = new PBBoolean(false);

    /// <summary>
    /// Compared with the user ID in initialise, then cleared there on every call.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "is_integratedloginuser", null, "n_internal_connectionmanager", null, null, PBModifier.Private, "")]
    protected PBString is_integratedloginuser = PBString.DefaultValue;

    [PBVariable(VariableTypeKind.Instance, "is_password", null, "n_internal_connectionmanager", null, null, PBModifier.Private, "")]
    protected PBString is_password = PBString.DefaultValue;

    /// <summary>
    /// Raw connection string from the last initialise call, kept before the CON= text is inserted.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "is_connectionparameters", null, "n_internal_connectionmanager", null, null, PBModifier.Private, "")]
    protected PBString is_connectionparameters = PBString.DefaultValue;
    [PBFunction("closesystemconnection", new string[] {}, (PBModifier)PBModifier.Public, (PBFunctionType)PBFunctionType.User)]
    public virtual PBInt closesystemconnection()
    {
        PBInt retVal;


        // Only stops the transaction and never destroys it, so initialise can reconnect the same
        // object; returns 1 whether or not anything was open.
        if ((bool) PBSystemFunctions.IsValid(io_systemconnection))
        {
            PBSQL.Stop(((PBSessionBase) PBSession.CurrentSession).RTThis, io_systemconnection);
        }

        retVal = new PBInt(1);
        return retVal;
    }

    [PBFunction("getsystemconnection", new string[] {}, (PBModifier)PBModifier.Public, (PBFunctionType)PBFunctionType.User)]
    public virtual c__n_tr getsystemconnection()
    {

        // Lazy creation: every caller, initialise included, gets a usable transaction object even
        // if none was set.
        if ((bool) ! PBSystemFunctions.IsValid(io_systemconnection))
        {
            io_systemconnection = (c__n_tr) CreateInstance(typeof(c__n_tr), new object[0]);
        }

        return io_systemconnection;
    }

    [PBFunction("setsystemconnection", new string[] {"n_tr"}, (PBModifier)PBModifier.Public, (PBFunctionType)PBFunctionType.User)]
    public virtual PBInt setsystemconnection(c__n_tr ao_transaction)
    {
        PBInt lnr_retval = PBInt.DefaultValue;


        // An invalid argument returns -1 and leaves the current connection and ownership flag
        // unchanged.
        if ((bool) PBSystemFunctions.IsValid(ao_transaction))
        {
            io_systemconnection = ao_transaction;
            ib_systemconnectionpassedin = new PBBoolean(true);
            lnr_retval = new PBInt(1);
        }
        else
        {
            lnr_retval = new PBInt(-1);
        }

        return lnr_retval;
    }

    [PBFunction("checkidle", new string[] {}, (PBModifier)PBModifier.Public, (PBFunctionType)PBFunctionType.User)]
    public virtual PBInt checkidle()
    {
        PBLong ll_idletime = PBLong.DefaultValue;
        PBString ls_sqlselect = PBString.DefaultValue;


        // Does nothing and still returns 1 when no connection exists or it is not connected.
        if ((bool) PBSystemFunctions.IsValid(io_systemconnection) && (bool) io_systemconnection.of_isconnected())
        {
            ll_idletime = io_systemconnection.of_getidletime();

            // Runs the query only when of_getidletime reports more than 140; its result is
            // ignored.
            if ((bool) (ll_idletime > (PBLong)new PBInt(140)))
            {
                ls_sqlselect = new PBString("select user from dummy;");
                io_systemconnection.of_execute(ls_sqlselect);
            }
        }

        return new PBInt(1);
    }

    [PBFunction("getsecurelogin", new string[] {}, (PBModifier)PBModifier.Public, (PBFunctionType)PBFunctionType.User)]
    public virtual PBBoolean getsecurelogin()
    {
        return ib_securelogon;
    }

    [PBFunction("getpassword", new string[] {}, (PBModifier)PBModifier.Public, (PBFunctionType)PBFunctionType.User)]
    public virtual PBString getpassword()
    {
        return is_password;
    }

    [PBFunction("initialise", new string[] {"string", "string", "string"}, (PBModifier)PBModifier.Public, (PBFunctionType)PBFunctionType.User)]
    public virtual PBInt initialise(PBString as_uid, PBString as_pwd, PBString as_connectionstring)
    {
        // Forwards with forcereconnect false, so a live connection for the same user is reused.
        return initialise(as_uid, as_pwd, as_connectionstring, new PBBoolean(false));
    }

    [PBFunction("getconnectionstring", new string[] {}, (PBModifier)PBModifier.Public, (PBFunctionType)PBFunctionType.User)]
    public virtual PBString getconnectionstring()
    {
        return is_connectionparameters;
    }

    [PBFunction("initialise", new string[] {"string", "string", "string", "boolean"}, (PBModifier)PBModifier.Public, (PBFunctionType)PBFunctionType.User)]
    public virtual PBInt initialise(PBString as_uid, PBString as_pwd, PBString as_connectionstring, PBBoolean forcereconnect)
    {
        c__n_tr ltr_connection = null;
        PBString ls_connectparm = PBString.DefaultValue;
        c__n_cst_string nvo_string = (c__n_cst_string) ((IPBSession) PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));
        PBLong ll_rc = PBLong.DefaultValue;
        PBString rc = PBString.DefaultValue;


        // Fetched first so the early-return path can compare against its UserID.
        ltr_connection = this.getsystemconnection();

        // Stored before any check, so getconnectionstring and getpassword reflect this call even
        // on early return or failure.
        is_connectionparameters = as_connectionstring;
        is_password = as_pwd;

        // For example, if is_integratedloginuser is "jsmith" and initialise gets ("jsmith", "")
        // the user ID is blanked before logging and comparison.
        if ((bool) (is_integratedloginuser == as_uid & as_pwd == new PBString("")))
        {
            as_uid = new PBString("");
        }

        getappobj().writelogentry(new PBString("User ID: ") + as_uid, log_section);
        // Cleared right after the check, so the blanking above applies at most once per value set.
        is_integratedloginuser = new PBString("");
        getappobj().writelogentry(new PBString("Is Connected: ") + PBSystemFunctions.String(getappobj().isconnected()), log_section);

        // With forcereconnect true this block is skipped and a fresh connect always follows.
        if ((bool) (getappobj().isconnected() & !forcereconnect))   
        {
            getappobj().writelogentry(new PBString("as_userId: ") + as_uid, log_section);
            getappobj().writelogentry(new PBString("ltr.UserId: ") + ltr_connection.UserID, log_section);

            // Same user: returns 1 at once without applying the new connection string.
            if ((bool) (as_uid == ltr_connection.UserID))
            {
                return new PBInt(1);
            }
            else
            {
                getappobj().writelogentry(new PBString("Disconnecting ready to reconnect"), log_section);
                // Different user: the existing connection is stopped and the same transaction
                // object is reconfigured below.
                closesystemconnection();
            }
        }

        ltr_connection.DBMS = new PBString("ODBC");
        ltr_connection.AutoCommit = new PBBoolean(false);
        ltr_connection.of_setlivenesstestsql(new PBString("select now() from sys.dummy;"));
        ls_connectparm = as_connectionstring ;
        rc = new PBString("CommLinks=TCPIP(");
        rc = new PBString("CON=SQLCA_XMLAPI;") + rc;
        // Inserts the CON= parameter in front of the TCPIP link text, e.g.
        // "Host=x;CommLinks=TCPIP(IP=h)" becomes "Host=x;CON=SQLCA_XMLAPI;CommLinks=TCPIP(IP=h)".
        ls_connectparm = nvo_string.of_globalreplace(ls_connectparm, new PBString("CommLinks=TCPIP("), rc);
        ltr_connection.DBParm = ls_connectparm ;
        getappobj().writelogentry(new PBString("Connecting with DBMS: ") + ltr_connection.DBMS, log_section);
        ll_rc = ltr_connection.of_connect();
        
        // On success ll_rc is overwritten by the result of the authentication statement, and
        // setuserid runs whatever that result is.
        if ((bool) (ll_rc == (PBLong)new PBInt(0)))
        {
            ll_rc = ltr_connection.of_execute(oem_connection_param);
            getappobj().setuserid(as_uid);
        }
        else
        {
            is_lasterrortext = ltr_connection.SQLErrText;
        }
        
        // A -8999 result rewrites SQLDBCode to -103, while -8999 itself is still returned.
        if ((bool) (ll_rc == (PBLong)new PBInt(-8999)))
        {
            getappobj().writelogentry(new PBString("-8999"), log_section);
            ltr_connection.SQLDBCode = (PBLong)new PBInt(-103);
        }

        // Attaches the application object only for non-negative results, i.e. a connect and
        // statement that did not fail.
        if ((bool) (ll_rc >= (PBLong)new PBInt(0)))
        {
            ltr_connection.of_setapplication(getappobj());
        }

        getappobj().writelogentry(new PBString("Connection Result: ") + PBSystemFunctions.String(ll_rc), log_section);
        return (PBInt) ll_rc;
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

    [PBEvent("destructor")]
    [PBEventToken(PBEventTokens.Destructor)]
    public override PBLong destructor()
    {
        base.destructor();

        // Stops and destroys the connection only when this object created it; a transaction passed
        // in stays alive.
        if ((bool) (PBSystemFunctions.IsValid(io_systemconnection) & !ib_systemconnectionpassedin))
        {
            PBSQL.Stop(((PBSessionBase) PBSession.CurrentSession).RTThis, io_systemconnection);
            ((IPBSession) PBSession.CurrentSession).DestroyObject(io_systemconnection);
        }

        if ((bool) PBSystemFunctions.IsValid(io_timer))
        {
            ((IPBSession) PBSession.CurrentSession).DestroyObject(io_timer);
        }


        return new PBLong(0);
    }

    public c__n_internal_connectionmanager()
    {
        _init();
    }

    /// <summary>
    /// Conversion from PBAny: an unbounded any array fills a new instance, giving null if
    /// FromUnboundedAnyArray returns 0 or less; any other value is cast directly.
    /// </summary>
    public static explicit operator c__n_internal_connectionmanager(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray pbv = (PBUnboundedAnyArray)v.Value;
            c__n_internal_connectionmanager vPBPowerObject = new c__n_internal_connectionmanager();
            if (vPBPowerObject.FromUnboundedAnyArray(pbv) > 0)
            {
                return vPBPowerObject;
            }
            else
            {
                return null;
            }
        }
        else
        {
            return (c__n_internal_connectionmanager)v.Value;
        }
    }
}
