/*
 * Drives the ids_data datastore for list data. It switches its DataObject between the list
 * definition in is_dwlist and a quick-search definition named is_dwlist plus "_quicksearch",
 * rebinding io_transactionobject after every switch. It also rewrites the datastore's SQL to
 * replace ORDER BY or to add TOP/START AT limits, then retrieves. retrievequicksearch calls
 * setretrievemethod(2) before retrieving with one string argument. builddefaultexclusionsql checks
 * the catalog for a statusflag column on is_maintablename and returns a filter that excludes 'D'
 * rows.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;
using System.Windows.Forms;

[PBGroupAttribute("n_internaldataobj_list", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
partial class c__n_internaldataobj_list : c__n_internaldataobj
{
	public c__n_internaldataobj_list()
	{
		_init();
	}

    // constants
		[PBConstantAttribute]
		[PBVariableAttribute(VariableTypeKind.kInstanceVar, "is_qspostfix", null, "n_internaldataobj_list", "_quicksearch", typeof(PBString), PBModifier.Public, "= '_quicksearch'")]
		public static PBString is_qspostfix = new PBString("_quicksearch");

    // instance variables
		[PBVariableAttribute(VariableTypeKind.kInstanceVar, "is_dwlist", null, "n_internaldataobj_list", null, null, PBModifier.Public, "")]
		public PBString is_dwlist = PBString.DefaultValue;

    // functions
		[PBFunctionAttribute("buildquicksearchsql", new string[] {"string"}, PBModifier.Public, PBFunctionType.kUserFunction)]
		public virtual PBString buildquicksearchsql(PBString searchtext)
		{
			// Here the search text is ignored and an empty string is always returned.
			return (new PBString(""));
		}

		[PBFunctionAttribute("builddefaultexclusionsql", new string[] {}, PBModifier.Public, PBFunctionType.kUserFunction)]
		public virtual PBString builddefaultexclusionsql()
		{
			PBString ls_defaultexclusion=PBString.DefaultValue;
			PBInt li_rowcount=PBInt.DefaultValue;
			PBLong procstatus;


			// A blank or null main table raises an error through the application error object and
			// returns an empty string without querying the catalog.
			if(is_maintablename==new PBString("")||PBSystemFunctions.IsNull(is_maintablename))
			{
				getappobj().geterror().throwerror(new PBString("Error"),new PBString("Main table not defined in ")+ClassName());
				return new PBString("");
				
			}
			do {
				SQL.MigrationSelect(this, new PBTransaction(io_transactionobject), out procstatus,  "select count (*) from sys.SYSCOLUMNs where tname = ", is_maintablename,  " and cname ='statusflag' "	                     ,  out li_rowcount);
			} while(!c__f_validateconnection.f_validateconnection((io_transactionobject)));
			// Only a count of exactly 1 produces a filter, e.g. table customer gives `
			// "dba"."customer"."statusflag" <> 'D' ` with leading and trailing spaces, ready to
			// concatenate.
			if(li_rowcount==1)
			{
				ls_defaultexclusion=new PBString(" \"dba\".\"")+is_maintablename+new PBString("\".\"statusflag\" <> ")+new PBString("'D' ");
			}
			else{
				ls_defaultexclusion=new PBString("");
				
			}
			return ls_defaultexclusion;
		}

		[PBFunctionAttribute("getinternalquicksearch", new string[] {}, PBModifier.Protected, PBFunctionType.kUserFunction)]
		public virtual c__n_internal_quicksearchsql getinternalquicksearch()
		{
			c__n_internal_quicksearchsql ln_intqs=null;

			// Each call creates a new instance bound to this object's application object, so
			// callers do not share one quick-search builder.
			ln_intqs = (c__n_internal_quicksearchsql)CreateInstance(typeof(c__n_internal_quicksearchsql));
			ln_intqs.setapplication(getappobj());                                     
			return ln_intqs;
		}

		[PBFunctionAttribute("retrieve", new string[] {}, PBModifier.Public, PBFunctionType.kUserFunction)]
		public virtual PBLong retrieve()
		{
			// Retrieves with no arguments into whichever DataObject setretrievemethod or
			// resetlistdw last selected.
			return (PBLong)(ids_data.of_saferetrieve());
		}

		[PBFunctionAttribute("setsqlsort", new string[] {"string","boolean"}, PBModifier.Public, PBFunctionType.kUserFunction)]
		public virtual PBLong setsqlsort(PBString sort, PBBoolean cleardefaultsort)
		{
			PBInt li_rc=PBInt.DefaultValue;
			PBLong ll_fpos=PBLong.DefaultValue;
			PBString ls_sql=PBString.DefaultValue;

			c__n_cst_string ln_string=(c__n_cst_string)(PBSession.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));

			ls_sql = ids_data.GetSQLSelect();

			// The last ORDER BY is the one replaced, so any earlier occurrence in the SQL stays
			// untouched.
			ll_fpos = ln_string.of_lastpos(ls_sql,new PBString("ORDER BY"));

			if(ll_fpos > (PBLong)(new PBInt(0)))
			{
				// Left keeps the text before ORDER BY: for "SELECT a FROM t ORDER BY a", ll_fpos
				// is 17 and Left(…,16) gives "SELECT a FROM t ".
				ls_sql = PBSystemFunctions.Left(ls_sql,((ll_fpos)-(new PBInt(1))));
			}

			ls_sql =ls_sql + new PBString(" ORDER BY ") + sort;

			li_rc = ids_data.SetSQLSelect(ls_sql);

			// The client-side sort is cleared only when the new SQL was accepted; in that case
			// SetSort's result becomes the return value.
			if((li_rc ==  1 ) && (cleardefaultsort == true))
			{
				li_rc = ids_data.SetSort(new PBString(""));
			}

			return li_rc;
		}

		[PBFunctionAttribute("setsort", new string[] {"string"}, PBModifier.Public, PBFunctionType.kUserFunction)]
		public virtual PBLong setsort(PBString sort)
		{
			PBInt li_rc=PBInt.DefaultValue;


			li_rc = ids_data.SetSort(sort);

			// Sort runs only when SetSort returned 1, so the return value is the first call that
			// did not succeed, or Sort's result.
			if(li_rc ==  1)
			{
				li_rc = ids_data.Sort();
			}

			return li_rc;
		}

		[PBFunctionAttribute("setretrievelimit", new string[] {"long","long"}, PBModifier.Public, PBFunctionType.kUserFunction)]
		public virtual PBLong setretrievelimit(PBLong top, PBLong start)
		{
			PBInt li_rc=PBInt.DefaultValue;
			PBLong ll_find=PBLong.DefaultValue;
			PBString ls_find=PBString.DefaultValue;
			PBString ls_sql=PBString.DefaultValue;
			PBString ls_modify_err=PBString.DefaultValue;


			c__n_cst_string ln_string=(c__n_cst_string)(PBSession.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));


			ls_sql = PBSystemFunctions.Trim(ids_data.GetSQLSelect());

			// The SQL is uppercased and CRLF is turned into spaces before the search. Any " UNION
			// " returns -3, because the rewrite below only handles the first SELECT.
			if(PBSystemFunctions.Pos(ln_string.of_globalreplace(PBSystemFunctions.Upper(ls_sql),new PBString("\r\n"),new PBString(" ")),new PBString(" UNION "))>(PBLong)(new PBInt(0)))
			{
				return (PBLong)(new PBInt(-3));
			}
			// DISTINCT stays part of the prefix, so the limit goes after it as "SELECT DISTINCT
			// TOP n".
			if(PBSystemFunctions.Upper(PBSystemFunctions.Left(ls_sql,new PBInt(15)))==new PBString("SELECT DISTINCT"))
			{
				ls_find = new PBString("SELECT DISTINCT");
				
			}
			else{
				ls_find = new PBString("SELECT");
				
			}
			ll_find = PBSystemFunctions.Pos(ln_string.of_globalreplace(PBSystemFunctions.Upper(ls_sql),new PBString("\r\n"),new PBString(" ")),((ls_find)));
			// Everything up to the end of the keyword is dropped: for "SELECT a FROM t", length
			// 15, position 1 and keyword length 6 give Right(…,8) = "a FROM t".
			ls_sql = PBSystemFunctions.Trim(PBSystemFunctions.Right(ls_sql,((PBSystemFunctions.Len(ls_sql))-(ll_find))-(PBSystemFunctions.Len(ls_find))));
			// An existing FIRST is dropped, so the only limit left is the one rebuilt below.
			if(PBSystemFunctions.Upper(PBSystemFunctions.Left(ls_sql,new PBInt(6)))==new PBString("FIRST "))
			{
				ls_sql = PBSystemFunctions.Trim(PBSystemFunctions.Right(ls_sql,PBSystemFunctions.Len(ls_sql)-(new PBInt(6))));
			}
			// This removes "TOP" and then its count: "TOP 10 a FROM t" becomes "10 a FROM t", the
			// first space is at 3, and the result is "a FROM t".
			if(PBSystemFunctions.Upper(PBSystemFunctions.Left(ls_sql,new PBInt(4)))==new PBString("TOP "))
			{
				ls_sql =PBSystemFunctions.Trim(PBSystemFunctions.Right(ls_sql,PBSystemFunctions.Len(ls_sql)-(new PBInt(3))));
				ll_find = PBSystemFunctions.Pos(ls_sql,new PBString(" "));
				ls_sql = PBSystemFunctions.Trim(PBSystemFunctions.Right(ls_sql,PBSystemFunctions.Len(ls_sql)-(ll_find)));
			}
			// START AT and its offset are stripped the same way, so repeated calls do not stack
			// limits.
			if(PBSystemFunctions.Upper(PBSystemFunctions.Left(ls_sql,new PBInt(8)))==new PBString("START AT"))
			{
				ls_sql = PBSystemFunctions.Trim(PBSystemFunctions.Right(ls_sql,PBSystemFunctions.Len(ls_sql)-(new PBInt(8))));
				ll_find = PBSystemFunctions.Pos(ls_sql,new PBString(" "));
				ls_sql = PBSystemFunctions.Trim(PBSystemFunctions.Right(ls_sql,PBSystemFunctions.Len(ls_sql)-(ll_find)));
			}
			// A start value is used only with a positive top, e.g. top 50 and start 101 give
			// "SELECT TOP 50 START AT 101 a FROM t". When top is 0 or less, any earlier limit is
			// simply removed.
			if(top>(PBLong)(new PBInt(0)))
			{
				ls_find = (ls_find + new PBString(" TOP ")) + PBSystemFunctions.String(top);
				if(start>(PBLong)(new PBInt(0)))
				{
					ls_find = (ls_find + new PBString(" START AT ")) + PBSystemFunctions.String(start);
				}
			}
			ls_sql = (ls_find + new PBString(" ")) + ls_sql;
			li_rc = ids_data.SetSQLSelect(ls_sql);

			// If SetSQLSelect returns -1, the SQL is set through Modify instead, with single
			// quotes escaped using PowerBuilder's tilde. An empty Modify result counts as success
			// (1); any error text gives -2.
			if(li_rc ==  ( - 1 ))
			{
				ls_sql = ln_string.of_globalreplace(ls_sql,new PBString("'"),new PBString("~'"));
				ls_modify_err = ids_data.Modify(new PBString("DataWindow.Table.Select='") + ls_sql + new PBString("'"));

				if(ls_modify_err==new PBString(""))
				{
					li_rc = new PBInt(1);
				}
				else{
					li_rc = new PBInt(-2);
				}
			}

			return (PBLong)(li_rc);
		}

		[PBFunctionAttribute("retrievequicksearch", new string[] {"string"}, PBModifier.Public, PBFunctionType.kUserFunction)]
		public virtual PBLong retrievequicksearch(PBString searchtext)
		{
			PBString ls_sql=PBString.DefaultValue;




			// The result is not checked, so with a blank is_dwlist the current DataObject is
			// retrieved unchanged.
			setretrievemethod(new PBInt(2));

			// Null or blank text is replaced by "%" so that a retrieval argument is always
			// supplied.
			if(PBSystemFunctions.IsNull(searchtext)||PBSystemFunctions.Trim(searchtext)==new PBString(""))
			{
				ls_sql = new PBString("%");
				
			}
			else{
				ls_sql = searchtext;
				
			}

			// The text is wrapped as a one-element string array converted to an unbounded any
			// array, the argument form of_saferetrieve expects.
			return (PBLong)(of_saferetrieve_1_1875022546_1583897533(ids_data, (PBUnboundedAnyArray)new PBBoundedStringArray(new PBArray.ArrayBounds(new []{1,1},false), new PBString[]{ls_sql}).ToUnbounded(typeof(PBAny))));
		}

		[PBFunctionAttribute("resetlistdw", new string[] {}, PBModifier.Public, PBFunctionType.kUserFunction)]
		public virtual PBInt resetlistdw()
		{
			// DataObject is reassigned only when it differs from the value in is_dwlist. The
			// transaction is set again afterwards, because a new DataObject needs its transaction
			// object reset.
			if((!(PBSystemFunctions.IsNull(is_dwlist))&&PBSystemFunctions.Trim(is_dwlist)!=new PBString(""))&&ids_data.DataObject!=is_dwlist)
			{
				ids_data.DataObject=is_dwlist;
				ids_data.of_settransobject(io_transactionobject);
			}
			return new PBInt(1);
		}

		[PBFunctionAttribute("setretrievemethod", new string[] {"integer"}, PBModifier.Public, PBFunctionType.kUserFunction)]
		public virtual PBInt setretrievemethod(PBInt retrievetype)
		{
			PBString ls_dwlist=PBString.DefaultValue;

			PBInt li_ReturnValue = new PBInt(-1);

			// Type 1 always returns 1. Type 2 returns 1 when is_dwlist is set and 0 otherwise. Any
			// other value returns -1 and leaves the datastore unchanged.
			switch(retrievetype){
				case PBInt _ when retrievetype==new PBInt(1):
				resetlistdw();
				return new PBInt(1);
				case PBInt _ when retrievetype==new PBInt(2):
				if((!(PBSystemFunctions.IsNull(is_dwlist))&&PBSystemFunctions.Trim(is_dwlist)!=new PBString("")))
				{
					ls_dwlist=(is_dwlist+is_qspostfix);
					if(ids_data.DataObject!=ls_dwlist)
					{
						ids_data.DataObject=(is_dwlist+is_qspostfix);
						ids_data.of_settransobject(io_transactionobject);
					}

					return new PBInt(1);
				}else{
					return new PBInt(0);
				}
			}



			return li_ReturnValue;
		}

		[PBEventAttribute("create")]
		public override void create()
		{
			base.create();
		}

		[PBEventAttribute("destroy")]
		public override void destroy()
		{
			base.destroy();
		}

		public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
		{
			// The datastore receives a new array filled from args rather than the caller's array
			// itself.
			PBArray argsIn = new PBUnboundedAnyArray();
			argsIn.AssignFrom(args); // deep copy
			PBInt __ReturnValue = this__object.of_saferetrieve_1_1875022546(argsIn);
			return (__ReturnValue);
		}

		/// <summary>
		/// This conversion behaves the same as the conversion for the discount-type object: an
		/// array payload is rebuilt through FromUnboundedAnyArray, and any other payload is cast
		/// directly.
		/// </summary>
		public static explicit operator c__n_internaldataobj_list(PBAny v) // downcast
		{
			if (v.Value is PBUnboundedAnyArray) { // array
				PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value;
				c__n_internaldataobj_list result = new c__n_internaldataobj_list();
				if (result.FromUnboundedAnyArray(a) > 0) return result;
				else return null;
			}
			else {
				return (c__n_internaldataobj_list)(v.Value); // return reference to object
			}
		}

}
