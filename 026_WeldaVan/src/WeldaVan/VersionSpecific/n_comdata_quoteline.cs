/*
 * Gives .NET code a quote line object as typed methods that forward to an inner object stored in
 * __nvo__. Every call enters that object's session, wraps its arguments as PB values, calls the
 * matching inner method, casts the result back and restores the earlier session. The price,
 * discount, tax and default calculations take a row; getlineposition and setlineposition work with
 * a line's position; delaycalculatetotals and calculatevatpercentage pass a single flag. Quantity
 * and currency values cross as formatted text, and both validate overloads copy the error list in
 * and back out through ref.
 */
namespace WeldaVan.VersionSpecific
{
	using Sybase.PowerBuilder;
	using System.Windows.Forms;
	
	
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_quoteline : n_comdataobj_detail
	{
		
		public n_comdata_quoteline() 
		{
			c__dotnetxmlapi.InitAssembly();
			// The last argument is true only when the object is exactly n_comdata_quoteline; a
			// derived class passes false because GetType().Name gives its own name.
			this.__nvo__ = (c__n_comdata_quoteline)Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_quoteline), GetType().Name == "n_comdata_quoteline");
				
			c__dotnetxmlapi.RestoreOldSession();
		}
		
		/// <summary>
		/// Adopts an existing inner object without creating one and without entering or restoring a
		/// session.
		/// </summary>
		internal n_comdata_quoteline(c__n_comdata_quoteline nvo) 
		{
			this.__nvo__ = nvo;
		}
		
		public virtual short calculatedefaults(int row) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBLong __op1arg1 = new PBLong(row);
			__result = (short)(((c__n_comdata_quoteline)this.__nvo__).calculatedefaults(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// calculateprice, calculatediscount and calculatepriceanddiscount are three separate inner
		/// calls; none of these wrappers calls another, so each forwards only its own call.
		/// </summary>
		public virtual short calculateprice(int row) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBLong __op1arg1 = new PBLong(row);
			__result = (short)(((c__n_comdata_quoteline)this.__nvo__).calculateprice(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		public virtual short calculatediscount(int row) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBLong __op1arg1 = new PBLong(row);
			__result = (short)(((c__n_comdata_quoteline)this.__nvo__).calculatediscount(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// Both the row and insertposition are widened to PBLong, and the result is narrowed to
		/// short.
		/// </summary>
		public virtual short setlineposition(int row, int insertposition) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBLong __op1arg1 = new PBLong(row);
			PBLong __op1arg2 = new PBLong(insertposition);
			__result = (short)(((c__n_comdata_quoteline)this.__nvo__).setlineposition(__op1arg1, __op1arg2));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// Returns the inner position for one row cast to short, while setlineposition takes a
		/// position as an int.
		/// </summary>
		public virtual short getlineposition(int row) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBLong __op1arg1 = new PBLong(row);
			__result = (short)(((c__n_comdata_quoteline)this.__nvo__).getlineposition(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// Returns the row's quantity in the given column as text, with formatstyle and
		/// roundingstyle passed through as PBInt.
		/// </summary>
		public virtual string getitemquantity(int row, string column, short formatstyle, short roundingstyle) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			string __result;
			PBLong __op1arg1 = new PBLong(row);
			PBString __op1arg2 = new PBString(column);
			PBInt __op1arg3 = new PBInt(formatstyle);
			PBInt __op1arg4 = new PBInt(roundingstyle);
			__result = (string)(((c__n_comdata_quoteline)this.__nvo__).getitemquantity(__op1arg1, __op1arg2, __op1arg3, __op1arg4));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// Takes no rounding style, unlike getitemcurrency below; the mask comes back as a string.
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
			__result = (string)(((c__n_comdata_quoteline)this.__nvo__).getitemcurrencymask(__op1arg1, __op1arg2, __op1arg3, __op1arg4, __op1arg5));
			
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
			__result = (string)(((c__n_comdata_quoteline)this.__nvo__).getitemcurrency(__op1arg1, __op1arg2, __op1arg3, __op1arg4, __op1arg5, __op1arg6));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// The currency value arrives as text and goes to the inner call together with its code and
		/// both style numbers.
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
			__result = (short)(((c__n_comdata_quoteline)this.__nvo__).setitemcurrency(__op1arg1, __op1arg2, __op1arg3, __op1arg4, __op1arg5, __op1arg6));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// Writes a text quantity into a column, the reverse of getitemquantity; the inner result
		/// is narrowed to short.
		/// </summary>
		public virtual short setitemquantity(int row, string column, string formattedquantity, short formatstyle, short roundingstyle) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBLong __op1arg1 = new PBLong(row);
			PBString __op1arg2 = new PBString(column);
			PBString __op1arg3 = new PBString(formattedquantity);
			PBInt __op1arg4 = new PBInt(formatstyle);
			PBInt __op1arg5 = new PBInt(roundingstyle);
			__result = (short)(((c__n_comdata_quoteline)this.__nvo__).setitemquantity(__op1arg1, __op1arg2, __op1arg3, __op1arg4, __op1arg5));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// Copies the list both ways. The caller's entries go into a PB array (a null list gives an
		/// empty one), which is passed by ref so the inner call can change it, and then
		/// as_errorlist is replaced by a new array of GetSize() elements filled from it. For
		/// example, passing null when the inner call leaves two messages returns a new string[2].
		/// </summary>
		public virtual short validate(ref string[] as_errorlist, bool ab_allowchange) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBArray __op1arg1 = new PBUnboundedStringArray();
			if (as_errorlist != null)
			{
				__op1arg1.AssignTranspose(as_errorlist, false);
			}
			PBBoolean __op1arg2 = new PBBoolean(ab_allowchange);
			__result = (short)(((c__n_comdata_quoteline)this.__nvo__).validate_2_345252223(ref __op1arg1, __op1arg2));
			// A new array is always allocated here, so as_errorlist is never null on return and is
			// never the same array object the caller passed in.
			as_errorlist = new string[__op1arg1.GetSize()];
			__op1arg1.ExportTranspose(as_errorlist, false);
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// One-argument overload that forwards to the _1_ inner variant, with the same copy-in and
		/// copy-out handling of as_errorlist and no ab_allowchange.
		/// </summary>
		public virtual short validate(ref string[] as_errorlist) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBArray __op1arg1 = new PBUnboundedStringArray();
			if (as_errorlist != null)
			{
				__op1arg1.AssignTranspose(as_errorlist, false);
			}
			__result = (short)(((c__n_comdata_quoteline)this.__nvo__).validate_1_345252223(ref __op1arg1));
			as_errorlist = new string[__op1arg1.GetSize()];
			__op1arg1.ExportTranspose(as_errorlist, false);
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// The line id is widened to PBLong, and the inner result is cast back to int.
		/// </summary>
		public virtual int load(int lineid) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			int __result;
			PBLong __op1arg1 = new PBLong(lineid);
			__result = (int)(((c__n_comdata_quoteline)this.__nvo__).load(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		public virtual short calculatetax(int row) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBLong __op1arg1 = new PBLong(row);
			__result = (short)(((c__n_comdata_quoteline)this.__nvo__).calculatetax(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// Takes only the resettaxcode flag and no row, so it does not target a particular line row
		/// at this layer.
		/// </summary>
		public virtual short calculatevatpercentage(bool resettaxcode) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBBoolean __op1arg1 = new PBBoolean(resettaxcode);
			__result = (short)(((c__n_comdata_quoteline)this.__nvo__).calculatevatpercentage(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		public virtual short calculatepriceanddiscount(int row) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBLong __op1arg1 = new PBLong(row);
			__result = (short)(((c__n_comdata_quoteline)this.__nvo__).calculatepriceanddiscount(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// Passes the delay flag straight through as a PBBoolean; this wrapper keeps no state of
		/// its own about the delay.
		/// </summary>
		public virtual short delaycalculatetotals(bool delay) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBBoolean __op1arg1 = new PBBoolean(delay);
			__result = (short)(((c__n_comdata_quoteline)this.__nvo__).delaycalculatetotals(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
	}
}
