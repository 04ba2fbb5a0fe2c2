/*
 * Wraps a runtime n_comlist_user object and adds generateuserpassword, which passes a user code to
 * the runtime object inside its session and returns the string it produces.
 */
namespace WeldaVan.VersionSpecific
{
    // PowerBuilder User Object: n_comlist_user
    #pragma warning disable CS0108, CS0114
    [global::System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_user : n_comdataobj_list
    {
        public n_comlist_user()
        {
            c__dotnetxmlapi.InitAssembly();
            // True only when the class name is exactly n_comlist_user.
            base.__nvo__ = (c__n_comlist_user)global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comlist_user), this.GetType().Name == "n_comlist_user");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comlist_user(c__n_comlist_user nvo)
        {
            base.__nvo__ = nvo;
        }

        public virtual string generateuserpassword(string usercode)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string __result;
            var _usercode = new global::Sybase.PowerBuilder.PBString(usercode);
            // usercode goes across as a PBString, and the returned text comes entirely from the
            // runtime method.
            __result = (string)((c__n_comlist_user)this.__nvo__).generateuserpassword(_usercode);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

    }
    #pragma warning restore CS0108, CS0114
}
