/*
 * Lets .NET code drive an inner c__n_comdata_quote_xtra object. The public constructor creates
 * that object in the current PowerBuilder session, and the internal one adopts an existing
 * instance. load enters that object's session, passes the id as a PBLong, calls through and then
 * restores the previous session.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comdata_quote_xtra : n_comdataobj_detail
    {

        public n_comdata_quote_xtra()
        {
            c__dotnetxmlapi.InitAssembly();
            // The second argument is true only when the runtime type is exactly
            // n_comdata_quote_xtra; a derived class passes false.
            this.__nvo__ = 
                (c__n_comdata_quote_xtra)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comdata_quote_xtra),  GetType().Name == "n_comdata_quote_xtra");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comdata_quote_xtra(c__n_comdata_quote_xtra nvo)
        {
            this.__nvo__ = nvo;
        }

        public virtual int load(int id)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            int result;
            PBLong l_id = new PBLong( id);
            result = (int)((c__n_comdata_quote_xtra)__nvo__).load( l_id);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

    } // end of n_comdata_quote_xtra

}
