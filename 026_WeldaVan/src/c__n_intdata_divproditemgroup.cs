/*
 * Provides the data object for division product item groups. It retrieves groups by division and
 * group code into the shared datastore ids_data. It deletes a group only after detaching or
 * reparenting its child groups and removing its grouping rows. Each direct SQL statement runs on
 * io_transactionobject and is reissued while f_validateconnection reports the connection as
 * invalid. The final datastore save decides whether all of that work is committed or rolled back.
 * The constructor binds ids_data to the d_detail_divproditemgroup data object, which load then
 * retrieves into.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.WinWebDataWindowCommon;

[PBGroup("n_intdata_divproditemgroup", PBGroupType.ObjectType, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 jdx 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_divproditemgroup : c__n_internaldataobj_detail {
    /// <summary>
    /// Reports success without changing any column, so no key is generated for this table.
    /// </summary>
    [PBFunction("setprimarykey", ArgTypes = new string[] {"boolean"}, Modifier = PBModifier.PRIVATE, FuncType = PBFunctionType.FUNCTION)]
    public override PBInt setprimarykey(PBBoolean state) {
        return new PBInt(1);
    }

    /// <summary>
    /// Both arguments become strings in a 1-based array of two elements, division first and group
    /// code second, which is the order the retrieve receives them in through the wrapper below.
    /// </summary>
    [PBFunction("load", ArgTypes = new string[] {"long", "string"}, Modifier = PBModifier.PUBLIC, FuncType = PBFunctionType.FUNCTION)]
    public virtual PBLong load(PBLong divno, PBString groupcode) {
        return (PBLong)of_saferetrieve_1_1875022546_1583897533(ids_data, (PBUnboundedAnyArray)new PBBoundedStringArray(
            new PBArray.ArrayBounds(new int[] {1, 2}),
            new PBString[] {
                PBSystemFunctions.String(divno),
                PBSystemFunctions.String(groupcode)
            }).ToUnbounded(typeof(PBAny)));
    }

    /// <summary>
    /// Returns the save result of ids_data: 1 when the delete and the SQL before it were committed,
    /// anything else after a rollback. For example, moveto = "" leaves the children of the group in
    /// row with a NULL parent, while moveto = "B" moves them under group B of the same division.
    /// </summary>
    [PBFunction("deleterowmovechildren", ArgTypes = new string[] {"long", "string"}, Modifier = PBModifier.PUBLIC, FuncType = PBFunctionType.FUNCTION)]
    public virtual PBInt deleterowmovechildren(PBLong row, PBString moveto) {
        PBLong returnval = PBLong.DefaultValue;
        PBString l_divno = PBString.DefaultValue;
        PBString l_prodcode = PBString.DefaultValue;
        // Both key values are read while the row is still at this index, before deleterow removes
        // it further down.
        l_divno = getitem(row, new PBString("divproditemgroup_divno"));
        l_prodcode = getitem(row, new PBString("divproditemgroup_divproditemgroupcode"));
        // An empty moveto turns the children into top-level groups; only groups in the same
        // division are touched.
        if ((PBBoolean)(moveto ==new PBString(""))) {
            // The update is reissued whenever f_validateconnection reports the connection as
            // invalid, so the loop is only left once a run is followed by a valid check.
            do {
                nint iappl = Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis;
                Sybase.PowerBuilder.DB.PBSQL.Update(iappl, new DBStatement(new string[] {"update dba.divproditemgroup    set divproditemgroup.parentdivproditemgroupcode = NULL    where divproditemgroup.parentdivproditemgroupcode = ", "    and divproditemgroup.divno = ", "    " }, new IPBValue[] {l_prodcode, l_divno}), new IPBValue[] {l_prodcode, l_divno}, io_transactionobject);
            } while ((PBBoolean)!c__f_validateconnection.f_validateconnection(io_transactionobject));
        } else {
            do {
                nint iappl = Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis;
                Sybase.PowerBuilder.DB.PBSQL.Update(iappl, new DBStatement(new string[] {"update dba.divproditemgroup    set divproditemgroup.parentdivproditemgroupcode = ", "    where divproditemgroup.parentdivproditemgroupcode = ", "    and divproditemgroup.divno = ", "    " }, new IPBValue[] {moveto, l_prodcode, l_divno}), new IPBValue[] {moveto, l_prodcode, l_divno}, io_transactionobject);
            } while ((PBBoolean)!c__f_validateconnection.f_validateconnection(io_transactionobject));
        }
        // The group's rows in divproditemgrouping are removed outright, not moved, whatever moveto
        // holds.
        do {
            nint iappl = Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis;
            Sybase.PowerBuilder.DB.PBSQL.Delete(iappl, new DBStatement(new string[] {"delete from dba.divproditemgrouping    where divproditemgrouping.divproditemgroupcode = ", "    and divproditemgrouping.divno = ", "    " }, new IPBValue[] {l_prodcode, l_divno}), new IPBValue[] {l_prodcode, l_divno}, io_transactionobject);
        } while ((PBBoolean)!c__f_validateconnection.f_validateconnection(io_transactionobject));
        // The deleterow result is overwritten by the save result on the next step, so only the
        // save outcome is returned.
        returnval = (PBLong)deleterow(row);
        // The earlier SQL runs on the same transaction object, so those changes are committed only
        // when this save returns 1; on any other result they are rolled back.
        returnval = (PBLong)ids_data.pfc_update(new PBBoolean(true), new PBBoolean(true));
        if ((PBBoolean)(returnval ==(PBLong)new PBInt(1))) {
            io_transactionobject.of_commit();
        } else {
            io_transactionobject.of_rollback();
        }
        return (PBInt)returnval;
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
        // The table name is set first because the data object name is built from it: "d_detail_" +
        // "divproditemgroup".
        is_maintablename = new PBString("divproditemgroup");
        ids_data.DataObject =  new PBString("d_detail_") + is_maintablename;
        return new PBLong(0);
    }


    /// <summary>
    /// Copies the argument array into a fresh unbounded any array, the type that
    /// of_saferetrieve_1_1875022546 on the given datastore takes, and returns its result unchanged.
    /// </summary>
    public Sybase.PowerBuilder.PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object,  PBArray  args) {
        PBArray args_converted = new PBUnboundedAnyArray ();
        args_converted.AssignFrom (args);
        PBInt returnval = this__object.of_saferetrieve_1_1875022546(args_converted);
        return returnval;
    }

    public c__n_intdata_divproditemgroup() {
        _init();
    }

    /// <summary>
    /// A PBAny holding an unbounded any array is rebuilt into a new instance, giving null when
    /// FromUnboundedAnyArray returns 0 or less; any other held value is cast directly, so a value
    /// of another type raises InvalidCastException.
    /// </summary>
    public static explicit operator c__n_intdata_divproditemgroup (PBAny v) {
        if (v.Value is PBUnboundedAnyArray) {
            PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
            c__n_intdata_divproditemgroup tmp = new c__n_intdata_divproditemgroup ();
            if (tmp.FromUnboundedAnyArray (arr) > 0)
                return tmp;
            else
                return null;
        }
        return (c__n_intdata_divproditemgroup)v.Value;
    }
}
