/*
 * Wraps an inner c__n_comdata_user object and forwards load by user code inside that object's
 * session, restoring the caller's session afterwards.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comdata_user : n_comdataobj_detail
    {

        public n_comdata_user()
        {
            c__dotnetxmlapi.InitAssembly();
            // The flag is true only when this object is exactly n_comdata_user rather than a
            // subclass.
            this.__nvo__ = 
                (c__n_comdata_user)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comdata_user),  GetType().Name == "n_comdata_user");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comdata_user(c__n_comdata_user nvo)
        {
            this.__nvo__ = nvo;
        }

        public virtual int load(string usercode)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            int result;
            // The user code travels as a PBString, and the inner result is cast to int.
            PBString l_usercode = new PBString( usercode);
            result = (int)((c__n_comdata_user)__nvo__).load( l_usercode);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

    } // end of n_comdata_user

}
