/*
 * Binds n_comlist_contract to an inner c__n_comlist_contract object and forwards one extra call,
 * buildquicksearchsql, inside that object's session.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_contract : n_comdataobj_list
    {

        public n_comlist_contract()
        {
            c__dotnetxmlapi.InitAssembly();
            this.__nvo__ = 
                (c__n_comlist_contract)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comlist_contract),  GetType().Name == "n_comlist_contract");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comlist_contract(c__n_comlist_contract nvo)
        {
            this.__nvo__ = nvo;
        }

        public virtual string buildquicksearchsql(string searchtext)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string result;
            PBString l_searchtext = new PBString( searchtext);
            // The search text goes in as a PBString and the SQL string comes back from the inner
            // buildquicksearchsql; this method neither builds nor inspects it.
            result = (string)((c__n_comlist_contract)__nvo__).buildquicksearchsql( l_searchtext);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

    } // end of n_comlist_contract

}
