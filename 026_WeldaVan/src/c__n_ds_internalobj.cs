/*
 * Wraps a datastore so that another object, registered through of_setrequestor, receives its
 * item-change and SQL-preview events. Each of these handlers runs the ancestor's handler first. It
 * then passes the same arguments to the requestor when that object is valid and returns the
 * requestor's result, or 0 when none is set. SetSQLSelect adds a fallback: when the ancestor
 * rejects a SELECT, the statement is written straight into the Table.Select property through
 * Modify.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.WinWebDataWindowCommon;

[PBGroup("n_ds_internalobj" , PBGroupType.UserObject , "" , @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 pelradex 2. full build\intnlobj.pbl" , null , "dotnetxmlapi")]
internal partial class c__n_ds_internalobj : c__n_ds
{
    /// <summary>
    /// Target for forwarded events. It stays null until of_setrequestor runs, and the IsValid
    /// checks below skip forwarding until then.
    /// </summary>
    [PBVariable(VariableTypeKind.VarConst , "in_requestor" , null , "n_ds_internalobj" , null , null , PBModifier.Protected , "")]

    protected c__n_internaldataobj in_requestor;



    [PBEvent("zxc") , PBEventToken(PBEventTokens._ON_SQLPREVIEW)]
	
    [PBNoImplement()]
    virtual public PBLong zxc (PBSQLPreviewFunctionValue request , PBSQLPreviewTypeValue sqltype , PBString sqlsyntax,  PBDWBufferValue buffer , PBLong row)
    {
        return PBLong.NullValue;
    }


    [PBFunction("of_setrequestor" , new string[] {"n_internaldataobj"} , PBModifier.Public , PBFunctionType.PBFUNC)]
    virtual public PBInt of_setrequestor (c__n_internaldataobj an_requestor)
    {
        // Replaces any earlier requestor and reports 1 whatever was passed, null included.
        in_requestor = an_requestor;
        return new PBInt(1);
    }


    [PBFunction("setsqlselect" , new string[] {"string"} , PBModifier.Public , PBFunctionType.PBFUNC)]
    public override PBInt SetSQLSelect ([PBReadOnlyAttribute] PBString s)
    {
        PBInt retVal = PBInt.DefaultValue;
        PBString ls_string = PBString.DefaultValue;
        PBString ls_modify = PBString.DefaultValue;
        c__n_cst_string ln_cst_string;

        ln_cst_string = (c__n_cst_string)PBSession.GetCurrentSession().CreateInstance(typeof(c__n_cst_string));

        ls_string = s;
        retVal = base.SetSQLSelect(ls_string);

        // A -1 from the ancestor triggers the fallback; other results pass through unchanged.
        if (retVal == new PBInt(-1))
        {
            // Single quotes are escaped with the tilde so the statement survives being wrapped in
            // the single-quoted Modify argument, e.g. a='x' becomes a=~'x~'.
            ls_string = ln_cst_string.of_globalreplace(ls_string, new PBString("'"), new PBString("~'"));
            ls_modify = this.Modify(new PBString("DataWindow.Table.Select='") + ls_string + new PBString("'"));
            // Modify returns an empty string on success, giving 1. Any error text gives -2, which
            // keeps this failure apart from the ancestor's -1.
            if (ls_modify == new PBString(""))
            {
                retVal = new PBInt(1);
            }
            else
            {
                retVal = new PBInt(-2);
            }
        }

        return retVal;
    }


    [PBEvent("create")]
    public override void create ()
    {
        base.create();

    }

    [PBEvent("destroy")]
    public override void destroy ()
    {
        base.destroy();

    }

    [PBEvent("itemchanged") , PBEventToken(PBEventTokens._ON_ITEMCHANGED)]
    public override PBLong itemchanged (PBLong row , PBDWObject dwo , PBString data)
    {
        PBLong lRetVal = PBLong.DefaultValue;

        // The ancestor's return value is dropped; only the requestor's answer or 0 reaches the
        // caller.
        base.itemchanged(row , dwo , data);

        if(PBSystemFunctions.IsValid(in_requestor))
        {
            return in_requestor.dataitemchanged(row , dwo , data);
        }

        return new PBInt(0);
    }


    [PBEvent("sqlpreview") , PBEventToken(PBEventTokens._ON_SQLPREVIEW)]
    public override PBLong sqlpreview (PBSQLPreviewFunctionValue request , PBSQLPreviewTypeValue sqltype , PBString sqlsyntax , PBDWBufferValue buffer , PBLong row)
    {
        PBLong lRetVal = PBLong.DefaultValue;

        // Same order as itemchanged: ancestor handling first, then the requestor decides the
        // return code when it is valid.
        base.sqlpreview(request , sqltype , sqlsyntax , buffer , row);

        if(PBSystemFunctions.IsValid(in_requestor))
        {
            return in_requestor.sqlpreview(request , sqltype , sqlsyntax , buffer , row);
        }

        return new PBInt(0);
    }
	
    public c__n_ds_internalobj()
    {
        this._init();

    }

    /// <summary>
    /// An unbounded any array is unpacked into a new instance, giving null when
    /// FromUnboundedAnyArray returns 0 or less; any other value is cast directly.
    /// </summary>
    public static explicit operator c__n_ds_internalobj(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray anyArray = (PBUnboundedAnyArray)v.Value;
            c__n_ds_internalobj instance = new c__n_ds_internalobj();
            if (instance.FromUnboundedAnyArray(anyArray) > 0)
            {
                return instance;
            }
            return null;
        }
        return (c__n_ds_internalobj)v.Value;
    }
}
