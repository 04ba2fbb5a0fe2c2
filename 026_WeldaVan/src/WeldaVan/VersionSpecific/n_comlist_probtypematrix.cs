namespace WeldaVan.VersionSpecific
{
    // PowerBuilder User Object: n_comlist_probtypematrix
    #pragma warning disable CS0108, CS0114
    [global::System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_probtypematrix : n_comdataobj_list
    {
        /// <summary>
        /// Builds a new list object inside the embedded runtime; the assembly session must be
        /// current while the object is created, then the caller's session is put back afterwards.
        /// </summary>
        public n_comlist_probtypematrix()
        {
            c__dotnetxmlapi.InitAssembly();
            // The flag is true only when this exact type is built, not a subclass.
            base.__nvo__ = (c__n_comlist_probtypematrix)global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comlist_probtypematrix), this.GetType().Name == "n_comlist_probtypematrix");
            c__dotnetxmlapi.RestoreOldSession();
        }

        /// <summary>
        /// Wraps an object that already exists in the runtime, so no session switch is made here.
        /// </summary>
        internal n_comlist_probtypematrix(c__n_comlist_probtypematrix nvo)
        {
            base.__nvo__ = nvo;
        }
    }
    #pragma warning restore CS0108, CS0114
}
