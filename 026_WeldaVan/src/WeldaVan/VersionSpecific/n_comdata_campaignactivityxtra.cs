/*
 * Wraps a c__n_comdata_campaignactivity_xtra object and forwards load(id) to it. The wrapped
 * type's name has an underscore that this class's name lacks.
 */
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific{
	[System.Diagnostics.DebuggerStepThrough]
	public class n_comdata_campaignactivityxtra:WeldaVan.VersionSpecific.n_comdataobj_detail
	{
		public n_comdata_campaignactivityxtra()
		{
			c__dotnetxmlapi.InitAssembly();
			PBSessionBase pbsession = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession);
			// The name test uses this class's own spelling, "n_comdata_campaignactivityxtra", not
			// the wrapped type's spelling.
			__nvo__ = (c__n_comdata_campaignactivity_xtra)(pbsession.CreateInstance(typeof(c__n_comdata_campaignactivity_xtra), ((this.GetType().Name == "n_comdata_campaignactivityxtra"))));
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal n_comdata_campaignactivityxtra(c__n_comdata_campaignactivity_xtra nvo) {
			__nvo__ = nvo;
		}
		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			int rtn;
			PBLong pbid = new PBLong(id);
				rtn = (int)(((c__n_comdata_campaignactivity_xtra)(this.__nvo__)).load(pbid));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
	}
}
