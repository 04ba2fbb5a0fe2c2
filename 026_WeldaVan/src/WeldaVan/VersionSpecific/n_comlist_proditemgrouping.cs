/*
 * Wraps a runtime n_comlist_proditemgrouping object and exposes its row-level set calls and save
 * to .NET code. Each method selects the object's session, wraps row, column and value in runtime
 * types, calls the runtime method of the same name, restores the previous session and returns the
 * runtime's short status as is. The four set methods differ only in the value they pass: a string,
 * a DateTime, none for setitemnull, or a double.
 */
namespace WeldaVan.VersionSpecific
{
    // PowerBuilder User Object: n_comlist_proditemgrouping
    #pragma warning disable CS0108, CS0114
    [global::System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_proditemgrouping : n_comdataobj_list
    {
        public n_comlist_proditemgrouping()
        {
            c__dotnetxmlapi.InitAssembly();
            // Passes true only for the exact class name n_comlist_proditemgrouping.
            base.__nvo__ = (c__n_comlist_proditemgrouping)global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comlist_proditemgrouping), this.GetType().Name == "n_comlist_proditemgrouping");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comlist_proditemgrouping(c__n_comlist_proditemgrouping nvo)
        {
            base.__nvo__ = nvo;
        }

        public virtual short save(bool autocommit)
        {
            // Selecting the object's own session first makes the runtime call run in that session;
            // RestoreOldSession then switches back before returning.
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            // The bool becomes a PBBoolean, and its meaning is left entirely to the runtime save
            // method.
            var _autocommit = new global::Sybase.PowerBuilder.PBBoolean(autocommit);
            __result = (short)((c__n_comlist_proditemgrouping)this.__nvo__).save(_autocommit);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short setitem(int row, string column, string value)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            // row arrives as an int and is wrapped as a PBLong, the type the runtime method takes.
            var _row = new global::Sybase.PowerBuilder.PBLong(row);
            var _column = new global::Sybase.PowerBuilder.PBString(column);
            var _value = new global::Sybase.PowerBuilder.PBString(value);
            __result = (short)((c__n_comlist_proditemgrouping)this.__nvo__).setitem(_row, _column, _value);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short setitemdatetime(int row, string column, System.DateTime value)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            var _row = new global::Sybase.PowerBuilder.PBLong(row);
            var _column = new global::Sybase.PowerBuilder.PBString(column);
            // The DateTime is wrapped as a PBDateTime with no conversion done here.
            var _value = new global::Sybase.PowerBuilder.PBDateTime(value);
            __result = (short)((c__n_comlist_proditemgrouping)this.__nvo__).setitemdatetime(_row, _column, _value);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short setitemnull(int row, string column)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            var _row = new global::Sybase.PowerBuilder.PBLong(row);
            var _column = new global::Sybase.PowerBuilder.PBString(column);
            // No value is passed; only row and column reach the runtime call.
            __result = (short)((c__n_comlist_proditemgrouping)this.__nvo__).setitemnull(_row, _column);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short setitemnumber(int row, string column, double value)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            var _row = new global::Sybase.PowerBuilder.PBLong(row);
            var _column = new global::Sybase.PowerBuilder.PBString(column);
            // value is passed as a PBDouble, so a whole number such as 5 arrives as 5.0.
            var _value = new global::Sybase.PowerBuilder.PBDouble(value);
            __result = (short)((c__n_comlist_proditemgrouping)this.__nvo__).setitemnumber(_row, _column, _value);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

    }
    #pragma warning restore CS0108, CS0114
}
