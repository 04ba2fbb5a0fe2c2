/// <summary>
/// Loads one contract's extra record into a single-row data store keyed by contract id. When no
/// record exists yet but the contract itself is found in the contract table, it creates a fresh row
/// that carries that id. The constructor sets the main table name before any loads; load later uses
/// it to build the key column's name. The remaining members hand off to the base class or convert a
/// generic PowerBuilder value into this type.
/// </summary>
[Sybase.PowerBuilder.PBFieldInfoCollectionAttribute(new object[] { "is_maintablename", "quote_xtra", typeof(Sybase.PowerBuilder.PBString) })]
[Sybase.PowerBuilder.PBGroupAttribute("n_intdata_contract_xtra", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\intnlobj.pbl", (string)null, "dotnetxmlapi")]
internal class c__n_intdata_contract_xtra : c__n_internaldataobj_detail_xtra {
    [Sybase.PowerBuilder.PBFunctionAttribute("load", new string[] { "long" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
    public override Sybase.PowerBuilder.PBLong load(Sybase.PowerBuilder.PBLong id) {
        Sybase.PowerBuilder.PBString ls_column = Sybase.PowerBuilder.PBString.DefaultValue;
        Sybase.PowerBuilder.PBLong ll_rc = Sybase.PowerBuilder.PBLong.DefaultValue;
        Sybase.PowerBuilder.PBInt li_count = Sybase.PowerBuilder.PBInt.DefaultValue;
        // Earlier criteria are cleared first, so the retrieve filters only on this contract's id.
        clearselectcriteria();
        ls_column = new Sybase.PowerBuilder.PBString("contractid");
        addselectcriteria(ls_column, Sybase.PowerBuilder.PBSystemFunctions.String((Sybase.PowerBuilder.PBAny)id), new Sybase.PowerBuilder.PBInt(1));
        // A return of 0 means no matching record, which is the only case that goes on to check the
        // contract table; any other result is returned unchanged.
        ll_rc = (Sybase.PowerBuilder.PBLong)ids_data.of_saferetrieve();
        if ((bool)(ll_rc == (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(0))) {
            // The count query is issued again for as long as f_validateconnection reports false
            // for the data store's transaction, so li_count always comes from the last attempt.
            do {
                Sybase.PowerBuilder.IPBValue[] outputValues = new Sybase.PowerBuilder.IPBValue[1];
                outputValues[0] = (Sybase.PowerBuilder.IPBValue)(object)li_count;
                nint sessionThis = ((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis;
                string[] sqlParts = new string[2];
                // The SQL text is split around one bind placeholder, and the id is supplied as
                // that single input value.
                sqlParts[0] = "select count (*) from dba.contract where contractid = ";
                sqlParts[1] = "    ";
                string[] statementParts = sqlParts;
                Sybase.PowerBuilder.IPBValue[] inputValues = new Sybase.PowerBuilder.IPBValue[1];
                inputValues[0] = (Sybase.PowerBuilder.IPBValue)(object)id;
                Sybase.PowerBuilder.DB.DBStatement statement = new Sybase.PowerBuilder.DB.DBStatement(statementParts, inputValues);
                Sybase.PowerBuilder.DB.DBOutputVarInfo[] outputInfo = new Sybase.PowerBuilder.DB.DBOutputVarInfo[1];
                outputInfo[0] = new Sybase.PowerBuilder.DB.DBOutputVarInfo(false);
                Sybase.PowerBuilder.DB.DBStatement selectStatement = new Sybase.PowerBuilder.DB.DBStatement(statement, outputInfo);
                Sybase.PowerBuilder.IPBValue[] bindValues = new Sybase.PowerBuilder.IPBValue[1];
                bindValues[0] = (Sybase.PowerBuilder.IPBValue)(object)id;
                Sybase.PowerBuilder.IPBValue[] selectInputs = bindValues;
                Sybase.PowerBuilder.IPBValue[] selectOutputs = outputValues;
                Sybase.PowerBuilder.PBDataType[] outputTypes = new Sybase.PowerBuilder.PBDataType[1];
                outputTypes[0] = (Sybase.PowerBuilder.PBDataType)7;
                Sybase.PowerBuilder.DB.PBSQL.Select(sessionThis, selectStatement, selectInputs, selectOutputs, outputTypes, (Sybase.PowerBuilder.PBTransaction)ids_data.itr_object);
                // The one output slot is read back into li_count after the select fills it.
                li_count = (Sybase.PowerBuilder.PBInt)(object)outputValues[0];
            } while ((bool)!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
            // A positive count means the contract exists but has no extra record, so a new row is
            // built instead of returning 0.
            if ((bool)((Sybase.PowerBuilder.PBLong)li_count > (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(0))) {
                @new();
                // The column name is the table name joined to the key column, e.g. id 42 with
                // "contract_xtra" sets "contract_xtra_contractid" in row 1 to "42".
                setitem((Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1), is_maintablename + new Sybase.PowerBuilder.PBString("_") + ls_column, Sybase.PowerBuilder.PBSystemFunctions.String((Sybase.PowerBuilder.PBAny)id));
                ids_data.SetItemStatus((Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1), new Sybase.PowerBuilder.PBInt(0), new Sybase.PowerBuilder.PBDWBufferValue((Sybase.PowerBuilder.PBDWBuffer)0), new Sybase.PowerBuilder.PBDWItemStatusValue((Sybase.PowerBuilder.PBDWItemStatus)0));
                // Returning 1 tells the caller that one row is now present, even though it was
                // created rather than retrieved.
                ll_rc = (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1);
            }
        }
        return ll_rc;
    }
    [Sybase.PowerBuilder.PBEventAttribute("constructor")]
    [Sybase.PowerBuilder.PBEventTokenAttribute((Sybase.PowerBuilder.PBEventTokens)76)]
    public override Sybase.PowerBuilder.PBLong constructor() {
        _ = Sybase.PowerBuilder.PBLong.DefaultValue;
        // The base constructor runs first, so the table name set on the next line replaces any
        // value it assigns.
        base.constructor();
        is_maintablename = new Sybase.PowerBuilder.PBString("contract_xtra");
        return new Sybase.PowerBuilder.PBLong(0);
    }
    [Sybase.PowerBuilder.PBEventAttribute("create")]
    public override void create() {
        base.create();
    }
    [Sybase.PowerBuilder.PBEventAttribute("destroy")]
    public override void destroy() {
        base.destroy();
    }
    public c__n_intdata_contract_xtra() {
        _init();
    }
    // An unbounded any-array yields a newly filled instance, or null if filling it returns 0 or
    // less; any other value is cast directly, which throws if it holds a different type.
    public static explicit operator c__n_intdata_contract_xtra(Sybase.PowerBuilder.PBAny v) {
        if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
            Sybase.PowerBuilder.PBUnboundedAnyArray anyArray = (Sybase.PowerBuilder.PBUnboundedAnyArray)(object)v.Value;
            c__n_intdata_contract_xtra instance = new c__n_intdata_contract_xtra();
            if (instance.FromUnboundedAnyArray(anyArray) > 0) {
                return instance;
            }
            return null;
        }
        return (c__n_intdata_contract_xtra)(object)v.Value;
    }
}
