/*
 * Provides the data object for a single document row. load retrieves it by document id.
 * setprimarykey assigns a new document number from the application's auto-increment object, keyed
 * by the table name "document" set in the constructor. save fills in the user, runs the base save
 * and, for a newly inserted row, adds a matching document_xtra row. Both setprimarykey and save
 * read and write row 1 of ids_data, and save does nothing unless exactly one row is present.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.WinWebDataWindowCommon;

[PBGroup("n_intdata_document", PBGroupType.ObjectType, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 jdx 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_document : c__n_internaldataobj_detail {
    /// <summary>
    /// The id is passed to the datastore's retrieve as a one-element string array, through the
    /// wrapper below.
    /// </summary>
    [PBFunction("load", ArgTypes = new string[] {"long"}, Modifier = PBModifier.PUBLIC, FuncType = PBFunctionType.FUNCTION)]
    public virtual PBLong load(PBLong documentid) {
        return (PBLong)of_saferetrieve_1_1875022546_1583897533(ids_data, (PBUnboundedAnyArray)new PBBoundedStringArray(
            new PBArray.ArrayBounds(new int[] {1, 1}),
            new PBString[] {
                PBSystemFunctions.String(documentid)
            }).ToUnbounded(typeof(PBAny)));
    }

    /// <summary>
    /// Returns 0 when the datastore has no current row, -1 when state is true but no number was
    /// obtained, and 1 otherwise. With state false the number is set to null, and that null is
    /// written to the row. For example, with state true and a next number of 1200,
    /// document_documentno becomes 1200; if document_originaldoc is 0, it also becomes 1200.
    /// </summary>
    [PBFunction("setprimarykey", ArgTypes = new string[] {"boolean"}, Modifier = PBModifier.PRIVATE, FuncType = PBFunctionType.FUNCTION)]
    public override PBInt setprimarykey(PBBoolean state) {
        c__n_autoincrement incrobj = null;
        PBLong docnoinc = PBLong.DefaultValue;
        PBLong orgdocrow = PBLong.DefaultValue;
        PBLong setrows = PBLong.DefaultValue;
        // Only the presence of a current row is checked here; the values below are written to row
        // 1, not to this row.
        setrows = ids_data.GetRow();
        if ((PBBoolean)(setrows < new PBInt(1))) {
            return new PBInt(0);
        }
        if ((PBBoolean)state) {
            incrobj = getappobj().getautoincrement();
            // Passes the transaction object of ids_data by reference, together with the table
            // name, to fetch the next number for that table.
            docnoinc = incrobj.of_increment_2_1438818035<c__n_tr>(ref ids_data.itr_object, is_maintablename);
        } else {
            docnoinc.SetNull();
        }
        ids_data.Object[new PBString("document_documentno"), new PBUInt(1), new PBUnboundedLongArray(new PBInt(1))] = docnoinc;
        orgdocrow = (PBLong)ids_data.Object[new PBString("document_originaldoc"), new PBUInt(1), new PBUnboundedLongArray(new PBInt(1)), PBBoolean.True];
        // An originaldoc of 0 marks a document with no original, so it is pointed at its own new
        // number.
        if ((PBBoolean)(orgdocrow ==new PBInt(0))) {
            ids_data.Object[new PBString("document_originaldoc"), new PBUInt(1), new PBUnboundedLongArray(new PBInt(1))] = docnoinc;
        }
        if ((PBBoolean)(PBSystemFunctions.IsNull(docnoinc) & state)) {
            return new PBInt(-1);
        }
        return new PBInt(1);
    }

    /// <summary>
    /// Returns -1 without saving unless the datastore holds exactly one row; otherwise returns the
    /// result of the base save.
    /// </summary>
    [PBFunction("save", ArgTypes = new string[] {"boolean"}, Modifier = PBModifier.PUBLIC, FuncType = PBFunctionType.FUNCTION)]
    public override PBInt save(PBBoolean autocommit) {
        PBLong rows = PBLong.DefaultValue;
        PBString user = PBString.DefaultValue;
        PBString userid = PBString.DefaultValue;
        PBDWItemStatusValue docnostatus = default(PBDWItemStatusValue);
        PBInt saveret = PBInt.DefaultValue;
        PBLong docno = PBLong.DefaultValue;
        rows = rowcount();
        if ((PBBoolean)(rows !=new PBInt(1))) {
            return new PBInt(-1);
        }
        user = (PBString)ids_data.Object[new PBString("document_user"), new PBUInt(1), new PBUnboundedLongArray(new PBInt(1)), PBBoolean.True];
        // A null user, or one made only of blanks, is replaced by the current user id before
        // saving.
        if ((PBBoolean)(PBSystemFunctions.IsNull(user) | (PBSystemFunctions.Len(PBSystemFunctions.Trim(user) ) ==new PBInt(0)))) {
            userid = getappobj().getuserid();
            ids_data.Object[new PBString("document_user"), new PBUInt(1), new PBUnboundedLongArray(new PBInt(1))] = userid;
        }
        // Column 0 asks for the status of the whole row in the primary buffer. It is taken before
        // saving so that it records whether the row was new, not its state after the save.
        docnostatus = ids_data.GetItemStatus((PBLong)new PBInt(1), new PBInt(0), new PBDWBufferValue((PBDWBuffer)0));
        saveret = base.save(autocommit);
        // Status 3 is NewModified!, a row that was inserted and filled in. A failed save (negative
        // result) or an already existing row skips the extra insert.
        if ((PBBoolean)(saveret >= ((PBLong)(new PBInt(0))) & docnostatus ==new PBDWItemStatusValue((PBDWItemStatus)3))) {
            docno = PBSystemFunctions.Long(getitem((PBLong)(new PBInt(1)), new PBString("document_documentno")));
            nint iappl = Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis;
            // ON EXISTING SKIP leaves any existing document_xtra row for this number untouched.
            // The insert is committed at once on the datastore's own transaction, whatever the
            // autocommit argument was.
            Sybase.PowerBuilder.DB.PBSQL.Insert(iappl, new DBStatement(new string[] {"insert INTO dba.document_xtra (documentno)ON EXISTING SKIP VALUES (", ")" }, new IPBValue[] {docno}), new IPBValue[] {docno}, ids_data.itr_object);
            Sybase.PowerBuilder.DB.PBSQL.Commit(Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis, ids_data.itr_object);
        }
        return saveret;
    }

    [PBEvent("create")]
    public override void create () {
        base.create();
    }


    [PBEvent("destroy")]
    public override void destroy () {
        base.destroy();
    }


    [PBEvent("constructor")]
    [PBEventToken(PBEventTokens.constructor)]
    public override PBLong constructor () {
        PBLong return_value = PBLong.DefaultValue;
        base.constructor();
        // Here the data object name is given in full, so its order relative to the table name does
        // not matter.
        ids_data.DataObject =  new PBString("d_detail_document");
        is_maintablename = new PBString("document");
        return new PBLong(0);
    }


    public Sybase.PowerBuilder.PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object,  PBArray  args) {
        PBArray args_converted = new PBUnboundedAnyArray ();
        args_converted.AssignFrom (args);
        PBInt returnval = this__object.of_saferetrieve_1_1875022546(args_converted);
        return returnval;
    }

    public c__n_intdata_document() {
        _init();
    }

    /// <summary>
    /// Rebuilds an instance from an unbounded any array, or returns null if that fails; any other
    /// held value is cast directly.
    /// </summary>
    public static explicit operator c__n_intdata_document (PBAny v) {
        if (v.Value is PBUnboundedAnyArray) {
            PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
            c__n_intdata_document tmp = new c__n_intdata_document ();
            if (tmp.FromUnboundedAnyArray (arr) > 0)
                return tmp;
            else
                return null;
        }
        return (c__n_intdata_document)v.Value;
    }
}
