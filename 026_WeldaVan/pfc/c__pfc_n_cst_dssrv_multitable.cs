// PFC service pfc_n_cst_dssrv_multitable (compfc.pbl, not part of this source): the members 026 calls, written from its callers.
using Sybase.PowerBuilder;

[PBGroup("pfc_n_cst_dssrv_multitable", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__pfc_n_cst_dssrv_multitable : c__n_cst_dssrv
{
    /// <summary>
    /// One entry per registered table, with its key column names and updatable column names as
    /// plain strings.
    /// </summary>
    sealed class UpdateTable { public string Table; public string[] Keys; public string[] Columns; }
    /// <summary>
    /// Entries are kept in registration order, and of_update works through them in that order.
    /// </summary>
    readonly System.Collections.Generic.List<UpdateTable> tables = new System.Collections.Generic.List<UpdateTable>();

    /// <summary>Registers a table for update with its key and updatable columns.</summary>
    public virtual PBInt of_addtoupdate_3_1718855842(PBString as_table, PBArray as_keycolumns, PBArray as_updateable_cols)
    {
        // A null or blank table name returns -1 and registers nothing.
        if ((bool)PBSystemFunctions.IsNull(as_table) || ((string)as_table).Trim() == "") return new PBInt(-1);
        // Registering a table again, in any case, replaces the earlier entry and moves it to the
        // end.
        tables.RemoveAll(t => string.Equals(t.Table, as_table, System.StringComparison.OrdinalIgnoreCase));
        tables.Add(new UpdateTable
        {
            Table = as_table,
            Keys = System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Select(System.Linq.Enumerable.Cast<object>(as_keycolumns), k => (string)PBSystemFunctions.String(k))),
            Columns = System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Select(System.Linq.Enumerable.Cast<object>(as_updateable_cols), k => (string)PBSystemFunctions.String(k)))
        });
        return new PBInt(1);
    }

    /// <summary>Updates each registered table in turn (UpdateTable, keys and updatable columns switched per table).</summary>
    public virtual PBInt of_update(PBBoolean ab_accepttext, PBBoolean ab_resetflag)
    {
        // With nothing registered, -1 is returned without touching the datastore.
        if (tables.Count == 0) return new PBInt(-1);
        string all = ids_requestor.Describe(new PBString("DataWindow.Objects"));
        var columns = new System.Collections.Generic.List<string>();
        int n = (int)PBSystemFunctions.Long(ids_requestor.Describe(new PBString("DataWindow.Column.Count")));
        // Column names are read by position, from #1 to #n.
        for (int i = 1; i <= n; i++) columns.Add(ids_requestor.Describe(new PBString("#" + i + ".Name")));
        foreach (var t in tables)
        {
            // For table "orders" with key id, updatable qty, and columns id, qty and note, this
            // builds: DataWindow.Table.UpdateTable="orders" id.Key=Yes id.Update=Yes qty.Key=No
            // qty.Update=Yes note.Key=No note.Update=No.
            var mod = new System.Text.StringBuilder("DataWindow.Table.UpdateTable=\"" + t.Table + "\"");
            foreach (var c in columns)
            {
                bool key = System.Array.Exists(t.Keys, k => string.Equals(k, c, System.StringComparison.OrdinalIgnoreCase));
                // A key column is always marked updatable, even when it is missing from the
                // updatable list.
                bool upd = key || System.Array.Exists(t.Columns, k => string.Equals(k, c, System.StringComparison.OrdinalIgnoreCase));
                mod.Append(" " + c + ".Key=" + (key ? "Yes" : "No") + " " + c + ".Update=" + (upd ? "Yes" : "No"));
            }
            string err = ids_requestor.Modify(new PBString(mod.ToString()));
            // A non-empty answer from Modify stops the loop with -1, and tables already updated
            // stay updated.
            if (!string.IsNullOrEmpty(err)) return new PBInt(-1);
            // Update flags are kept, so the next table still sees the changed rows; any result
            // other than 1 stops the loop.
            if ((short)ids_requestor.Update(ab_accepttext, new PBBoolean(false)) != 1) return new PBInt(-1);
        }
        // Flags are reset only once, after every table has updated.
        if ((bool)ab_resetflag) ids_requestor.ResetUpdate();
        return new PBInt(1);
    }
}

[PBGroup("n_cst_dssrv_multitable", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__n_cst_dssrv_multitable : c__pfc_n_cst_dssrv_multitable
{
}
