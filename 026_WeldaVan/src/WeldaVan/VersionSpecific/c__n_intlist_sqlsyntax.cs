using Sybase.PowerBuilder;

[PBGroup("n_intlist_sqlsyntax", PBGroupType.PBOBJECT, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 usr 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_intlist_sqlsyntax:c__n_internaldataobj_list {

	/// <summary>
	/// Builds a grid datastore from SQL text. Returns 1 on success and -1 after raising an error
	/// through the application error object, leaving ids_data unchanged on any failure before
	/// Create.
	/// </summary>
	[PBFunction("generatefromsyntax", new string[] {"string"}, PBModifier.PUBLIC, PBFunctionType.PBEVENT)]
	public virtual PBInt generatefromsyntax (PBString sqlsyntax) {
		PBString	ls_errors = PBString.DefaultValue;
		PBString	ls_sql = PBString.DefaultValue;
		PBArray 	lstr_source = new PBUnboundedStringArray();
		PBString	ls_style = PBString.DefaultValue;
		PBString	ls_syntax = PBString.DefaultValue;
		PBInt 		li_cstcount = PBInt.DefaultValue;
		PBInt 		li_cstcountwhere = PBInt.DefaultValue;
		c__n_cst_sql 	lnv_sql = (c__n_cst_sql)((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_sql));
		PBArray		lstr_sql = new PBUnboundedArray(typeof(c__n_cst_sqlattrib));
		c__n_cst_string 	lnv_string = (c__n_cst_string)((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));

		//-------------------------------------------------------------------------
		//
		//	If no transaction object is valid, send an error
		//	If transaction object is not connected, send an error
		//
		//	Set table as sys.dummy if needed
		//	Change [ ] to " "
		//
		//-------------------------------------------------------------------------

		if (!PBSystemFunctions.IsValid(this.io_transactionobject)) {
			//-- Use the error object to throw the error
			this.getappobj().geterror().throwerror("SQL Syntax", "No Valid transaction has been set for this object");
			return -1;
		}
		if (!this.io_transactionobject.of_isconnected()) {
			//-- Use the error object to throw the error
			this.getappobj().geterror().throwerror("SQL Syntax", "The transaction object is not connected to the database");
			return -1;
		}

		//-- Parse the source SQL
		this.of_parse_2_2113381388_2_pfc_n_1219979905(lnv_sql, sqlsyntax, ref lstr_sql);

		//-- Add Kludge to handle non-from sql statements
		li_cstcount = new PBInt(1);
		// UpperBound is read on each pass. Extend(1) only makes sure element 1 exists, so the body
		// writes to element 1 and the array does not grow while it is being walked.
		while (li_cstcount <= PBSystemFunctions.UpperBound(lstr_sql)) {
			//--- Add in a sys.dummy to any tablelist that has no from
			if (!(PBSystemFunctions.Pos(((c__n_cst_sqlattrib)lstr_sql[li_cstcount]).s_tables, ",") > 0)) {
				((c__n_cst_sqlattrib)lstr_sql[lstr_sql.Extend(1)]).s_tables = ((c__n_cst_sqlattrib)lstr_sql[li_cstcount]).s_tables + ", sys.dummy";
			}
			
			//--- this is needed for some calls to Generate...
			((c__n_cst_sqlattrib)lstr_sql[lstr_sql.Extend(1)]).s_tables = lnv_string.of_globalreplace(((c__n_cst_sqlattrib)lstr_sql[1]).s_tables, new PBString("["), "\"");
			((c__n_cst_sqlattrib)lstr_sql[lstr_sql.Extend(1)]).s_tables = lnv_string.of_globalreplace(((c__n_cst_sqlattrib)lstr_sql[1]).s_tables, new PBString("]"), "\"");
			
			((c__n_cst_sqlattrib)lstr_sql[lstr_sql.Extend(1)]).s_columns = lnv_string.of_globalreplace(((c__n_cst_sqlattrib)lstr_sql[1]).s_columns, "[", "\"");
			((c__n_cst_sqlattrib)lstr_sql[lstr_sql.Extend(1)]).s_columns = lnv_string.of_globalreplace(((c__n_cst_sqlattrib)lstr_sql[1]).s_columns, "]", "\"");
			
			//--- Check syntax for tablename.fieldname formats
			this.of_parsetoarray_3_345252223_3_877135576(lnv_string, ((c__n_cst_sqlattrib)lstr_sql[1]).s_columns, new PBString(","), ref lstr_source);
			// The inner counter is reset for every outer pass.
			li_cstcountwhere = new PBInt(1);
			while (li_cstcountwhere <= PBSystemFunctions.UpperBound(lstr_source)) {
				if (!(PBSystemFunctions.Pos((PBString)lstr_source[li_cstcountwhere], new PBString(".")) > 0)) {
					//-- Use the error object to throw the error
					this.getappobj().geterror().throwerror("SQL Syntax", "The SQL Syntax must contain field names with a full tablename.fieldname format.");
					return -1;
				}
				li_cstcountwhere += (PBInt)(short)1;
			}
			li_cstcount += (PBInt)(short)1;
		}

		//-- Zap the temp SQl string back into a proper string
		ls_sql = this.of_assemble_1_2113381388_1_pfc1284198292(lnv_sql, lstr_sql.ToUnbounded(typeof(c__n_cst_sqlattrib)));

		//-- Get the pb SQL syntax
		ls_style = new PBString("style(type=grid)");
		// SyntaxFromSQL reports problems through ls_errors rather than a return code, so the
		// length of ls_errors is the failure test.
		ls_syntax = this.io_transactionobject.SyntaxFromSQL(ls_sql, ls_style, ref ls_errors);

		if (PBSystemFunctions.Len(ls_errors) > 0) {
			//-- Use the error object to throw the error
			this.getappobj().geterror().throwerror("SQL Syntax", new PBString("GenerateFromSQL caused these errors: ") + ls_errors);
			return -1;
		}

		//--Create the datawindow
		this.ids_data.Create(ls_syntax, ref ls_errors);
		if (PBSystemFunctions.Len(ls_errors) > 0) {
			//-- Use the error object to throw the error
			this.getappobj().geterror().throwerror("SQL Syntax", new PBString("Create cause these errors: ") + ls_errors);
			return -1;
		}

		// The transaction is bound only after a successful Create.
		this.ids_data.of_settransobject(this.io_transactionobject);

		return 1;

	}

	[PBEvent("create")]
	public override void create () {
		base.create ();
	}

	[PBEvent("destroy")]
	public override void destroy () {
		base.destroy ();
	}

	/// <summary>
	/// Forwarding wrapper so the parse call takes its result array by reference.
	/// </summary>
	public PBInt of_parse_2_2113381388_2_pfc_n_1219979905 (c__pfc_n_cst_sql this__object, PBString as_sql, ref PBArray astr_sql) {
		PBInt	i_rtn;
		
		i_rtn = this__object.of_parse_2_2113381388(as_sql, ref astr_sql);
		return i_rtn;
	}

	public PBLong of_parsetoarray_3_345252223_3_877135576 (c__pfc_n_cst_string this__object, PBString as_source, PBString as_delimiter, ref PBArray as_array) {
		PBLong	l_RetVal;
		
		l_RetVal = this__object.of_parsetoarray_3_345252223(as_source, as_delimiter, ref as_array);
		return l_RetVal;
	}

	/// <summary>
	/// Copies the passed array into a typed unbounded array before handing it to assemble.
	/// </summary>
	public PBString of_assemble_1_2113381388_1_pfc1284198292 (c__pfc_n_cst_sql this__object, PBArray astr_sql) {
		PBArray	lstr_temp;
		PBString	l_RetVal;
		lstr_temp = new PBUnboundedArray(typeof(c__n_cst_sqlattrib));
		lstr_temp.AssignFrom(astr_sql);
		l_RetVal = this__object.of_assemble_1_2113381388(lstr_temp);
		return l_RetVal;
	}

	public c__n_intlist_sqlsyntax () {
		_init();
	}

	public static explicit operator c__n_intlist_sqlsyntax(PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			var a = (PBUnboundedAnyArray)v.Value;
			var r = new c__n_intlist_sqlsyntax ();
			if (r.FromUnboundedAnyArray(a) > 0) return r;
			else return null;
		} else {
			return (c__n_intlist_sqlsyntax)v.Value;
		}
	}
}

