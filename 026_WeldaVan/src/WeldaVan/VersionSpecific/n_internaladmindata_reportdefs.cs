/*
 * Three data-access objects over admin tables, each working through the datastore in ids_data,
 * whose DataObject a constructor event sets. The report-definition object loads rows by report id.
 * On save it splits a long report syntax across fifteen string columns, and on read it joins them
 * back, optionally moving "[[...]]" markers out of tooltips into object tags first. Row 1's joined
 * syntax can be imported into a library file under the id recorded by the last load, so load must
 * run before the two-argument export. The options object loads by option key and refuses to
 * create, delete or duplicate rows, while the admin base adds an argument-free retrieve and a
 * reset-then-insert new.
 */
using Sybase.PowerBuilder;

[PBGroup("n_internaladmindata_reportdefs", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\adminobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_internaladmindata_reportdefs : c__n_internaldataobj_detail {
#region PB Constants
 // Constants
[ PBConstant() ]
[ PBVariable(VariableTypeKind.Instance, "app_images_path_keyword", null, "n_internaladmindata_reportdefs", "{AppImagesPath}", typeof(PBString), PBModifier.Protected, "= '{AppImagesPath}'") ]
protected static PBString app_images_path_keyword = new PBString("{AppImagesPath}");

[ PBConstant() ]
[ PBVariable(VariableTypeKind.Instance, "xmlapi_images_path_keyword", null, "n_internaladmindata_reportdefs", "{XMLAPIImagesPath}", typeof(PBString), PBModifier.Protected, "= '{XMLAPIImagesPath}'") ]
protected static PBString xmlapi_images_path_keyword = new PBString("{XMLAPIImagesPath}");

#endregion // PB Constants

#region PB Variables
 // Variables
[ PBVariable(VariableTypeKind.Instance, "is_reportname", null, "n_internaladmindata_reportdefs", null, null, PBModifier.Private, "") ]
protected PBString is_reportname = PBString.DefaultValue;

#endregion // PB Variables

	/// <summary>
	/// Same as calling the two-argument overload with true, so the returned syntax already has its
	/// tooltip markers moved into tags.
	/// </summary>
	[PBFunction("getreportdefinition", new string [] { "long" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getreportdefinition(PBLong row) {
		return getreportdefinition(row, new PBBoolean(true));
	}

	/// <summary>
	/// Splits the definition into 32,000-character pieces across reportdef and reportdef2 through
	/// reportdef15, so at most 480,000 characters fit. Returns 1 on success, or -1 for a row
	/// outside 1..rowcount(), an empty or null definition, or text over that limit.
	/// </summary>
	[PBFunction("setreportdefinition", new string [] { "long", "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setreportdefinition(PBLong row, PBString reportdefinition) {

	PBString ls_reportdefinition = PBString.DefaultValue;
	PBString ls_def = PBString.DefaultValue;
	PBString ls_tmp = PBString.DefaultValue;
	PBInt return__ = PBInt.DefaultValue;


	// Rows are 1-based; nothing is written for an out-of-range row.
	if ((bool)((row < new PBLong(1)) | (row > rowcount()))) {
		return new PBInt(-1);
	}
	
	ls_reportdefinition = reportdefinition;
	
	// Empty and null are both rejected before any column is written, so the row keeps its previous
	// definition.
	if ((bool)((ls_reportdefinition == new PBString("")) | (PBSystemFunctions.IsNull((PBAny)ls_reportdefinition)))) {
		return__ = new PBInt(-1);
	} else {
		// Each step takes the next 32,000 characters with Left and keeps the rest with Mid from
		// position 32001. Once the text runs out, Left yields an empty string, so the later
		// columns are cleared. For 70,000 characters: reportdef gets 1-32,000, reportdef2 gets
		// 32,001-64,000, reportdef3 gets the last 6,000, and reportdef4 to reportdef15 get empty
		// strings.
		ls_tmp = ls_reportdefinition;
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef"), ls_def);
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef2"), ls_def);
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef3"), ls_def);
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef4"), ls_def);
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef5"), ls_def);
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef6"), ls_def);
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef7"), ls_def);
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef8"), ls_def);
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef9"), ls_def);
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef10"), ls_def);
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef11"), ls_def);
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef12"), ls_def);
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef13"), ls_def);
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef14"), ls_def);
		ls_def = PBSystemFunctions.Left(ls_tmp, new PBLong(32000));
		ls_tmp = PBSystemFunctions.Mid(ls_tmp, new PBLong(32001), new PBLong(999999999));
		this.setitem(row, new PBString("reportdef15"), ls_def);
			// Text left over after the fifteenth piece did not fit. The fifteen columns already
			// hold the first 480,000 characters when the error is raised through the application's
			// error object and -1 is returned.
			if ((bool)(PBSystemFunctions.Len(ls_tmp) > new PBLong(0))) {
			getappobj().geterror().throwerror(getappobj().getappname(), new PBString("Error report definition is too long to store."));
			return__ = new PBInt(-1);
		} else {
			return__ = new PBInt(1);
		}
	}
		
		return return__;
	}
	#region PB Methods
	/// <summary>
	/// Retrieves the rows for one report id and returns the retrieve result.
	/// </summary>
	[ PBFunction("load", new string[] {"string"}, PBModifier.Public, PBFunctionType.Function) ]
	public virtual PBLong load(PBString reportid) {

	// Remembered so the two-argument exporttoreportlibrary can name the imported entry after the
	// loaded report.
	is_reportname = reportid;

		// The id is placed in a one-element bounded string array, converted to an unbounded any
		// array and passed as the single retrieval argument list; the result is cast to a long.
		PBArray la_args = new PBUnboundedAnyArray();
		PBArray la_bounded = new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] { 1, 1 }, false), new PBString[] { reportid });
		la_args.AssignFrom((PBUnboundedAnyArray)la_bounded.ToUnbounded(typeof(PBAny)));
		return (PBLong)ids_data.of_saferetrieve_1_1875022546(la_args);
	}

	/// <summary>
	/// Imports the given syntax as a DataWindow entry named as_reportname into the library at
	/// as_librarylocation, returning LibraryImport's result and its messages through as_errors.
	/// </summary>
	[ PBFunction("exporttoreportlibrary", new string[] {"string", "string", "string", "ref string"}, PBModifier.Public, PBFunctionType.Function) ]
	public virtual PBLong exporttoreportlibrary(PBString as_librarylocation, PBString as_reportname, PBString as_syntax, ref PBString as_errors) {

		// A missing library file is created first so the import has a target.
		if ((bool)!Sybase.PowerBuilder.PBSystemFunctions.FileExists(as_librarylocation)) {
			Sybase.PowerBuilder.PBSystemFunctions.LibraryCreate (as_librarylocation);
		}
		
		// The last argument is an empty comment for the imported entry.
		return (PBLong)Sybase.PowerBuilder.PBSystemFunctions.LibraryImport (as_librarylocation, as_reportname, new PBLibImportTypeValue(PBLibImportType.ImportDataWindow), as_syntax, ref as_errors, new PBString(""));
	}

	[ PBFunction("exporttoreportlibrary", new string[] {"string", "ref string"}, PBModifier.Public, PBFunctionType.Function) ]
	public virtual PBLong exporttoreportlibrary(PBString as_librarylocation, ref PBString as_errors) {
		// Exports row 1 only, with tooltip markers already moved into tags, under the id stored by
		// the last load.
		return this.exporttoreportlibrary(as_librarylocation, is_reportname, getreportdefinition(new PBLong(1)), ref as_errors);
	}

	/// <summary>
	/// Rewrites report syntax so text inside "[[" and "]]" in each object's tooltip is removed from
	/// the tooltip and stored as that object's Tag. Syntax without "[[" is returned unchanged.
	/// </summary>
	[ PBFunction("movetooltiptags", new string[] {"string"}, PBModifier.Public, PBFunctionType.Function) ]
	public virtual PBString movetooltiptags(PBString as_reportdef) {

	PBString ls_syntax = PBString.DefaultValue;
	PBArray la_objects = new PBUnboundedStringArray();
	PBString ls_tooltiptags = PBString.DefaultValue;
	PBString ls_tooltiptext = PBString.DefaultValue;			
	PBString ls_return = PBString.DefaultValue;
	c__n_ds ln_intreport = (c__n_ds)null;
	PBInt i = PBInt.DefaultValue;
	PBLong beg_message = PBLong.DefaultValue;
	PBLong end_message = PBLong.DefaultValue;
	

	ls_syntax = as_reportdef;
	
	// Only syntax containing "[[" is parsed, so plain definitions avoid building a datastore.
	if ((bool)(PBSystemFunctions.Pos (ls_syntax, new PBString("[[")) > new PBLong(0))) {
		
		// A separate datastore is created from the syntax so tooltips can be read and changed
		// through Describe and Modify, then the whole syntax is read back.
		ln_intreport = (c__n_ds)this.CreateInstance (typeof(c__n_ds), new object[0]);
			
		ln_intreport.Create (ls_syntax)		;		
		
		ln_intreport.of_setbase(new PBBoolean(true));
		
		// Fills la_objects with the names of the report's objects matching the "*" filters; the
		// loop walks them from 1 to the upper bound.
		ln_intreport.inv_base.of_getobjects_4_345252223(ref la_objects, new PBString("*"),  new PBString("*"), new PBBoolean(true));
		
		for (i = new PBInt(1); (bool)(i <= (PBInt)PBSystemFunctions.UpperBound((PBAny)la_objects)); i += new PBInt(1)) {
			ls_tooltiptext = ln_intreport.Describe((PBString)la_objects[(PBLong)i] +  new PBString(".Tooltip.Tip"));
			// beg_message points at the second "[" and end_message at the last character before
			// "]]". For "Hello [[a;b]] world", Pos gives 7 and 12, so beg_message is 8 and
			// end_message is 11.
			beg_message = PBSystemFunctions.Pos(ls_tooltiptext, new PBString("[[")) + new PBLong(1);
			end_message = PBSystemFunctions.Pos(ls_tooltiptext, new PBString("]]")) - new PBLong(1);
			// Without "[[" beg_message is 1, and without "]]" end_message is -1. An empty "[[]]"
			// makes the two equal. In these cases the object is left unchanged.
			if ((bool)(beg_message < end_message)) {
				// Mid(text, 9, 3) in the example gives "a;b", the text strictly between the
				// brackets.
				ls_tooltiptags = PBSystemFunctions.Mid(ls_tooltiptext, beg_message + new PBLong(1), end_message - beg_message);
				// Keeps Left(text, 6) = "Hello " and Right(text, 19 - 13) = " world", dropping the
				// bracketed part and leaving "Hello  world".
				ls_tooltiptext = PBSystemFunctions.Left(ls_tooltiptext, beg_message - new PBLong(2)) + PBSystemFunctions.Right(ls_tooltiptext, PBSystemFunctions.Len(ls_tooltiptext) - (end_message + new PBLong(2)));
				ln_intreport.Modify((PBString)(la_objects[(PBLong)i]) + new PBString(".Tooltip.Tip='") + ls_tooltiptext + new PBString("'"));
				// The tag always ends with one semicolon, so "a;b" becomes "a;b;". The new value
				// replaces any Tag the object had.
				if ((bool)(PBSystemFunctions.Right(ls_tooltiptags, new PBLong(1)) != new PBString(";"))) {
					ls_tooltiptags = ls_tooltiptags + new PBString(";");
				}
				ln_intreport.Modify((PBString)(la_objects[(PBLong)i]) + new PBString(".Tag='") + ls_tooltiptags + new PBString("'"));
			}
		}
		
		// The rebuilt syntax carries the modified tooltips and tags.
		ls_return = ln_intreport.Describe(new PBString("DataWindow.Syntax"));
	} else {
		ls_return = ls_syntax;
	}
	
	return ls_return;
	}

	/// <summary>
	/// Joins the fifteen pieces of one row back into a single definition and, when movetooltiptags
	/// is true, passes it through the tooltip rewrite.
	/// </summary>
	[ PBFunction("getreportdefinition", new string[] {"long", "boolean"}, PBModifier.Public, PBFunctionType.Function) ]
	public virtual PBString getreportdefinition(PBLong row, PBBoolean movetooltiptags) {

	PBString ls_reportdefinition = PBString.DefaultValue;
	
	// A row outside 1..rowcount() yields an empty string rather than an error code.
	if ((bool)((row < new PBLong(1)) | (row > rowcount()))) {
		return new PBString("");
	}
	
	// Concatenates the columns in the same order setreportdefinition fills them, reading the
	// values from ids_data.
	ls_reportdefinition = 
		ids_data.GetItemString (row,  new PBString("reportdef")) + 
		ids_data.GetItemString (row,  new PBString("reportdef2")) + 
		ids_data.GetItemString (row,  new PBString("reportdef3")) + 
		ids_data.GetItemString (row,  new PBString("reportdef4")) + 
		ids_data.GetItemString (row,  new PBString("reportdef5")) + 
		ids_data.GetItemString (row,  new PBString("reportdef6")) + 
		ids_data.GetItemString (row,  new PBString("reportdef7")) + 
		ids_data.GetItemString (row,  new PBString("reportdef8")) + 
		ids_data.GetItemString (row,  new PBString("reportdef9")) + 
		ids_data.GetItemString (row,  new PBString("reportdef10")) + 
		ids_data.GetItemString (row,  new PBString("reportdef11")) + 
		ids_data.GetItemString (row,  new PBString("reportdef12")) + 
		ids_data.GetItemString (row,  new PBString("reportdef13")) + 
		ids_data.GetItemString (row,  new PBString("reportdef14")) + 
		ids_data.GetItemString (row,  new PBString("reportdef15")) 
	;

	// With false the stored syntax comes back as saved, markers still inside the tooltips.
	if ((bool)movetooltiptags) {
		ls_reportdefinition = this.movetooltiptags(ls_reportdefinition);
	}

		
		return ls_reportdefinition;
	}
	#endregion


	#region PB Events
	[ PBEvent("create") ]
	public override void create() {
		base.create();
	}


	[ PBEvent("destroy") ]
	public override void destroy() {
		base.destroy();
	}


	[ PBEvent("constructor") ]
	[ PBEventToken(PBEventTokens.pbm_constructor) ]
	public override PBLong constructor() {
		base.constructor();
		
		// Only the DataObject is set here, unlike the options object, which also fills
		// is_maintablename.
		this.ids_data.DataObject = new PBString("d_admin_detail_reportdefs");
		
		return new PBLong(0);
	}
	#endregion

	public c__n_internaladmindata_reportdefs () : base()
	{
		this._init();
	}
	/// <summary>
	/// A PBAny holding an unbounded any array becomes a new instance filled from it, or null when
	/// FromUnboundedAnyArray returns 0 or less. Any other value is cast directly, so a non-null
	/// value of another type throws InvalidCastException.
	/// </summary>
	public static explicit operator c__n_internaladmindata_reportdefs (PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray pbaa = (PBUnboundedAnyArray)v.Value;
			c__n_internaladmindata_reportdefs newvar = new c__n_internaladmindata_reportdefs ();
			if (newvar.FromUnboundedAnyArray (pbaa) > 0) {
				return newvar;
			} else {
				return null;
			}
		} else {
			return (c__n_internaladmindata_reportdefs)v.Value;
		}
	}
}

[PBGroup("n_internaladmindata_xmlapioptions", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\adminobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_internaladmindata_xmlapioptions : c__n_internaldataobj_detail {
	#region PB Methods
	/// <summary>
	/// Uses the same single-argument retrieve as the report-definition load, keyed by option, but
	/// keeps nothing for later calls.
	/// </summary>
	[ PBFunction("load", new string[] {"string"}, PBModifier.Public, PBFunctionType.Function) ]
	public virtual PBLong load(PBString option) {

		PBArray la_args = new PBUnboundedAnyArray();
		PBArray la_bounded = new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] { 1, 1 }, false), new PBString[] { option });
		la_args.AssignFrom((PBUnboundedAnyArray)la_bounded.ToUnbounded(typeof(PBAny)));
		return (PBLong)ids_data.of_saferetrieve_1_1875022546(la_args);
	}

	/// <summary>
	/// Always -1, so no option rows can be added through this object; deleterow and duplicate below
	/// refuse the same way.
	/// </summary>
	[ PBFunction("new", new string[] {}, PBModifier.Public, PBFunctionType.Function) ]
	public override PBInt @new() {
		return new PBInt(-1);
	}

	[ PBFunction("deleterow", new string[] {"long"}, PBModifier.Public, PBFunctionType.Function) ]
	public override PBInt deleterow(PBLong row) {
		return new PBInt(-1);
	}

	[ PBFunction("duplicate", new string[] {}, PBModifier.Public, PBFunctionType.Function) ]
	public override PBInt duplicate() {
		return new PBInt(-1);
	}
	#endregion


	#region PB Events
	[ PBEvent("create") ]
	public override void create() {
		base.create();
	}


	[ PBEvent("destroy") ]
	public override void destroy() {
		base.destroy();
	}


	[ PBEvent("constructor") ]
	[ PBEventToken(PBEventTokens.pbm_constructor) ]
	public override PBLong constructor() {
		base.constructor();
		
		this.ids_data.DataObject = new PBString("d_admin_detail_xmlapioptions");
		
		// Recorded in the inherited is_maintablename, which the report-definition constructor
		// leaves untouched.
		this.is_maintablename = new PBString("xmlapioptions");
		
		return new PBLong(0);
	}
	#endregion

	public c__n_internaladmindata_xmlapioptions () : base()
	{
		this._init();
	}
	/// <summary>
	/// Same conversion rule as the report-definition operator: an array payload builds and fills a
	/// new instance, or null on failure, and anything else is cast directly.
	/// </summary>
	public static explicit operator c__n_internaladmindata_xmlapioptions (PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray pbaa = (PBUnboundedAnyArray)v.Value;
			c__n_internaladmindata_xmlapioptions newvar = new c__n_internaladmindata_xmlapioptions ();
			if (newvar.FromUnboundedAnyArray (pbaa) > 0) {
				return newvar;
			} else {
				return null;
			}
		} else {
			return (c__n_internaladmindata_xmlapioptions)v.Value;
		}
	}
}

[PBGroup("n_internaldataobj_admin", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\adminobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_internaldataobj_admin : c__n_internaldataobj_update {
	#region PB Methods
	/// <summary>
	/// Retrieves without arguments and returns of_saferetrieve's result unchanged.
	/// </summary>
	[ PBFunction("retrieve", new string[] {}, PBModifier.Public, PBFunctionType.Function) ]
	public virtual PBLong retrieve() {

	PBLong return_code = PBLong.DefaultValue;
	
	return_code = (PBLong)ids_data.of_saferetrieve();
	
		
		return return_code;
	}

	/// <summary>
	/// Discards every buffered row, then appends one empty row, because InsertRow(0) adds at the
	/// end. After the reset the new row is normally row 1. The long row number is narrowed to an
	/// int.
	/// </summary>
	[ PBFunction("new", new string[] {}, PBModifier.Public, PBFunctionType.Function) ]
	public virtual PBInt @new() {

	PBLong ll_row = PBLong.DefaultValue;
	
	ids_data.Reset();
	ll_row = ids_data.InsertRow(new PBLong(0));
	
		
		return (PBInt)ll_row;
	}
	#endregion


	#region PB Events
	[ PBEvent("create") ]
	public override void create() {
		base.create();
	}


	[ PBEvent("destroy") ]
	public override void destroy() {
		base.destroy();
	}
	#endregion

	public c__n_internaldataobj_admin () : base()
	{
		this._init();
	}
	/// <summary>
	/// Converts a PBAny the same way as the two operators above, building from an unbounded any
	/// array or casting the value directly.
	/// </summary>
	public static explicit operator c__n_internaldataobj_admin (PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray pbaa = (PBUnboundedAnyArray)v.Value;
			c__n_internaldataobj_admin newvar = new c__n_internaldataobj_admin ();
			if (newvar.FromUnboundedAnyArray (pbaa) > 0) {
				return newvar;
			} else {
				return null;
			}
		} else {
			return (c__n_internaldataobj_admin)v.Value;
		}
	}
}


