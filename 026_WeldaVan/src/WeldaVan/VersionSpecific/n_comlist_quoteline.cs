/*
 * Wraps a runtime n_comlist_quoteline object and adds three formatting reads. Each one selects the
 * object's session, wraps row, column and the style settings in runtime types, calls the runtime
 * method of the same name, restores the previous session and returns the string it gives back. The
 * two currency methods also pass a currency code and an include-symbol flag, and the mask method
 * takes no rounding style.
 */
namespace WeldaVan.VersionSpecific
{
    // PowerBuilder User Object: n_comlist_quoteline
    #pragma warning disable CS0108, CS0114
    [global::System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_quoteline : n_comdataobj_list
    {
        public n_comlist_quoteline()
        {
            c__dotnetxmlapi.InitAssembly();
            // The flag is true only when the class name is exactly n_comlist_quoteline.
            base.__nvo__ = (c__n_comlist_quoteline)global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comlist_quoteline), this.GetType().Name == "n_comlist_quoteline");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comlist_quoteline(c__n_comlist_quoteline nvo)
        {
            base.__nvo__ = nvo;
        }

        public virtual string getitemquantity(int row, string column, short formatstyle, short roundingstyle)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string __result;
            // row is an int here but travels as a PBLong.
            var _row = new global::Sybase.PowerBuilder.PBLong(row);
            var _column = new global::Sybase.PowerBuilder.PBString(column);
            // Both style values are shorts widened to PBInt; what each number selects is decided
            // by the runtime method.
            var _formatstyle = new global::Sybase.PowerBuilder.PBInt(formatstyle);
            var _roundingstyle = new global::Sybase.PowerBuilder.PBInt(roundingstyle);
            __result = (string)((c__n_comlist_quoteline)this.__nvo__).getitemquantity(_row, _column, _formatstyle, _roundingstyle);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual string getitemcurrency(int row, string column, string currencycode, short formatstyle, short roundingstyle, bool includesymbol)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string __result;
            var _row = new global::Sybase.PowerBuilder.PBLong(row);
            var _column = new global::Sybase.PowerBuilder.PBString(column);
            // currencycode is wrapped as a PBString just as given, with no check here.
            var _currencycode = new global::Sybase.PowerBuilder.PBString(currencycode);
            var _formatstyle = new global::Sybase.PowerBuilder.PBInt(formatstyle);
            var _roundingstyle = new global::Sybase.PowerBuilder.PBInt(roundingstyle);
            // includesymbol becomes a PBBoolean and goes last in the runtime call.
            var _includesymbol = new global::Sybase.PowerBuilder.PBBoolean(includesymbol);
            __result = (string)((c__n_comlist_quoteline)this.__nvo__).getitemcurrency(_row, _column, _currencycode, _formatstyle, _roundingstyle, _includesymbol);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual string getitemcurrencymask(int row, string column, string currencycode, short formatstyle, bool includesymbol)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string __result;
            var _row = new global::Sybase.PowerBuilder.PBLong(row);
            var _column = new global::Sybase.PowerBuilder.PBString(column);
            var _currencycode = new global::Sybase.PowerBuilder.PBString(currencycode);
            var _formatstyle = new global::Sybase.PowerBuilder.PBInt(formatstyle);
            var _includesymbol = new global::Sybase.PowerBuilder.PBBoolean(includesymbol);
            // Unlike getitemcurrency, no rounding style is passed, so the runtime call takes five
            // arguments instead of six.
            __result = (string)((c__n_comlist_quoteline)this.__nvo__).getitemcurrencymask(_row, _column, _currencycode, _formatstyle, _includesymbol);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

    }
    #pragma warning restore CS0108, CS0114
}
