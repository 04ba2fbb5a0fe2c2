/*
 * Wraps an inner runtime object behind a .NET class whose only call is load, keyed by an operating
 * company and a product code. The constructor creates the inner object inside the assembly context
 * and then switches back. Each load switches to the inner object's session, forwards both strings
 * as PBString, casts the result to int and then restores the prior session.
 */
namespace WeldaVan.VersionSpecific
{
	using Sybase.PowerBuilder;
	using System.Windows.Forms;
	
	
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_proditem_offline_xtra : n_comdataobj_detail
	{
		
		public n_comdata_proditem_offline_xtra() 
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_proditem_offline_xtra)Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_proditem_offline_xtra), GetType().Name == "n_comdata_proditem_offline_xtra");
				
			c__dotnetxmlapi.RestoreOldSession();
		}
		
		internal n_comdata_proditem_offline_xtra(c__n_comdata_proditem_offline_xtra nvo) 
		{
			this.__nvo__ = nvo;
		}
		
		public virtual int load(string operatingcompany, string productcode) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			int __result;
			PBString __op1arg1 = new PBString(operatingcompany);
			PBString __op1arg2 = new PBString(productcode);
			__result = (int)(((c__n_comdata_proditem_offline_xtra)this.__nvo__).load(__op1arg1, __op1arg2));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
	}
}
