/*
 * Gives .NET callers three entry points into an inner c__n_comdata_sledger object: load by
 * operating company and sales ledger code, newrecord, and createfrommodelaccount from an operating
 * company and a model account. Every method takes the same path: it enters the inner object's
 * session, wraps string arguments as PBString, calls the inner method, casts the result and
 * restores the prior session.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comdata_sledger : n_comdataobj_detail
    {

        public n_comdata_sledger()
        {
            c__dotnetxmlapi.InitAssembly();
            // The flag is true for an exact n_comdata_sledger and false for any subclass, whose
            // GetType().Name differs.
            this.__nvo__ = 
                (c__n_comdata_sledger)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comdata_sledger),  GetType().Name == "n_comdata_sledger");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comdata_sledger(c__n_comdata_sledger nvo)
        {
            this.__nvo__ = nvo;
        }

        public virtual int load(string operatingcompany, string salesledgercode)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            int result;
            PBString l_operatingcompany = new PBString( operatingcompany);
            PBString l_salesledgercode = new PBString( salesledgercode);
            result = (int)((c__n_comdata_sledger)__nvo__).load( l_operatingcompany, l_salesledgercode);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual short newrecord()
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short result;
            // newrecord passes nothing through, and its inner result is narrowed to short, unlike
            // load, which returns int.
            result = (short)((c__n_comdata_sledger)__nvo__).newrecord();
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual short createfrommodelaccount(string operatingcompany, string modelaccount)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short result;
            PBString l_operatingcompany = new PBString( operatingcompany);
            PBString l_modelaccount = new PBString( modelaccount);
            // operatingcompany goes first and modelaccount second, each as a fresh PBString, and
            // the result is cast to short.
            result = (short)((c__n_comdata_sledger)__nvo__).createfrommodelaccount( l_operatingcompany, l_modelaccount);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

    } // end of n_comdata_sledger

}
