// PFC service pfc_n_cst_dssrv (compfc.pbl, not part of this source): the members 026 calls, written from its callers.
using Sybase.PowerBuilder;

[PBGroup("pfc_n_cst_dssrv", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__pfc_n_cst_dssrv : PBNonVisualObject
{
    /// <summary>Sets an item from its text, converted to the column's type; 1, or -1 when it does not convert.</summary>
    public virtual PBInt of_setitem(PBLong al_row, PBString as_column, PBString as_value)
    {
        // Needs of_setrequestor to have run first. A null answer becomes "", and lowercasing makes
        // "CHAR(20)" match StartsWith("char").
        string coltype = ((string)ids_requestor.Describe(as_column + new PBString(".ColType")) ?? "").ToLowerInvariant();
        // Null is checked before the type, so a null value is set as null in a column of any type.
        if ((bool)PBSystemFunctions.IsNull(as_value)) return ids_requestor.SetItem(al_row, as_column, (object)null);
        // Text-like types, and the "!" or empty answers from Describe, take the text unchanged.
        if (coltype.StartsWith("char") || coltype.StartsWith("varchar") || coltype == "string" || coltype == "!" || coltype == "") return ids_requestor.SetItem(al_row, as_column, as_value);
        // Only date values are checked; datetime and time values go straight to conversion.
        if (coltype == "date") { if (!(bool)PBSystemFunctions.IsDate(as_value)) return new PBInt(-1); return ids_requestor.SetItem(al_row, as_column, PBSystemFunctions.Date(as_value)); }
        if (coltype == "datetime" || coltype == "timestamp") return ids_requestor.SetItem(al_row, as_column, PBSystemFunctions.DateTime(as_value));
        if (coltype == "time") return ids_requestor.SetItem(al_row, as_column, PBSystemFunctions.Time(as_value));
        // Every remaining type counts as numeric: "12.5" passes IsNumber and is set as the decimal
        // 12.5, while "abc" returns -1 without touching the row.
        if (!(bool)PBSystemFunctions.IsNumber(as_value)) return new PBInt(-1);
        return ids_requestor.SetItem(al_row, as_column, PBSystemFunctions.Dec(as_value));
    }

    /// <summary>The names of the DataWindow's objects of a type ("*" any) in a band ("*" any), optionally only visible ones.</summary>
    public virtual PBInt of_getobjects_4_345252223(ref PBArray as_objlist, PBString as_objtype, PBString as_band, PBBoolean ab_visibleonly)
    {
        // The list is emptied first, so it holds only matches, and a call with no match gives 0.
        as_objlist.AssignFrom(new PBUnboundedStringArray());
        // Describe answers with tab-separated object names, and empty entries are dropped.
        string all = ids_requestor.Describe(new PBString("DataWindow.Objects"));
        foreach (var name in (all ?? "").Split(new[] { '\t' }, System.StringSplitOptions.RemoveEmptyEntries))
        {
            // The type and the band are compared case-insensitively, and "*" skips that filter.
            if ((string)as_objtype != "*" && !string.Equals((string)ids_requestor.Describe(new PBString(name + ".Type")), as_objtype, System.StringComparison.OrdinalIgnoreCase)) continue;
            if ((string)as_band != "*" && !string.Equals((string)ids_requestor.Describe(new PBString(name + ".Band")), as_band, System.StringComparison.OrdinalIgnoreCase)) continue;
            // Only a Visible value of exactly "0" is left out, so any other answer counts as
            // visible.
            if ((bool)ab_visibleonly && (string)ids_requestor.Describe(new PBString(name + ".Visible")) == "0") continue;
            as_objlist.Add(new PBString(name));
        }
        // The count is narrowed to short for the PBInt result.
        return new PBInt((short)as_objlist.Count);
    }
    /// <summary>
    /// Every method here reads from or writes to this datastore, and of_setrequestor sets it.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "ids_requestor", null, "pfc_n_cst_dssrv", null, null, PBModifier.Protected, "")]
    protected c__n_ds ids_requestor;

    /// <summary>
    /// Takes any datastore, null included, and always returns 1.
    /// </summary>
    public virtual PBInt of_setrequestor(c__n_ds ads_requestor) { ids_requestor = ads_requestor; return new PBInt(1); }

    /// <summary>The item of a row and column as text, whatever the column's type (null stays null).</summary>
    public virtual PBString of_getitem(PBLong al_row, PBString as_column, PBDWBufferValue adw_buffer, PBBoolean ab_orig_value)
    {
        string coltype = ((string)ids_requestor.Describe(as_column + new PBString(".ColType")) ?? "").ToLowerInvariant();
        // Unlike of_setitem, the "!" and empty answers are not treated as text here; they fall
        // through to GetItemNumber.
        if (coltype.StartsWith("char") || coltype.StartsWith("varchar") || coltype == "string")
            return ids_requestor.GetItemString(al_row, as_column, adw_buffer, ab_orig_value);
        if (coltype == "date") return PBSystemFunctions.String(ids_requestor.GetItemDate(al_row, as_column, adw_buffer, ab_orig_value));
        if (coltype == "datetime" || coltype == "timestamp") return PBSystemFunctions.String(ids_requestor.GetItemDateTime(al_row, as_column, adw_buffer, ab_orig_value));
        if (coltype == "time") return PBSystemFunctions.String(ids_requestor.GetItemTime(al_row, as_column, adw_buffer, ab_orig_value));
        // Decimal, number, real and double go through GetItemDecimal; other types, such as long or
        // int, go through GetItemNumber.
        if (coltype.StartsWith("decimal") || coltype == "number" || coltype.StartsWith("real") || coltype == "double")
            return PBSystemFunctions.String(ids_requestor.GetItemDecimal(al_row, as_column, adw_buffer, ab_orig_value));
        return PBSystemFunctions.String(ids_requestor.GetItemNumber(al_row, as_column, adw_buffer, ab_orig_value));
    }
    /// <summary>
    /// Reads the current value from the primary buffer.
    /// </summary>
    public virtual PBString of_getitem(PBLong al_row, PBString as_column) { return of_getitem(al_row, as_column, new PBDWBufferValue(PBDWBuffer.Primary), new PBBoolean(false)); }
}
