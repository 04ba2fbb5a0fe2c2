/*
 * Wraps a c__n_comdata_company object and forwards load(companyid) to it, converting the id to
 * PBLong and the result to int.
 */
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific{
	[System.Diagnostics.DebuggerStepThrough]
	public class n_comdata_company:WeldaVan.VersionSpecific.n_comdataobj_detail
	{
		public n_comdata_company()
		{
			c__dotnetxmlapi.InitAssembly();
			PBSessionBase pbsession = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession);
			__nvo__ = (c__n_comdata_company)(pbsession.CreateInstance(typeof(c__n_comdata_company), ((this.GetType().Name == "n_comdata_company"))));
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal n_comdata_company(c__n_comdata_company nvo) {
			__nvo__ = nvo;
		}
		public virtual int load(int companyid)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			int rtn;
			// The company id is wrapped as a PBLong, which matches the 32-bit int parameter.
			PBLong pbcompanyid = new PBLong(companyid);
				rtn = (int)(((c__n_comdata_company)(this.__nvo__)).load(pbcompanyid));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
	}
}
