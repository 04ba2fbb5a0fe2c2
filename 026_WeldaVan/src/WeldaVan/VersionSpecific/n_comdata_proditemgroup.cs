/*
 * Gives .NET code a wrapper around an inner runtime object with one call, load. Note the argument
 * order: the group code comes before the company code, and the strings are forwarded in that same
 * order. Like the other wrappers, the call runs inside the inner object's session and switches
 * back afterwards.
 */
namespace WeldaVan.VersionSpecific
{
	using Sybase.PowerBuilder;
	using System.Windows.Forms;
	
	
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_proditemgroup : n_comdataobj_detail
	{
		
		public n_comdata_proditemgroup() 
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_proditemgroup)Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_proditemgroup), GetType().Name == "n_comdata_proditemgroup");
				
			c__dotnetxmlapi.RestoreOldSession();
		}
		
		internal n_comdata_proditemgroup(c__n_comdata_proditemgroup nvo) 
		{
			this.__nvo__ = nvo;
		}
		
		public virtual int load(string groupcode, string opcocode) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			int __result;
			PBString __op1arg1 = new PBString(groupcode);
			PBString __op1arg2 = new PBString(opcocode);
			__result = (int)(((c__n_comdata_proditemgroup)this.__nvo__).load(__op1arg1, __op1arg2));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
	}
}
