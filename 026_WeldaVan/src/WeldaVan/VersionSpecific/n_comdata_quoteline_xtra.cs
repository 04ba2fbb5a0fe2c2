/*
 * Wraps an inner runtime object whose only .NET call is load, keyed by an integer line id that is
 * passed as a PBLong. The constructor creates the inner object inside the assembly context and
 * then switches back. Each load enters the inner object's session, casts the result to int and
 * restores the prior session.
 */
namespace WeldaVan.VersionSpecific
{
	using Sybase.PowerBuilder;
	using System.Windows.Forms;
	
	
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_quoteline_xtra : n_comdataobj_detail
	{
		
		public n_comdata_quoteline_xtra() 
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_quoteline_xtra)Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_quoteline_xtra), GetType().Name == "n_comdata_quoteline_xtra");
				
			c__dotnetxmlapi.RestoreOldSession();
		}
		
		internal n_comdata_quoteline_xtra(c__n_comdata_quoteline_xtra nvo) 
		{
			this.__nvo__ = nvo;
		}
		
		public virtual int load(int lineid) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			int __result;
			PBLong __op1arg1 = new PBLong(lineid);
			__result = (int)(((c__n_comdata_quoteline_xtra)this.__nvo__).load(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
	}
}
