/*
 * Gives .NET code a quote object whose load, totals, defaults, currency, promotion, validation and
 * tax calls are forwarded to an inner object stored in __nvo__. Every method enters that object's
 * session, wraps its arguments as PB values, calls the matching inner method, casts the result
 * back and restores the earlier session. Most methods take a row number, but calculatetax takes
 * only a flag.
 */
namespace WeldaVan.VersionSpecific
{
	using Sybase.PowerBuilder;
	using System.Windows.Forms;
	
	
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_quote : n_comdataobj_detail
	{
		
		public n_comdata_quote() 
		{
			c__dotnetxmlapi.InitAssembly();
			// The last argument is true only for an exact n_comdata_quote instance and false when
			// a derived class runs this constructor.
			this.__nvo__ = (c__n_comdata_quote)Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_quote), GetType().Name == "n_comdata_quote");
				
			c__dotnetxmlapi.RestoreOldSession();
		}
		
		internal n_comdata_quote(c__n_comdata_quote nvo) 
		{
			this.__nvo__ = nvo;
		}
		
		public virtual int load(int quoteid) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			int __result;
			PBLong __op1arg1 = new PBLong(quoteid);
			__result = (int)(((c__n_comdata_quote)this.__nvo__).load(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		public virtual short calculatetotals(int row) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBLong __op1arg1 = new PBLong(row);
			__result = (short)(((c__n_comdata_quote)this.__nvo__).calculatetotals(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// This is the only method in the class whose result is cast to decimal, so any fractional
		/// part of the inner value is kept rather than cut to an integer.
		/// </summary>
		public virtual decimal getlineno(int insertposition) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			decimal __result;
			PBLong __op1arg1 = new PBLong(insertposition);
			__result = (decimal)(((c__n_comdata_quote)this.__nvo__).getlineno(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		public virtual short calculatedefaults(int row) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBLong __op1arg1 = new PBLong(row);
			__result = (short)(((c__n_comdata_quote)this.__nvo__).calculatedefaults(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		public virtual short setcurrency(int row, string currencycode) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBLong __op1arg1 = new PBLong(row);
			PBString __op1arg2 = new PBString(currencycode);
			__result = (short)(((c__n_comdata_quote)this.__nvo__).setcurrency(__op1arg1, __op1arg2));
			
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
			__result = (string)(((c__n_comdata_quote)this.__nvo__).getitemcurrency(__op1arg1, __op1arg2, __op1arg3, __op1arg4, __op1arg5, __op1arg6));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		public virtual short calculatepromotions(int row) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBLong __op1arg1 = new PBLong(row);
			__result = (short)(((c__n_comdata_quote)this.__nvo__).calculatepromotions(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// The caller's array is copied into a new unbounded PB string array, and a null array
		/// leaves that copy empty. The parameter is not ref and nothing is exported afterwards, so
		/// anything the inner call puts in the list never reaches the caller's array.
		/// </summary>
		public virtual short validate(string[] as_errorlist, bool ab_allowchange) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBArray __op1arg1 = new PBUnboundedStringArray();
			if (as_errorlist != null)
			{
				__op1arg1.AssignTranspose(as_errorlist, false);
			}
			PBBoolean __op1arg2 = new PBBoolean(ab_allowchange);
			// This overload, which carries ab_allowchange, calls the _2_ inner variant; the
			// one-argument overload calls the _1_ variant.
			__result = (short)(((c__n_comdata_quote)this.__nvo__).validate_2_345252223(__op1arg1, __op1arg2));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// Same copy-in-only handling of as_errorlist as the two-argument overload, but
		/// ab_allowchange is not sent at all.
		/// </summary>
		public virtual short validate(string[] as_errorlist) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBArray __op1arg1 = new PBUnboundedStringArray();
			if (as_errorlist != null)
			{
				__op1arg1.AssignTranspose(as_errorlist, false);
			}
			__result = (short)(((c__n_comdata_quote)this.__nvo__).validate_1_345252223(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
		
		/// <summary>
		/// Takes only the resettaxcode flag and no row, unlike the row-based calculations above.
		/// </summary>
		public virtual short calculatetax(bool resettaxcode) 
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			short __result;
			PBBoolean __op1arg1 = new PBBoolean(resettaxcode);
			__result = (short)(((c__n_comdata_quote)this.__nvo__).calculatetax(__op1arg1));
			
			c__dotnetxmlapi.RestoreOldSession();
			return __result;
		}
	}
}
