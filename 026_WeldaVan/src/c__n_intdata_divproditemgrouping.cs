/*
 * Provides the data object for division product item groupings. The constructor binds the shared
 * datastore ids_data to d_detail_divproditemgrouping. load retrieves into it through the same
 * argument-conversion wrapper used by the other data objects here, and no key is generated when
 * saving.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.WinWebDataWindowCommon;

[PBGroup("n_intdata_divproditemgrouping", PBGroupType.ObjectType, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 jdx 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_divproditemgrouping : c__n_internaldataobj_detail {
    /// <summary>
    /// Returns 1 without changing any column, so no key is ever filled in here.
    /// </summary>
    [PBFunction("setprimarykey", ArgTypes = new string[] {"boolean"}, Modifier = PBModifier.PRIVATE, FuncType = PBFunctionType.FUNCTION)]
    public override PBInt setprimarykey(PBBoolean state) {
        return new PBInt(1);
    }

    /// <summary>
    /// The four arguments become strings in a 1-based array of four elements, in the order
    /// division, group code, opco code and product reference, which is the order the retrieve
    /// receives them in.
    /// </summary>
    [PBFunction("load", ArgTypes = new string[] {"long", "string", "string", "string"}, Modifier = PBModifier.PUBLIC, FuncType = PBFunctionType.FUNCTION)]
    public virtual PBLong load(PBLong divno, PBString groupcode, PBString opcocode, PBString prodref) {
        return (PBLong)of_saferetrieve_1_1875022546_1583897533(ids_data, (PBUnboundedAnyArray)new PBBoundedStringArray(
            new PBArray.ArrayBounds(new int[] {1, 4}),
            new PBString[] {
                PBSystemFunctions.String(divno),
                PBSystemFunctions.String(groupcode),
                PBSystemFunctions.String(opcocode),
                PBSystemFunctions.String(prodref)
            }).ToUnbounded(typeof(PBAny)));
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
        // Set before the data object, whose name d_detail_divproditemgrouping is built from it.
        is_maintablename = new PBString("divproditemgrouping");
        ids_data.DataObject =  new PBString("d_detail_") + is_maintablename;
        return new PBLong(0);
    }


    /// <summary>
    /// Copies the array into a new unbounded any array before calling the datastore's retrieve, and
    /// passes its result back.
    /// </summary>
    public Sybase.PowerBuilder.PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object,  PBArray  args) {
        PBArray args_converted = new PBUnboundedAnyArray ();
        args_converted.AssignFrom (args);
        PBInt returnval = this__object.of_saferetrieve_1_1875022546(args_converted);
        return returnval;
    }

    public c__n_intdata_divproditemgrouping() {
        _init();
    }

    /// <summary>
    /// Rebuilds an instance from an unbounded any array, or returns null if that fails; any other
    /// held value is cast directly.
    /// </summary>
    public static explicit operator c__n_intdata_divproditemgrouping (PBAny v) {
        if (v.Value is PBUnboundedAnyArray) {
            PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
            c__n_intdata_divproditemgrouping tmp = new c__n_intdata_divproditemgrouping ();
            if (tmp.FromUnboundedAnyArray (arr) > 0)
                return tmp;
            else
                return null;
        }
        return (c__n_intdata_divproditemgrouping)v.Value;
    }
}
