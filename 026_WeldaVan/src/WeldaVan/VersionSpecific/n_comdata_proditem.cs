/*
 * Gives .NET callers a product item object as typed methods that each forward to an inner object
 * stored in __nvo__. Every method runs the same steps in order: switch to the inner object's
 * session, wrap each argument as a PB value (int as PBLong, short as PBInt, DateTime as PBDate,
 * bool as PBBoolean, string as PBString), call the inner method of the same name, cast its result
 * back and restore the earlier session. The quantity and currency methods come in pairs: one
 * returns text, and its partner takes text and returns a number.
 */
namespace WeldaVan.VersionSpecific
{
	using Sybase.PowerBuilder;
	using System;
	using System.Windows.Forms;
	
	
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_proditem : n_comdataobj_detail
	{
		
		public n_comdata_proditem() 
		{
			c__dotnetxmlapi.InitAssembly();
			// The last argument is true only when the object being built is exactly
			// n_comdata_proditem; a subclass constructor passes false because GetType() then
			// reports the subclass name.
			this.__nvo__ = (c__n_comdata_proditem)Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_proditem), GetType().Name == "n_comdata_proditem");
				
			c__dotnetxmlapi.RestoreOldSession();
		}
		
		/// <summary>
		/// Wraps an inner object that already exists; unlike the public constructor it creates
		/// nothing and neither enters nor restores a session.
		/// </summary>
		internal n_comdata_proditem(c__n_comdata_proditem nvo) 
		{
			this.__nvo__ = nvo;
		}
		
		public virtual int load(string operatingcompany, string productcode) 
		{
			// The session switch comes first, so the argument wrappers and the inner call all run
			// in the inner object's session; RestoreOldSession then returns to whichever session
			// was current before.
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			int __result;
			PBString __op1arg1 = new PBString(operatingcompany);
			PBString __op1arg2 = new PBString(productcode);
			__result = (int)(((c__n_comdata_proditem)this.__nvo__).load(__op1arg1, __op1arg2));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// Takes a row and a stored integer quantity and returns the inner object's text for it;
		/// formatstyle and roundingstyle pass through unchanged as PBInt.
		/// </summary>
		public virtual string convertdatabasequantity(int row, int databasequantity, short formatstyle, short roundingstyle) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			string __result;
			PBLong __op1arg1 = new PBLong(row);
			PBLong __op1arg2 = new PBLong(databasequantity);
			PBInt __op1arg3 = new PBInt(formatstyle);
			PBInt __op1arg4 = new PBInt(roundingstyle);
			__result = (string)(((c__n_comdata_proditem)this.__nvo__).convertdatabasequantity(__op1arg1, __op1arg2, __op1arg3, __op1arg4));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// Reverses convertdatabasequantity: a text quantity goes in for the given row, and the
		/// inner result is cast back to int.
		/// </summary>
		public virtual int convertformattedquantity(int row, string formattedquantity, short formatstyle, short roundingstyle) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			int __result;
			PBLong __op1arg1 = new PBLong(row);
			PBString __op1arg2 = new PBString(formattedquantity);
			PBInt __op1arg3 = new PBInt(formatstyle);
			PBInt __op1arg4 = new PBInt(roundingstyle);
			__result = (int)(((c__n_comdata_proditem)this.__nvo__).convertformattedquantity(__op1arg1, __op1arg2, __op1arg3, __op1arg4));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// The price date is passed as a PBDate and includesymbol as a PBBoolean; the returned
		/// string comes straight from the inner call.
		/// </summary>
		public virtual string getdefaultsellingprice(int row, DateTime pricedate, string currencycode, short formatstyle, short roundingstyle, bool includesymbol) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			string __result;
			PBLong __op1arg1 = new PBLong(row);
			PBDate __op1arg2 = new PBDate(pricedate);
			PBString __op1arg3 = new PBString(currencycode);
			PBInt __op1arg4 = new PBInt(formatstyle);
			PBInt __op1arg5 = new PBInt(roundingstyle);
			PBBoolean __op1arg6 = new PBBoolean(includesymbol);
			__result = (string)(((c__n_comdata_proditem)this.__nvo__).getdefaultsellingprice(__op1arg1, __op1arg2, __op1arg3, __op1arg4, __op1arg5, __op1arg6));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		public virtual string getitemcurrency(int row, string column, string currencycode, short formatstyle, short roundingstyle, bool includesymbol) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			string __result;
			PBLong __op1arg1 = new PBLong(row);
			PBString __op1arg2 = new PBString(column);
			PBString __op1arg3 = new PBString(currencycode);
			PBInt __op1arg4 = new PBInt(formatstyle);
			PBInt __op1arg5 = new PBInt(roundingstyle);
			PBBoolean __op1arg6 = new PBBoolean(includesymbol);
			__result = (string)(((c__n_comdata_proditem)this.__nvo__).getitemcurrency(__op1arg1, __op1arg2, __op1arg3, __op1arg4, __op1arg5, __op1arg6));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// Takes the same arguments as getitemcurrency except roundingstyle, which this call does
		/// not accept.
		/// </summary>
		public virtual string getitemcurrencymask(int row, string column, string currencycode, short formatstyle, bool includesymbol) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			string __result;
			PBLong __op1arg1 = new PBLong(row);
			PBString __op1arg2 = new PBString(column);
			PBString __op1arg3 = new PBString(currencycode);
			PBInt __op1arg4 = new PBInt(formatstyle);
			PBBoolean __op1arg5 = new PBBoolean(includesymbol);
			__result = (string)(((c__n_comdata_proditem)this.__nvo__).getitemcurrencymask(__op1arg1, __op1arg2, __op1arg3, __op1arg4, __op1arg5));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// The value goes in as text along with its currency code and both style numbers; the inner
		/// result is narrowed to short.
		/// </summary>
		public virtual short setitemcurrency(int row, string column, string currencyvalue, string currencycode, short formatstyle, short roundingstyle) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBLong __op1arg1 = new PBLong(row);
			PBString __op1arg2 = new PBString(column);
			PBString __op1arg3 = new PBString(currencyvalue);
			PBString __op1arg4 = new PBString(currencycode);
			PBInt __op1arg5 = new PBInt(formatstyle);
			PBInt __op1arg6 = new PBInt(roundingstyle);
			__result = (short)(((c__n_comdata_proditem)this.__nvo__).setitemcurrency(__op1arg1, __op1arg2, __op1arg3, __op1arg4, __op1arg5, __op1arg6));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
	}
}
