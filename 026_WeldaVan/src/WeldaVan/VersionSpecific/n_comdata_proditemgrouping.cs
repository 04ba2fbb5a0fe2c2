/*
 * Wraps an inner runtime object with a load call keyed by three strings: a group code, a company
 * code and a product reference. Each string is wrapped as a PBString and passed in that order. The
 * result is cast to int. The inner object's session is entered before the call and the previous
 * session is restored after it.
 */
namespace WeldaVan.VersionSpecific
{
	using Sybase.PowerBuilder;
	using System.Windows.Forms;
	
	
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_proditemgrouping : n_comdataobj_detail
	{
		
		public n_comdata_proditemgrouping() 
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_proditemgrouping)Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_proditemgrouping), GetType().Name == "n_comdata_proditemgrouping");
				
			c__dotnetxmlapi.RestoreOldSession();
		}
		
		internal n_comdata_proditemgrouping(c__n_comdata_proditemgrouping nvo) 
		{
			this.__nvo__ = nvo;
		}
		
		public virtual int load(string groupcode, string opcocode, string prodref) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			int __result;
			PBString __op1arg1 = new PBString(groupcode);
			PBString __op1arg2 = new PBString(opcocode);
			PBString __op1arg3 = new PBString(prodref);
			__result = (int)(((c__n_comdata_proditemgrouping)this.__nvo__).load(__op1arg1, __op1arg2, __op1arg3));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
	}
}
