/*
 * Wraps a runtime n_comlist_stockbywarehouse object and adds getitemquantity, which passes a row,
 * a column and two style values to the runtime object and returns the string it produces. The call
 * runs between selecting the object's session and restoring the previous one.
 */
namespace WeldaVan.VersionSpecific
{
    // PowerBuilder User Object: n_comlist_stockbywarehouse
    #pragma warning disable CS0108, CS0114
    [global::System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_stockbywarehouse : n_comdataobj_list
    {
        public n_comlist_stockbywarehouse()
        {
            c__dotnetxmlapi.InitAssembly();
            // The flag is true only when the class name is exactly n_comlist_stockbywarehouse.
            base.__nvo__ = (c__n_comlist_stockbywarehouse)global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comlist_stockbywarehouse), this.GetType().Name == "n_comlist_stockbywarehouse");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comlist_stockbywarehouse(c__n_comlist_stockbywarehouse nvo)
        {
            base.__nvo__ = nvo;
        }

        public virtual string getitemquantity(int row, string column, short formatstyle, short roundingstyle)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string __result;
            // row is widened from int to PBLong, and the two short style values to PBInt.
            var _row = new global::Sybase.PowerBuilder.PBLong(row);
            var _column = new global::Sybase.PowerBuilder.PBString(column);
            var _formatstyle = new global::Sybase.PowerBuilder.PBInt(formatstyle);
            var _roundingstyle = new global::Sybase.PowerBuilder.PBInt(roundingstyle);
            // The runtime string is returned without further change.
            __result = (string)((c__n_comlist_stockbywarehouse)this.__nvo__).getitemquantity(_row, _column, _formatstyle, _roundingstyle);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

    }
    #pragma warning restore CS0108, CS0114
}
