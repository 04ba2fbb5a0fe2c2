/*
 * Backs n_comdata_sledger_offline with an inner object of type c__n_comdata_sledger_offline_xtra
 * and forwards a two-string load to it inside that object's session.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comdata_sledger_offline : n_comdataobj_detail
    {

        public n_comdata_sledger_offline()
        {
            c__dotnetxmlapi.InitAssembly();
            // The instance created is of the _xtra inner type, but the exactness flag still
            // compares against the name n_comdata_sledger_offline, so it is true only for this
            // outer class itself.
            this.__nvo__ = 
                (c__n_comdata_sledger_offline_xtra)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comdata_sledger_offline_xtra),  GetType().Name == "n_comdata_sledger_offline");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comdata_sledger_offline(c__n_comdata_sledger_offline_xtra nvo)
        {
            // A caller that already holds a c__n_comdata_sledger_offline_xtra can wrap it here
            // without a new instance being created.
            this.__nvo__ = nvo;
        }

        public virtual int load(string operatingcompany, string sledgercode)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            int result;
            PBString l_operatingcompany = new PBString( operatingcompany);
            PBString l_sledgercode = new PBString( sledgercode);
            result = (int)((c__n_comdata_sledger_offline_xtra)__nvo__).load( l_operatingcompany, l_sledgercode);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

    } // end of n_comdata_sledger_offline

}
