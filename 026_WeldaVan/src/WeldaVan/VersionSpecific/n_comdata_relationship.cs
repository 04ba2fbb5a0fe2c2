/*
 * Forwards a three-key load to an inner c__n_comdata_relationship object. The object is either
 * created in the current session or handed to the internal constructor, and each call is bracketed
 * by InitSession and RestoreOldSession.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comdata_relationship : n_comdataobj_detail
    {

        public n_comdata_relationship()
        {
            c__dotnetxmlapi.InitAssembly();
            this.__nvo__ = 
                (c__n_comdata_relationship)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comdata_relationship),  GetType().Name == "n_comdata_relationship");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comdata_relationship(c__n_comdata_relationship nvo)
        {
            this.__nvo__ = nvo;
        }

        public virtual int load(string relationshiptype, string fromid, string toid)
        {
            // The inner load runs inside the inner object's own session; RestoreOldSession
            // afterwards returns to the session that was current before.
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            int result;
            PBString l_relationshiptype = new PBString( relationshiptype);
            PBString l_fromid = new PBString( fromid);
            PBString l_toid = new PBString( toid);
            // The arguments reach the inner load in the order relationship type, from id, to id;
            // the int cast of its result is returned as is.
            result = (int)((c__n_comdata_relationship)__nvo__).load( l_relationshiptype, l_fromid, l_toid);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

    } // end of n_comdata_relationship

}
