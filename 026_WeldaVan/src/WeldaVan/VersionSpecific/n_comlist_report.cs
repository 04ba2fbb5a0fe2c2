/*
 * Wraps a runtime n_comlist_report object and gives .NET code its row editing, report setup,
 * retrieval criteria, describe and save calls. Each method selects the object's own session, wraps
 * the .NET arguments in runtime types, calls the runtime method, restores the previous session and
 * returns the result cast back. Arrays go through unbounded runtime arrays: setretrievalcriteria
 * only sends one in, while the two get methods send the caller's array in by reference and then
 * replace it with a new array sized to what the runtime left.
 */
namespace WeldaVan.VersionSpecific
{
    // PowerBuilder User Object: n_comlist_report
    #pragma warning disable CS0108, CS0114
    [global::System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_report : n_comdataobj_list
    {
        public n_comlist_report()
        {
            c__dotnetxmlapi.InitAssembly();
            // True only when the class name is exactly n_comlist_report; a subclass named
            // otherwise passes false.
            base.__nvo__ = (c__n_comlist_report)global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comlist_report), this.GetType().Name == "n_comlist_report");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comlist_report(c__n_comlist_report nvo)
        {
            base.__nvo__ = nvo;
        }

        public virtual short deleterow(int row)
        {
            // Every method here brackets its runtime call between InitSession on this object's
            // session and RestoreOldSession.
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            var _row = new global::Sybase.PowerBuilder.PBLong(row);
            // The runtime's status comes back as a short, and its values are not interpreted here.
            __result = (short)((c__n_comlist_report)this.__nvo__).deleterow(_row);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual int insertrow(int position)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            int __result;
            var _position = new global::Sybase.PowerBuilder.PBLong(position);
            // Unlike the other calls, insertrow returns an int taken from the runtime result;
            // position is widened to a PBLong.
            __result = (int)((c__n_comlist_report)this.__nvo__).insertrow(_position);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short setitem(int row, string column, string value)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            var _row = new global::Sybase.PowerBuilder.PBLong(row);
            var _column = new global::Sybase.PowerBuilder.PBString(column);
            var _value = new global::Sybase.PowerBuilder.PBString(value);
            // setitem passes the value as text, while setitemdatetime and setitemnumber pass a
            // DateTime or a double instead.
            __result = (short)((c__n_comlist_report)this.__nvo__).setitem(_row, _column, _value);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short setitemdatetime(int row, string column, System.DateTime value)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            var _row = new global::Sybase.PowerBuilder.PBLong(row);
            var _column = new global::Sybase.PowerBuilder.PBString(column);
            var _value = new global::Sybase.PowerBuilder.PBDateTime(value);
            __result = (short)((c__n_comlist_report)this.__nvo__).setitemdatetime(_row, _column, _value);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short setitemnumber(int row, string column, double value)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            var _row = new global::Sybase.PowerBuilder.PBLong(row);
            var _column = new global::Sybase.PowerBuilder.PBString(column);
            var _value = new global::Sybase.PowerBuilder.PBDouble(value);
            __result = (short)((c__n_comlist_report)this.__nvo__).setitemnumber(_row, _column, _value);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short setreport(string report, string reportlibrary)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            var _report = new global::Sybase.PowerBuilder.PBString(report);
            var _reportlibrary = new global::Sybase.PowerBuilder.PBString(reportlibrary);
            // Both names are passed unchanged as strings, in this order.
            __result = (short)((c__n_comlist_report)this.__nvo__).setreport(_report, _reportlibrary);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short setreportsyntax(string reportsyntax)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            var _reportsyntax = new global::Sybase.PowerBuilder.PBString(reportsyntax);
            // The whole syntax goes across as one string.
            __result = (short)((c__n_comlist_report)this.__nvo__).setreportsyntax(_reportsyntax);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short setretrievalcriteria(string[] criterialist)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            global::Sybase.PowerBuilder.PBArray _criterialist = new global::Sybase.PowerBuilder.PBUnboundedStringArray();
            // A null list is skipped, so the runtime receives an empty array.
            if (criterialist != null) _criterialist.AssignTranspose((System.Array)criterialist, false);
            // This method writes nothing back into criterialist after the call.
            __result = (short)((c__n_comlist_report)this.__nvo__).setretrievalcriteria_1_345252223(_criterialist);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short getretrievalcriteria(ref string[] criterialist)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            global::Sybase.PowerBuilder.PBArray _criterialist = new global::Sybase.PowerBuilder.PBUnboundedStringArray();
            // The caller's current entries are loaded first, so the runtime method sees them as
            // the starting value of its by-ref argument.
            if (criterialist != null) _criterialist.AssignTranspose((System.Array)criterialist, false);
            __result = (short)((c__n_comlist_report)this.__nvo__).getretrievalcriteria_1_345252223(ref _criterialist);
            // criterialist is replaced by a new array sized from the runtime array; for example,
            // if the runtime leaves three entries, the caller gets a new string[3] filled by
            // ExportTranspose, whatever length it passed in.
            criterialist = new string[_criterialist.GetSize()];
            _criterialist.ExportTranspose((System.Array)criterialist, false);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short getretrievalcriteriaany(ref object[] criterialist)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            // Follows the same flow as getretrievalcriteria, but uses an any-typed runtime array,
            // so entries come back as object rather than string.
            global::Sybase.PowerBuilder.PBArray _criterialist = new global::Sybase.PowerBuilder.PBUnboundedAnyArray();
            if (criterialist != null) _criterialist.AssignTranspose((System.Array)criterialist, false);
            __result = (short)((c__n_comlist_report)this.__nvo__).getretrievalcriteriaany_1_1875022546(ref _criterialist);
            // Even a null criterialist on entry comes back as a non-null array, possibly of length
            // zero.
            criterialist = new object[_criterialist.GetSize()];
            _criterialist.ExportTranspose((System.Array)criterialist, false);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual string describe(string propertylist)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string __result;
            var _propertylist = new global::Sybase.PowerBuilder.PBString(propertylist);
            // propertylist goes in as one string, and the runtime's answer comes back as a string.
            __result = (string)((c__n_comlist_report)this.__nvo__).describe(_propertylist);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short save(bool autocommit)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            // autocommit is passed to the runtime save as a PBBoolean.
            var _autocommit = new global::Sybase.PowerBuilder.PBBoolean(autocommit);
            __result = (short)((c__n_comlist_report)this.__nvo__).save(_autocommit);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short setitemnull(int row, string column)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            var _row = new global::Sybase.PowerBuilder.PBLong(row);
            var _column = new global::Sybase.PowerBuilder.PBString(column);
            // Only row and column are passed, and no value argument exists.
            __result = (short)((c__n_comlist_report)this.__nvo__).setitemnull(_row, _column);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

    }
    #pragma warning restore CS0108, CS0114
}
