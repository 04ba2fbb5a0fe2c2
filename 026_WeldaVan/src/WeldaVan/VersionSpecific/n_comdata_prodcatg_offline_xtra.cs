/*
 * Gives .NET callers a class that wraps an inner runtime object and offers one load call taking
 * two strings. The constructor enters the assembly context, creates the inner object in the
 * current session and switches back. The load method switches to the inner object's session, wraps
 * both strings as PBString, forwards them, casts the result to int and restores the earlier
 * session.
 */
namespace WeldaVan.VersionSpecific
{
	using Sybase.PowerBuilder;
	using System.Windows.Forms;
	
	
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_prodcatg_offline_xtra : n_comdataobj_detail
	{
		
		public n_comdata_prodcatg_offline_xtra() 
		{
			c__dotnetxmlapi.InitAssembly();
			// The final flag is true only when the object being built is exactly this class,
			// because a subclass's GetType().Name returns the subclass name.
			this.__nvo__ = (c__n_comdata_prodcatg_offline_xtra)Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_prodcatg_offline_xtra), GetType().Name == "n_comdata_prodcatg_offline_xtra");
				
			c__dotnetxmlapi.RestoreOldSession();
		}
		
		internal n_comdata_prodcatg_offline_xtra(c__n_comdata_prodcatg_offline_xtra nvo) 
		{
			this.__nvo__ = nvo;
		}
		
		public virtual int load(string operatingcompany, string categorycode) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			int __result;
			PBString __op1arg1 = new PBString(operatingcompany);
			PBString __op1arg2 = new PBString(categorycode);
			__result = (int)(((c__n_comdata_prodcatg_offline_xtra)this.__nvo__).load(__op1arg1, __op1arg2));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
	}
}
