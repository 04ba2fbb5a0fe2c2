/*
 * Maps a ten-slot problem-type path (five probtypecd columns, then five analysis columns) onto
 * list data objects, field names and filter SQL over dba.probtypematrix. setpamlevel stores the
 * current level in il_pamlevel and swaps the data object on ids_data. getpamfieldname and
 * buildpamfiltersql both read il_pamlevel, so setpamlevel must be called before they are used; the
 * constructor sets level 1 to start. getnextpamlevel queries the matrix directly to find which
 * level comes next after the slots the caller has filled.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;


// Type c__n_intlist_probtypematrix
[PBGroupAttribute("n_intlist_probtypematrix", PBGroupType.Object, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 usr 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
internal partial class c__n_intlist_probtypematrix : c__n_internaldataobj_list {
	#region Variables
	/// <summary>
	/// Current level, 1 to 10. Levels 1–5 are the probtypecd columns and 6–10 are analysis1–5. Only
	/// setpamlevel assigns it here, and it does so only with a value it accepts.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "il_pamlevel", null, "n_intlist_probtypematrix", null, null, PBModifier.Public, "")]
	public PBLong il_pamlevel = PBLong.DefaultValue;

	#endregion Variables
	#region Methods
	/// <summary>
	/// Picks the data object for the level: 1–5 map to d_list_probtype…d_list_probtype5, and 6–10
	/// to d_list_probanalysis1–5. It returns 1 on success. Any other level returns -1 and leaves
	/// both the DataObject and il_pamlevel unchanged.
	/// </summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", MessageId = "Extensive-logic-flow")]
	[PBFunction("setpamlevel", new string[] { "integer" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setpamlevel(PBInt level)
	{
		switch (level.Value) {
		case 1:
			ids_data.DataObject = new PBString("d_list_probtype");
			il_pamlevel = (PBLong)(level);
			break;
		case 2:
			ids_data.DataObject = new PBString("d_list_probtype2");
			il_pamlevel = (PBLong)(level);
			break;
		case 3:
			ids_data.DataObject = new PBString("d_list_probtype3");
			il_pamlevel = (PBLong)(level);
			break;
		case 4:
			ids_data.DataObject = new PBString("d_list_probtype4");
			il_pamlevel = (PBLong)(level);
			break;
		case 5:
			ids_data.DataObject = new PBString("d_list_probtype5");
			il_pamlevel = (PBLong)(level);
			break;
		case 6:
			ids_data.DataObject = new PBString("d_list_probanalysis1");
			il_pamlevel = (PBLong)(level);
			break;
		case 7:
			ids_data.DataObject = new PBString("d_list_probanalysis2");
			il_pamlevel = (PBLong)(level);
			break;
		case 8:
			ids_data.DataObject = new PBString("d_list_probanalysis3");
			il_pamlevel = (PBLong)(level);
			break;
		case 9:
			ids_data.DataObject = new PBString("d_list_probanalysis4");
			il_pamlevel = (PBLong)(level);
			break;
		case 10:
			ids_data.DataObject = new PBString("d_list_probanalysis5");
			il_pamlevel = (PBLong)(level);
			break;
		default:
			return new PBInt(- 1);
		} // end switch

		// In PowerBuilder, assigning a new DataObject drops the transaction binding. The
		// transaction object is therefore re-applied here, but only when it is valid.
		if (PBSystemFunctions.IsValid(io_transactionobject)) {
			ids_data.of_settransobject(io_transactionobject);
		}

		return new PBInt(1);
	}

	/// <summary>
	/// Returns the index of the next slot to fill. It returns -2 if levelarray has fewer than 10
	/// slots, and -1 if the matched row has a null probtypecd. It returns 0 if no unfilled slot has
	/// a value in the row. Example: with {"A","B","",…} it matches a row where probtypecd=A and
	/// probtypecd2=B; if that row's probtypecd3 is set, it returns 3.
	/// </summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", MessageId = "Extensive-logic-flow")]
	[SuppressMessage("Microsoft.Performance", "CA1819:PropertiesShouldNotReturnArrays")]
	[PBFunction("getnextpamlevel", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt getnextpamlevel_1_345252223(
		[PBArray(typeof(PBString))]
		PBArray levelarray)
	{
		PBLong lla_probtypecd = default(PBLong);
		PBLong ll_counter = default(PBLong);
		IPBValue[] lva_result;
		PBArray lsa_type = new PBBoundedStringArray(new PBArray.ArrayBounds(new int[]{1, 10}, false));

		lla_probtypecd = new PBInt(0);

		// The loops and the query index slots 1 through 10 directly, so a shorter array is
		// rejected before any access.
		if (PBSystemFunctions.UpperBound((PBAny)levelarray) < new PBInt(10)) return new PBInt(- 2);

		//remove empty levels
		for (ll_counter = new PBInt(1); ll_counter <= new PBInt(10); ll_counter += 1) {
			// Empty strings become null in the caller's array object itself, so those slots act as
			// wildcards in the query and count as unfilled in the final scan.
			if (((PBString)levelarray[ll_counter]) == "") { levelarray.SetNull(new PBLong[]{ll_counter}); }
		} // end for

		//initialise to null
		for (ll_counter = new PBInt(1); ll_counter <= new PBInt(10); ll_counter += 1) {
			// Output slots start null so the final scan has defined values even before the select
			// has written them.
			lsa_type.SetNull(new PBLong[]{ll_counter});
		} // end for

		// The select is repeated until f_validateconnection accepts the application's system
		// connection. The results of the last pass are kept.
		do {
			//get next probtypecd or analysis
			lva_result = new IPBValue[]{(IPBValue)lsa_type[(PBLong)new PBInt(1)], (IPBValue)lsa_type[(PBLong)new PBInt(2)], (IPBValue)lsa_type[(PBLong)new PBInt(3)], (IPBValue)lsa_type[(PBLong)new PBInt(4)], (IPBValue)lsa_type[(PBLong)new PBInt(5)], (IPBValue)lsa_type[(PBLong)new PBInt(6)], (IPBValue)lsa_type[(PBLong)new PBInt(7)], (IPBValue)lsa_type[(PBLong)new PBInt(8)], (IPBValue)lsa_type[(PBLong)new PBInt(9)], (IPBValue)lsa_type[(PBLong)new PBInt(10)]};
			nint session = Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis;
			// Each slot is bound twice, once for "= value" and once for "value is null". A null
			// slot therefore matches any column value, and a filled slot must match exactly. Only
			// rows with obsolete = 0 are considered, and at most one row is taken.
			DBStatement statement = new DBStatement(new string[]{"select top 1 probtypecd,probtypecd2,probtypecd3,probtypecd4,probtypecd5,   analysis1,analysis2,analysis3,analysis4,analysis5  from dba.probtypematrix    where (probtypecd = ", " or ", " is null)and    (probtypecd2 = ", " or ", " is null)and    (probtypecd3 = ", " or ", " is null)and    (probtypecd4 = ", " or ", " is null)and    (probtypecd5 = ", " or ", " is null)and    (analysis1 = ", " or ", " is null)and    (analysis2 = ", " or ", " is null)and    (analysis3 = ", " or ", " is null)and    (analysis4 = ", " or ", " is null)and    (analysis5 = ", " or ", " is null)and    obsolete = 0    "}, new IPBValue[]{(PBString)(levelarray[levelarray.Extend((int)new PBInt(1))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(1))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(2))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(2))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(3))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(3))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(4))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(4))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(5))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(5))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(6))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(6))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(7))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(7))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(8))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(8))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(9))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(9))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(10))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(10))])});
			statement = new DBStatement(statement, new DBOutputVarInfo[]{new DBOutputVarInfo(false), new DBOutputVarInfo(false), new DBOutputVarInfo(false), new DBOutputVarInfo(false), new DBOutputVarInfo(false), new DBOutputVarInfo(false), new DBOutputVarInfo(false), new DBOutputVarInfo(false), new DBOutputVarInfo(false), new DBOutputVarInfo(false)});
			PBSQL.Select(session, statement, new IPBValue[]{(PBString)(levelarray[levelarray.Extend((int)new PBInt(1))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(1))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(2))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(2))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(3))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(3))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(4))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(4))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(5))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(5))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(6))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(6))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(7))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(7))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(8))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(8))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(9))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(9))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(10))]), (PBString)(levelarray[levelarray.Extend((int)new PBInt(10))])}, lva_result, new PBDataType[]{PBDataType.String, PBDataType.String, PBDataType.String, PBDataType.String, PBDataType.String, PBDataType.String, PBDataType.String, PBDataType.String, PBDataType.String, PBDataType.String}, (PBTransaction)this.io_transactionobject);

			// The ten selected columns are copied back in the same order as the slots, so index n
			// here lines up with index n in levelarray.
			lsa_type[(PBLong)new PBInt(1)] = (PBString)(lva_result[0]);
			lsa_type[(PBLong)new PBInt(2)] = (PBString)(lva_result[1]);
			lsa_type[(PBLong)new PBInt(3)] = (PBString)(lva_result[2]);
			lsa_type[(PBLong)new PBInt(4)] = (PBString)(lva_result[3]);
			lsa_type[(PBLong)new PBInt(5)] = (PBString)(lva_result[4]);
			lsa_type[(PBLong)new PBInt(6)] = (PBString)(lva_result[5]);
			lsa_type[(PBLong)new PBInt(7)] = (PBString)(lva_result[6]);
			lsa_type[(PBLong)new PBInt(8)] = (PBString)(lva_result[7]);
			lsa_type[(PBLong)new PBInt(9)] = (PBString)(lva_result[8]);
			lsa_type[(PBLong)new PBInt(10)] = (PBString)(lva_result[9]);

		} while (!c__f_validateconnection.f_validateconnection(this.getappobj().getsystemconnection()));

		//return next level
		if (PBSystemFunctions.IsNull((PBAny)((PBString)(lsa_type[(PBLong)new PBInt(1)])))) {
			// A null first column in the selected row ends the search with -1.
			lla_probtypecd = new PBInt(- 1);
		} else {
			for (ll_counter = new PBInt(1); ll_counter <= new PBInt(10); ll_counter += 1) {
				// The scan stops at the first slot the caller left empty that has a value in the
				// matched row. Filled slots and empty row columns are skipped.
				if (PBSystemFunctions.IsNull((PBAny)((PBString)(levelarray[ll_counter]))) && ! PBSystemFunctions.IsNull((PBAny)((PBString)(lsa_type[ll_counter])))) { lla_probtypecd = ll_counter; break; }
			} // end for
		} // end if

		return (PBInt)(lla_probtypecd);
	}

	/// <summary>
	/// Builds a column name from il_pamlevel. fieldno 2 selects the description name, and any other
	/// value selects the code name. Examples: level 1, fieldno 1 gives "probtype_probtypecd". Level
	/// 3, fieldno 2 gives "probtype3_typedesc3". Level 8, fieldno 2 gives
	/// "probanal3_analysisdesc3".
	/// </summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", MessageId = "Extensive-logic-flow")]
	[PBFunction("getpamfieldname", new string[] { "integer" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getpamfieldname(PBInt fieldno)
	{
		PBString ls_fieldname = PBString.DefaultValue;
		PBString ls_tieldname = PBString.DefaultValue;
		PBString ls_prefix = PBString.DefaultValue;

		switch (fieldno.Value) {
		case 1:
			ls_tieldname = "analysiscd";
			ls_prefix = "probtypecd";
			break;
		case 2:
			ls_tieldname = "analysisdesc";
			ls_prefix = "typedesc";
			break;
		default:
			ls_tieldname = "analysiscd";
			ls_prefix = "probtypecd";
			break;
		} // end switch

		// Level 1 is the only probtype level with no number suffix. Levels 2–5 carry the number on
		// both the table part and the column part.
		if (il_pamlevel == new PBInt(1)) {
			ls_fieldname = "probtype_" + ls_prefix;
		} else if (il_pamlevel < new PBInt(6)) {
			ls_fieldname = "probtype" + PBSystemFunctions.String(il_pamlevel) + "_" + ls_prefix + PBSystemFunctions.String(il_pamlevel);
		} else if (il_pamlevel == new PBInt(6)) {
			ls_fieldname = "probanal1_" + ls_tieldname;
		} else {
			// Analysis levels are renumbered by subtracting 5, so level 7 becomes probanal2 with
			// suffix 2. Level 6 is handled above without a suffix on the column part.
			ls_fieldname = "probanal" + PBSystemFunctions.String(il_pamlevel - new PBInt(5)) + "_" + ls_tieldname + PBSystemFunctions.String(il_pamlevel - new PBInt(5));
		} // end if

		return ls_fieldname;
	}

	/// <summary>
	/// Builds a condition joined with "and", with no leading "where". Only slots before the current
	/// level contribute. Example: at level 3 with slots A, B and C, the result is "
	/// probtypematrix.probtypecd = 'A'  and  probtypematrix.probtypecd2 = 'B' ". Slot 3 is left
	/// out. The method returns "" if the array has fewer than 10 slots.
	/// </summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", MessageId = "Extensive-logic-flow")]
	[PBFunction("buildpamfiltersql", new string[] { "string", "integer" }, PBModifier.Public, PBFunctionType.Function)]
	[SuppressMessage("Microsoft.Performance", "CA1819:PropertiesShouldNotReturnArrays")]
	[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
	public virtual PBString buildpamfiltersql_2_345252223(
		[PBArray(typeof(PBString))]
		PBArray levelarray, PBInt extranetonly)
	{
		PBString ls_sql = default(PBString);
		PBLong ll_counter = default(PBLong);

		ls_sql = "";

		if (PBSystemFunctions.UpperBound((PBAny)levelarray) < new PBInt(10)) return (PBString)new PBString("");

		//remove empty levels
		for (ll_counter = new PBInt(1); ll_counter <= new PBInt(10); ll_counter += 1) {
			// Empty strings are turned into null in the same way as in getnextpamlevel, so blank
			// slots add no condition.
			if (((PBString)levelarray[ll_counter]) == "") { levelarray.SetNull(new PBLong[]{ll_counter}); }
		} // end for

		// Slot 1 is handled on its own because its column, probtypecd, has no number suffix.
		if (! PBSystemFunctions.IsNull((PBAny)((PBString)(levelarray[(PBLong)new PBInt(1)]))) && (PBLong)new PBInt(1) < il_pamlevel) {

			ls_sql += " probtypematrix.probtypecd = '" + of_quotevalue((PBString)(levelarray[(PBLong)new PBInt(1)])) + "' ";

		} // end if

		// Slots 2–5 map to probtypecd2…probtypecd5. An "and" is added only once some condition
		// already exists.
		for (ll_counter = new PBInt(2); ll_counter <= new PBInt(5); ll_counter += 1) {
			if (! PBSystemFunctions.IsNull((PBAny)((PBString)(levelarray[ll_counter]))) && ll_counter < il_pamlevel) {

				if (ls_sql != "") { ls_sql += " and "; }
				ls_sql += " probtypematrix.probtypecd" + PBSystemFunctions.String(ll_counter) + " = '" + of_quotevalue((PBString)(levelarray[ll_counter])) + "' ";
			} // end if

		} // end for

		for (ll_counter = new PBInt(1); ll_counter <= new PBInt(5); ll_counter += 1) {
			// Slots 6–10 map to analysis1…analysis5. Each is included only when its slot index,
			// counter+5, is below il_pamlevel.
			if (! PBSystemFunctions.IsNull((PBAny)((PBString)(levelarray[ll_counter + new PBInt(5)]))) && ll_counter + new PBInt(5) < il_pamlevel) {

				if (ls_sql != "") { ls_sql += " and "; }
				ls_sql += " probtypematrix.analysis" + PBSystemFunctions.String(ll_counter) + " = '" + of_quotevalue((PBString)(levelarray[ll_counter + new PBInt(5)])) + "' ";
			} // end if

		} // end for

		//if only getting top level probtypes then only include extranet
		if (il_pamlevel == new PBInt(1) && extranetonly == new PBInt(1)) {
			if (ls_sql != "") { ls_sql += " and "; }
			ls_sql += " probtype.extranet = 1 ";
		} // end if
		return ls_sql;
	}

	/// <summary>
	/// Doubles single quotes so a value stays inside its quoted SQL literal. For example, O'Neil
	/// becomes O''Neil.
	/// </summary>
	private static string of_quotevalue(PBString value)
	{
		return value.ToString().Replace("'", "''");
	}

	[PBEvent("constructor")]
	[PBEventToken(PBEventTokens.pbm_constructor)]
	[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", MessageId = "Extensive-logic-flow")]
	public override PBLong constructor()
	{
		// The base constructor runs first, so ids_data is in place before setpamlevel assigns its
		// data object.
		base.constructor();
		// Starts every instance at level 1 with d_list_probtype. This also sets il_pamlevel to 1
		// before any field-name or filter call.
		setpamlevel(new PBInt(1));
		return new PBLong(0);
	}

	[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", MessageId = "Extensive-logic-flow")]
	[PBEvent("create")]
	public override void create() {
		base.create();
	}

	[PBEvent("destroy")]
	[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", MessageId = "Extensive-logic-flow")]
	public override void destroy() {
		base.destroy();
	}
	#endregion Methods
	#region Constructors
	/// <summary>
	/// _init is called on construction before any PowerBuilder events run.
	/// </summary>
	public c__n_intlist_probtypematrix() {
		_init();
	}

	/// <summary>
	/// A PBAny holding an unbounded any array is unpacked into a new instance. The cast yields null
	/// when FromUnboundedAnyArray reports no success. Any other value is cast directly, which
	/// throws InvalidCastException if it is not this type.
	/// </summary>
	public static explicit operator c__n_intlist_probtypematrix(PBAny v) {
		if (v.Value is PBUnboundedAnyArray an_array) {
			c__n_intlist_probtypematrix result = new c__n_intlist_probtypematrix();
			if (result.FromUnboundedAnyArray(an_array) > 0) return result;
			return null!;
		} else {
			return (c__n_intlist_probtypematrix)v.Value;
		} // end if
	}
	#endregion Constructors
} // end type c__n_intlist_probtypematrix
