/*
 * Wraps a c__n_comdata_campaignactivitycontact object. Its load takes a pair of ids instead of
 * one, wraps each in a PBLong, and forwards them to the wrapped object.
 */
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific{
	[System.Diagnostics.DebuggerStepThrough]
	public class n_comdata_campaignactivitycontact:WeldaVan.VersionSpecific.n_comdataobj_detail
	{
		public n_comdata_campaignactivitycontact()
		{
			c__dotnetxmlapi.InitAssembly();
			PBSessionBase pbsession = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession);
			__nvo__ = (c__n_comdata_campaignactivitycontact)(pbsession.CreateInstance(typeof(c__n_comdata_campaignactivitycontact), ((this.GetType().Name == "n_comdata_campaignactivitycontact"))));
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal n_comdata_campaignactivitycontact(c__n_comdata_campaignactivitycontact nvo) {
			__nvo__ = nvo;
		}
		public virtual int load(int campaignactivityid, int contactid)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			int rtn;
			PBLong pbcampaignactivityid = new PBLong(campaignactivityid);
			PBLong pbcontactid = new PBLong(contactid);
				// The ids go in the same order as the parameters: campaignactivityid first,
				// contactid second. Swapping the arguments at a call site passes them to the wrong
				// parameters.
				rtn = (int)(((c__n_comdata_campaignactivitycontact)(this.__nvo__)).load(pbcampaignactivityid, pbcontactid));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
	}
}
