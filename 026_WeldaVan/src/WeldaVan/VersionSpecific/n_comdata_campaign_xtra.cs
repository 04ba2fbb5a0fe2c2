/*
 * Wraps a c__n_comdata_campaign_xtra object; load(id) converts the id to PBLong, calls the wrapped
 * load and returns its result as int.
 */
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific{
	[System.Diagnostics.DebuggerStepThrough]
	public class n_comdata_campaign_xtra:WeldaVan.VersionSpecific.n_comdataobj_detail
	{
		public n_comdata_campaign_xtra()
		{
			c__dotnetxmlapi.InitAssembly();
			PBSessionBase pbsession = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession);
			__nvo__ = (c__n_comdata_campaign_xtra)(pbsession.CreateInstance(typeof(c__n_comdata_campaign_xtra), ((this.GetType().Name == "n_comdata_campaign_xtra"))));
			c__dotnetxmlapi.RestoreOldSession();
		}

		/// <summary>
		/// Takes an existing object; no new instance is created and the session is not touched.
		/// </summary>
		internal n_comdata_campaign_xtra(c__n_comdata_campaign_xtra nvo) {
			__nvo__ = nvo;
		}
		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			int rtn;
			PBLong pbid = new PBLong(id);
				rtn = (int)(((c__n_comdata_campaign_xtra)(this.__nvo__)).load(pbid));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
	}
}
