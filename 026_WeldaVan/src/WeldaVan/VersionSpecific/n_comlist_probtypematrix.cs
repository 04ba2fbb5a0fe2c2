/*
 * Wraps a runtime n_comlist_probtypematrix object and forwards four calls to it. Each call selects
 * the runtime object's session, wraps its .NET arguments in runtime types, invokes the runtime
 * method, restores the previous session and returns the result cast back to a .NET type. The two
 * array methods turn a null array into an empty runtime array.
 */
namespace WeldaVan.VersionSpecific
{
    // PowerBuilder User Object: n_comlist_probtypematrix
    #pragma warning disable CS0108, CS0114
    [global::System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_probtypematrix : n_comdataobj_list
    {
        public n_comlist_probtypematrix()
        {
            c__dotnetxmlapi.InitAssembly();
            // True only when the class name is exactly n_comlist_probtypematrix.
            base.__nvo__ = (c__n_comlist_probtypematrix)global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comlist_probtypematrix), this.GetType().Name == "n_comlist_probtypematrix");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comlist_probtypematrix(c__n_comlist_probtypematrix nvo)
        {
            base.__nvo__ = nvo;
        }

        // The PAM calls 006's ProbTypeMatrixList makes (SetPamLevel, GetPamFieldName, GetNextPamLevel,
        // BuildPamFilterSql), passed to the runtime object as the other wrappers pass theirs.
        public virtual short setpamlevel(int level)
        {
            // Every method here selects the object's own session before the runtime call and
            // restores the previous one after it.
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            // The int level is wrapped as a PBInt, and the runtime's result is cast to short.
            short __result = (short)(((c__n_comlist_probtypematrix)this.__nvo__).setpamlevel(new global::Sybase.PowerBuilder.PBInt(level)));
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual string getpamfieldname(int fieldno)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string __result = (string)(((c__n_comlist_probtypematrix)this.__nvo__).getpamfieldname(new global::Sybase.PowerBuilder.PBInt(fieldno)));
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual short getnextpamlevel(string[] levelarray)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            global::Sybase.PowerBuilder.PBArray __op1arg1 = new global::Sybase.PowerBuilder.PBUnboundedStringArray();
            // A null levelarray is never loaded, so the runtime method receives an empty array
            // instead of null.
            if (levelarray != null)
            {
                __op1arg1.AssignTranspose(levelarray, false);
            }
            // Nothing is exported back into levelarray after this call.
            short __result = (short)(((c__n_comlist_probtypematrix)this.__nvo__).getnextpamlevel_1_345252223(__op1arg1));
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

        public virtual string buildpamfiltersql(string[] levelarray, int extranetonly)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            global::Sybase.PowerBuilder.PBArray __op1arg1 = new global::Sybase.PowerBuilder.PBUnboundedStringArray();
            if (levelarray != null)
            {
                __op1arg1.AssignTranspose(levelarray, false);
            }
            // extranetonly travels as a PBInt, and the returned value is cast straight back to a
            // .NET string.
            string __result = (string)(((c__n_comlist_probtypematrix)this.__nvo__).buildpamfiltersql_2_345252223(__op1arg1, new global::Sybase.PowerBuilder.PBInt(extranetonly)));
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }
    }
    #pragma warning restore CS0108, CS0114
}
