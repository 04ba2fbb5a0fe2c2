/*
 * Wraps the inherited data store ids_data so that callers can load a report definition, pass
 * retrieval criteria as strings, retrieve rows, edit them and save them. Callers first use
 * setreport or setreportsyntax, which builds ids_data from syntax and attaches the system
 * connection. Next comes setretrievalcriteria, which converts the strings into typed values in
 * ia_criteria using the report's declared arguments. Then retrieve pads those values to 100
 * arguments. The setitem methods reject rows outside 1 to rowcount with -1, deleterow only deletes
 * when the update table name starts with "x_", and failed saves and retrieves are reported through
 * the application's error object.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Sybase.PowerBuilder;
[PBGroup("n_intlist_report", Sybase.PowerBuilder.PBGroupType.NonVisual, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 usr 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intlist_report : c__n_internaldataobj_list {

	/// <summary>
	/// Typed retrieval arguments built by setretrievalcriteria_1_345252223, one slot per processed
	/// argument, holding a string, date, decimal, time, datetime or a whole array for the list
	/// types; retrieve passes them to ids_data in order and getretrievalcriteriaany_1_1875022546
	/// returns them.
	/// </summary>
	[Sybase.PowerBuilder.PBArray(typeof(Sybase.PowerBuilder.PBAny))]
	[Sybase.PowerBuilder.PBVariable(Sybase.PowerBuilder.VariableTypeKind.Instance, "ia_criteria", null, "n_intlist_report", null, null, Sybase.PowerBuilder.PBModifier.Protected, "")]
	protected Sybase.PowerBuilder.PBArray ia_criteria = new Sybase.PowerBuilder.PBUnboundedAnyArray();

	/// <summary>
	/// Criteria strings exactly as the caller last passed them to setretrievalcriteria_1_345252223,
	/// kept even for entries that were never converted; getretrievalcriteria_1_345252223 hands this
	/// copy back.
	/// </summary>
	[Sybase.PowerBuilder.PBArray(typeof(Sybase.PowerBuilder.PBString))]
	[Sybase.PowerBuilder.PBVariable(Sybase.PowerBuilder.VariableTypeKind.Instance, "is_criteria", null, "n_intlist_report", null, null, Sybase.PowerBuilder.PBModifier.Protected, "")]
	protected Sybase.PowerBuilder.PBArray is_criteria = new Sybase.PowerBuilder.PBUnboundedStringArray();

	//********************************************************************
	//  Object     :  N_INTLIST_REPORT
	//  Event      :  Constructor
	//********************************************************************
	public c__n_intlist_report() {
		// Runs the inherited initialisation so that the instance is set up before any of the
		// report methods touch ids_data.
		_init();
	}

	/// <summary>
	/// Loads a report by name from a library and applies it through setreportsyntax, returning that
	/// method's 1 or -1. An empty or null library falls back to the default runtime library. A name
	/// without a backslash counts as relative and gets the "AppDataPath" installation string put
	/// directly in front, with no separator added. For example, "reports.pbl" becomes the
	/// AppDataPath value followed by "reports.pbl".
	/// </summary>
	[Sybase.PowerBuilder.PBFunction("setreport", new string[]{"string", "string"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBInt setreport(Sybase.PowerBuilder.PBString report, Sybase.PowerBuilder.PBString reportlibrary) {
		Sybase.PowerBuilder.PBString synerrors = Sybase.PowerBuilder.PBString.DefaultValue;
		c__n_internaladmin_reportdefs lnv_reportdefs = null;
		c__n_internaladmindata_reportdefs lnv_datareportdefs = null;
		// Two helpers are created here: one supplies the default library name, and the other loads
		// stored report definitions when the export finds nothing.
		lnv_reportdefs = (c__n_internaladmin_reportdefs) base.CreateInstance(typeof(c__n_internaladmin_reportdefs));
		lnv_reportdefs.setapplication(getappobj());
		lnv_datareportdefs = (c__n_internaladmindata_reportdefs) base.CreateInstance(typeof(c__n_internaladmindata_reportdefs));
		lnv_datareportdefs.setapplication(getappobj());
		// Empty and null are both treated as "no library given", so that both cases use the
		// default.
		if (new Sybase.PowerBuilder.PBBoolean((reportlibrary == new Sybase.PowerBuilder.PBString("")) | PBSystemFunctions.IsNull(reportlibrary))) {
			reportlibrary = lnv_reportdefs.getdefaultruntimelibrary();
		}
		// Pos returns 0 when there is no backslash, so only bare names are made relative to the
		// application data path, and paths that already contain one are used as given.
		if (new Sybase.PowerBuilder.PBBoolean(PBSystemFunctions.Pos(reportlibrary, new Sybase.PowerBuilder.PBString("\\")) == new Sybase.PowerBuilder.PBInt(0))) {
			reportlibrary = getappobj().getinstallation().getinstallationstringbyname(new Sybase.PowerBuilder.PBString("AppDataPath")) + reportlibrary;
		}
		// The export returns the DataWindow's source syntax. When it returns a non-empty string,
		// that string is passed straight to setreportsyntax as the definition.
		synerrors = Sybase.PowerBuilder.PBSystemFunctions.LibraryExport(reportlibrary, report, new Sybase.PowerBuilder.PBLibExportTypeValue(Sybase.PowerBuilder.PBLibExportType.ExportDataWindow));
		// If nothing came out of the library, the report is loaded from the stored definitions and
		// its first definition is used instead; an empty result there makes setreportsyntax return
		// -1.
		if (new Sybase.PowerBuilder.PBBoolean((synerrors == new Sybase.PowerBuilder.PBString("")) | PBSystemFunctions.IsNull(synerrors))) {
			lnv_datareportdefs.load(report);
			synerrors = lnv_datareportdefs.getreportdefinition(new Sybase.PowerBuilder.PBInt(1));
		}
		return setreportsyntax(synerrors);
	}

	/// <summary>
	/// Sets a column value from a string and returns -1 for a row outside 1..rowcount, 0 when the
	/// column already holds that value, and otherwise the result of the write. A result of 1 leads
	/// to AcceptText, whose result is returned instead.
	/// </summary>
	[Sybase.PowerBuilder.PBFunction("setitem", new string[]{"long", "string", "string"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBInt setitem(Sybase.PowerBuilder.PBLong row, Sybase.PowerBuilder.PBString column, Sybase.PowerBuilder.PBString value) {
		Sybase.PowerBuilder.PBInt lsc_result = Sybase.PowerBuilder.PBInt.DefaultValue;
		if (new Sybase.PowerBuilder.PBBoolean(new Sybase.PowerBuilder.PBBoolean(row < new Sybase.PowerBuilder.PBInt(1)) | new Sybase.PowerBuilder.PBBoolean(row > rowcount()))) {
			return new Sybase.PowerBuilder.PBInt(-1);
		}
		// Skipping identical values avoids marking the row as modified when nothing changed, and
		// the caller can tell this case apart by the 0 result.
		if (new Sybase.PowerBuilder.PBBoolean(getitem(row, column) == value)) {
			return new Sybase.PowerBuilder.PBInt(0);
		}
		lsc_result = ids_data.inv_base.of_setitem(row, column, value);
		if (new Sybase.PowerBuilder.PBBoolean(lsc_result == new Sybase.PowerBuilder.PBInt(1))) {
			// The edit is committed to the buffer only after the write reports 1, so a failed
			// write returns its own code unchanged.
			lsc_result = ids_data.AcceptText();
		}
		return lsc_result;
	}

	/// <summary>
	/// Writes a datetime into a date, datetime or time column, converting it to fit the column's
	/// type. The first five characters of the lowercased ColType decide the case: "date" keeps only
	/// the date part, "datetime" gives "datet" and takes the full value, and "time" keeps only the
	/// time part. Any other type, "timestamp" for example (which gives "times"), writes nothing and
	/// returns the default result.
	/// </summary>
	[Sybase.PowerBuilder.PBFunction("setitemdatetime", new string[]{"long", "string", "datetime"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBInt setitemdatetime(Sybase.PowerBuilder.PBLong row, Sybase.PowerBuilder.PBString column, Sybase.PowerBuilder.PBDateTime value) {
		Sybase.PowerBuilder.PBInt lsc_result = Sybase.PowerBuilder.PBInt.DefaultValue;
		Sybase.PowerBuilder.PBTime ltm_value = Sybase.PowerBuilder.PBTime.DefaultValue;
		Sybase.PowerBuilder.PBDate ldt_value = Sybase.PowerBuilder.PBDate.DefaultValue;
		if (new Sybase.PowerBuilder.PBBoolean(new Sybase.PowerBuilder.PBBoolean(row < new Sybase.PowerBuilder.PBInt(1)) | new Sybase.PowerBuilder.PBBoolean(row > rowcount()))) {
			return new Sybase.PowerBuilder.PBInt(-1);
		}
		// The inner catches turn .NET divide-by-zero, null-reference and index errors into
		// PowerBuilder runtime errors. The outer catch takes PBRuntimeErrorE, so such an error
		// ends the method with whatever lsc_result held at that point.
		try {
			try {
				Sybase.PowerBuilder.PBString type = PBSystemFunctions.Trim(PBSystemFunctions.Lower(PBSystemFunctions.Left(ids_data.Describe(column + new Sybase.PowerBuilder.PBString(".ColType")), new Sybase.PowerBuilder.PBInt(5))));
				if (new Sybase.PowerBuilder.PBBoolean(type == new Sybase.PowerBuilder.PBString("date"))) {
					ldt_value = PBSystemFunctions.Date(value);
					lsc_result = ids_data.SetItem(row, column, ldt_value);
				}
				else if (new Sybase.PowerBuilder.PBBoolean(type == new Sybase.PowerBuilder.PBString("datet"))) {
					lsc_result = ids_data.SetItem(row, column, value);
				}
				else if (new Sybase.PowerBuilder.PBBoolean(type == new Sybase.PowerBuilder.PBString("time"))) {
					ltm_value = PBSystemFunctions.Time(value);
					lsc_result = ids_data.SetItem(row, column, ltm_value);
				}
			}
			catch (DivideByZeroException ex) {
				Sybase.PowerBuilder.PBRuntimeError.Throw(Sybase.PowerBuilder.RuntimeErrorCode.DivideByZeroError);
				throw new Exception();
			}
			catch (NullReferenceException ex) {
				Sybase.PowerBuilder.PBRuntimeError.Throw(Sybase.PowerBuilder.RuntimeErrorCode.NullObjectReferenceError);
				throw new Exception();
			}
			catch (IndexOutOfRangeException ex) {
				Sybase.PowerBuilder.PBRuntimeError.Throw(Sybase.PowerBuilder.RuntimeErrorCode.ArrayBoundsError);
				throw new Exception();
			}
		}
		catch (Sybase.PowerBuilder.PBRuntimeErrorE ex) {
			Sybase.PowerBuilder.PBRuntimeError e = ex.E;
		}
		return lsc_result;
	}

	/// <summary>
	/// Writes a number into a column after the same 1..rowcount check as setitem. The value goes
	/// directly to ids_data.SetItem, so it skips the unchanged-value test and the AcceptText step
	/// of setitem. Errors are handled in the same way as in setitemdatetime.
	/// </summary>
	[Sybase.PowerBuilder.PBFunction("setitemnumber", new string[]{"long", "string", "double"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBInt setitemnumber(Sybase.PowerBuilder.PBLong row, Sybase.PowerBuilder.PBString column, Sybase.PowerBuilder.PBDouble value) {
		Sybase.PowerBuilder.PBInt lsc_result = Sybase.PowerBuilder.PBInt.DefaultValue;
		if (new Sybase.PowerBuilder.PBBoolean(new Sybase.PowerBuilder.PBBoolean(row < new Sybase.PowerBuilder.PBInt(1)) | new Sybase.PowerBuilder.PBBoolean(row > rowcount()))) {
			return new Sybase.PowerBuilder.PBInt(-1);
		}
		try {
			try {
				lsc_result = ids_data.SetItem(row, column, value);
			}
			catch (DivideByZeroException ex) {
				Sybase.PowerBuilder.PBRuntimeError.Throw(Sybase.PowerBuilder.RuntimeErrorCode.DivideByZeroError);
				throw new Exception();
			}
			catch (NullReferenceException ex) {
				Sybase.PowerBuilder.PBRuntimeError.Throw(Sybase.PowerBuilder.RuntimeErrorCode.NullObjectReferenceError);
				throw new Exception();
			}
			catch (IndexOutOfRangeException ex) {
				Sybase.PowerBuilder.PBRuntimeError.Throw(Sybase.PowerBuilder.RuntimeErrorCode.ArrayBoundsError);
				throw new Exception();
			}
		}
		catch (Sybase.PowerBuilder.PBRuntimeErrorE ex) {
			Sybase.PowerBuilder.PBRuntimeError e = ex.E;
		}
		return lsc_result;
	}

	/// <summary>
	/// Inserts a row at the given position and passes on the data store's result without any range
	/// check of its own.
	/// </summary>
	[Sybase.PowerBuilder.PBFunction("insertrow", new string[]{"long"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBLong insertrow(Sybase.PowerBuilder.PBLong position) {
		return ids_data.InsertRow(position);
	}

	/// <summary>
	/// Deletes a row only when the report's update table name, with any owner prefix before the
	/// first dot removed, starts with "x_". Otherwise it returns -2 and leaves the data unchanged.
	/// </summary>
	[Sybase.PowerBuilder.PBFunction("deleterow", new string[]{"long"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public override Sybase.PowerBuilder.PBInt deleterow(Sybase.PowerBuilder.PBLong row) {
		Sybase.PowerBuilder.PBString lsc_updatetablename = Sybase.PowerBuilder.PBString.DefaultValue;
		lsc_updatetablename = new Sybase.PowerBuilder.PBString(describe(new Sybase.PowerBuilder.PBString("DataWindow.Table.UpdateTable")));
		// Removes the prefix up to and including the first dot. For example "dbo.x_items" has its
		// dot at 4, so Mid from 5 gives "x_items", which passes the check that follows.
		if (new Sybase.PowerBuilder.PBBoolean(PBSystemFunctions.Pos(lsc_updatetablename, new Sybase.PowerBuilder.PBString(".")) > new Sybase.PowerBuilder.PBInt(0))) {
			lsc_updatetablename = new Sybase.PowerBuilder.PBString(PBSystemFunctions.Mid(lsc_updatetablename, PBSystemFunctions.Pos(lsc_updatetablename, new Sybase.PowerBuilder.PBString(".")) + new Sybase.PowerBuilder.PBInt(1)));
		}
		if (new Sybase.PowerBuilder.PBBoolean(new Sybase.PowerBuilder.PBString(PBSystemFunctions.Left(lsc_updatetablename, new Sybase.PowerBuilder.PBInt(2))) != new Sybase.PowerBuilder.PBString("x_"))) {
			return new Sybase.PowerBuilder.PBInt(-2);
		}
		return ids_data.DeleteRow(row);
	}

	/// <summary>
	/// Builds ids_data from DataWindow syntax. It returns 1 when Create reports no errors, and -1
	/// for empty or null syntax or when Create reports errors.
	/// </summary>
	[Sybase.PowerBuilder.PBFunction("setreportsyntax", new string[]{"string"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBInt setreportsyntax(Sybase.PowerBuilder.PBString reportsyntax) {
		Sybase.PowerBuilder.PBString syntax = Sybase.PowerBuilder.PBString.DefaultValue;
		Sybase.PowerBuilder.PBString errors = new Sybase.PowerBuilder.PBString("");
		syntax = reportsyntax;
		// Empty or null syntax is never given to Create; the "no definition" text only makes the
		// test below fail.
		if (new Sybase.PowerBuilder.PBBoolean((syntax == new Sybase.PowerBuilder.PBString("")) | PBSystemFunctions.IsNull(syntax))) {
			errors = new Sybase.PowerBuilder.PBString("no definition");
		}
		else {
			ids_data.Create(syntax, ref errors);
		}
		if (new Sybase.PowerBuilder.PBBoolean(errors == new Sybase.PowerBuilder.PBString(""))) {
			// The system connection is attached only after a successful Create, so a failed
			// definition never gets a connection.
			setconnection(getappobj().getconnectionmanager().getsystemconnection());
			return new Sybase.PowerBuilder.PBInt(1);
		}
		return new Sybase.PowerBuilder.PBInt(-1);
	}

	/// <summary>
	/// Keeps the caller's strings in is_criteria and converts them into ia_criteria using the types
	/// from the report's argument list. It returns the first unprocessed position, or the default
	/// value (zero) when the report has no arguments. Three arguments with three criteria return 4,
	/// and three arguments with only two criteria stop at 3 and return 3.
	/// </summary>
	[Sybase.PowerBuilder.PBFunction("setretrievalcriteria", new string[]{"string"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBInt setretrievalcriteria_1_345252223([Sybase.PowerBuilder.PBArray(typeof(Sybase.PowerBuilder.PBString))] Sybase.PowerBuilder.PBArray criterialist) {
		Sybase.PowerBuilder.PBInt i = Sybase.PowerBuilder.PBInt.DefaultValue;
		Sybase.PowerBuilder.PBInt n_subscripts = Sybase.PowerBuilder.PBInt.DefaultValue;
		Sybase.PowerBuilder.PBArray tempanyarray = new Sybase.PowerBuilder.PBUnboundedAnyArray();
		Sybase.PowerBuilder.PBString arguments = Sybase.PowerBuilder.PBString.DefaultValue;
		Sybase.PowerBuilder.PBArray syntaxarray = new Sybase.PowerBuilder.PBUnboundedStringArray();
		Sybase.PowerBuilder.PBArray strarray = new Sybase.PowerBuilder.PBUnboundedStringArray();
		Sybase.PowerBuilder.PBArray datearray = new Sybase.PowerBuilder.PBUnboundedDateArray();
		Sybase.PowerBuilder.PBArray datetimearray = new Sybase.PowerBuilder.PBUnboundedDateTimeArray();
		Sybase.PowerBuilder.PBArray timearray = new Sybase.PowerBuilder.PBUnboundedTimeArray();
		Sybase.PowerBuilder.PBArray numberarray = new Sybase.PowerBuilder.PBUnboundedDecimalArray();
		c__n_cst_string lnv_string = (c__n_cst_string) ((IPBSession) PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));
		Sybase.PowerBuilder.PBArray tempstrarray = new Sybase.PowerBuilder.PBUnboundedStringArray();
		// The raw strings are stored before any parsing, so is_criteria holds them even when the
		// report declares no arguments.
		is_criteria.AssignFrom(criterialist);

		// A result of "?" means that the describe gave no argument list. In that case the loop is
		// skipped and ia_criteria becomes empty.
		arguments = ids_data.Describe(new Sybase.PowerBuilder.PBString("DataWindow.Table.Arguments"));
		if (new Sybase.PowerBuilder.PBBoolean(arguments != new Sybase.PowerBuilder.PBString("?"))) {
			// The argument list is split on carriage returns and then on line feeds. The loop
			// below reads syntaxarray as it is after both splits.
			of_parsetoarray_3_345252223_3_877135576(lnv_string, arguments, new Sybase.PowerBuilder.PBString("\r"), ref syntaxarray);
			of_parsetoarray_3_345252223_3_877135576(lnv_string, arguments, new Sybase.PowerBuilder.PBString("\n"), ref syntaxarray);
			n_subscripts = new Sybase.PowerBuilder.PBInt(1);
			for (; n_subscripts <= PBSystemFunctions.UpperBound(syntaxarray); n_subscripts += (short) 1) {
				// Criteria and arguments are paired by position. Extra arguments without criteria
				// are left out here, and retrieve later passes empty strings for them.
				if (new Sybase.PowerBuilder.PBBoolean(n_subscripts > PBSystemFunctions.UpperBound(criterialist))) {
					break;
				}
				// Each argument entry is split on tabs. Its second field is the declared type,
				// such as "string", "date" or "numberlist", and it decides how the matching
				// criterion is converted.
				of_parsetoarray_3_345252223_3_1167379834(lnv_string, (Sybase.PowerBuilder.PBString) syntaxarray[n_subscripts], new Sybase.PowerBuilder.PBString("\t"), ref tempstrarray);
				Sybase.PowerBuilder.PBString type = (Sybase.PowerBuilder.PBString) tempstrarray[new Sybase.PowerBuilder.PBInt(2)];
				if (new Sybase.PowerBuilder.PBBoolean(type == new Sybase.PowerBuilder.PBString("string"))) {
					tempanyarray[tempanyarray.Extend(n_subscripts)] = PBSystemFunctions.String((Sybase.PowerBuilder.PBString) criterialist[n_subscripts]);
				}
				else if (new Sybase.PowerBuilder.PBBoolean(type == new Sybase.PowerBuilder.PBString("date"))) {
					tempanyarray[tempanyarray.Extend(n_subscripts)] = PBSystemFunctions.Date((Sybase.PowerBuilder.PBString) criterialist[n_subscripts]);
				}
				else if (new Sybase.PowerBuilder.PBBoolean(type == new Sybase.PowerBuilder.PBString("number"))) {
					tempanyarray[tempanyarray.Extend(n_subscripts)] = PBSystemFunctions.Dec((Sybase.PowerBuilder.PBString) criterialist[n_subscripts]);
				}
				else if (new Sybase.PowerBuilder.PBBoolean(type == new Sybase.PowerBuilder.PBString("time"))) {
					tempanyarray[tempanyarray.Extend(n_subscripts)] = PBSystemFunctions.Time((Sybase.PowerBuilder.PBString) criterialist[n_subscripts]);
				}
				else if (new Sybase.PowerBuilder.PBBoolean(type == new Sybase.PowerBuilder.PBString("datetime"))) {
					tempanyarray[tempanyarray.Extend(n_subscripts)] = PBSystemFunctions.DateTime((Sybase.PowerBuilder.PBString) criterialist[n_subscripts]);
				}
				else {
					// Any type not matched above is treated as a possible list: the criterion is
					// split on commas, and each piece is converted to the element type named by
					// the list type.
					of_parsetoarray_3_345252223_3_877135576(lnv_string, PBSystemFunctions.String((Sybase.PowerBuilder.PBString) criterialist[n_subscripts]), new Sybase.PowerBuilder.PBString(","), ref strarray);
					Sybase.PowerBuilder.PBString type1 = (Sybase.PowerBuilder.PBString) tempstrarray[new Sybase.PowerBuilder.PBInt(2)];
					if (new Sybase.PowerBuilder.PBBoolean(type1 == new Sybase.PowerBuilder.PBString("stringlist"))) {
						// For "stringlist", the comma-split pieces are stored unchanged as one
						// array in this argument's slot.
						tempanyarray[tempanyarray.Extend(n_subscripts)] = strarray;
					}
					else if (new Sybase.PowerBuilder.PBBoolean(type1 == new Sybase.PowerBuilder.PBString("datelist"))) {
						i = new Sybase.PowerBuilder.PBInt(1);
						for (; i <= PBSystemFunctions.UpperBound(strarray); i += (short) 1) {
							// Each piece is converted on its own. For example
							// "2020-01-01,2020-02-01" becomes a two-element date array.
							datearray[datearray.Extend(i)] = PBSystemFunctions.Date((Sybase.PowerBuilder.PBString) strarray[i]);
						}
						tempanyarray[tempanyarray.Extend(n_subscripts)] = datearray;
					}
					else if (new Sybase.PowerBuilder.PBBoolean(type1 == new Sybase.PowerBuilder.PBString("numberlist"))) {
						i = new Sybase.PowerBuilder.PBInt(1);
						for (; i <= PBSystemFunctions.UpperBound(strarray); i += (short) 1) {
							// Numeric list elements are converted with Dec, so the resulting array
							// holds decimals.
							numberarray[numberarray.Extend(i)] = PBSystemFunctions.Dec((Sybase.PowerBuilder.PBString) strarray[i]);
						}
						tempanyarray[tempanyarray.Extend(n_subscripts)] = numberarray;
					}
					else if (new Sybase.PowerBuilder.PBBoolean(type1 == new Sybase.PowerBuilder.PBString("timelist"))) {
						i = new Sybase.PowerBuilder.PBInt(1);
						for (; i <= PBSystemFunctions.UpperBound(strarray); i += (short) 1) {
							timearray[timearray.Extend(i)] = PBSystemFunctions.Time((Sybase.PowerBuilder.PBString) strarray[i]);
						}
						tempanyarray[tempanyarray.Extend(n_subscripts)] = timearray;
					}
					else if (new Sybase.PowerBuilder.PBBoolean(type1 == new Sybase.PowerBuilder.PBString("datetimelist"))) {
						i = new Sybase.PowerBuilder.PBInt(1);
						for (; i <= PBSystemFunctions.UpperBound(strarray); i += (short) 1) {
							datetimearray[datetimearray.Extend(i)] = PBSystemFunctions.DateTime((Sybase.PowerBuilder.PBString) strarray[i]);
						}
						tempanyarray[tempanyarray.Extend(n_subscripts)] = datetimearray;
					}
					else {
						// A type that is neither a scalar nor a known list type keeps the
						// criterion as its original string.
						tempanyarray[tempanyarray.Extend(n_subscripts)] = PBSystemFunctions.String((Sybase.PowerBuilder.PBString) criterialist[n_subscripts]);
					}
				}
			}
		}
		// Replaces the previous typed criteria completely, so values from an earlier call do not
		// carry over.
		ia_criteria.AssignFrom(tempanyarray);
		return n_subscripts;
	}

	/// <summary>
	/// Retrieves with the stored typed criteria, always passing exactly 100 arguments, and returns
	/// the data store's row count or error code. A negative result with non-empty SQL error text is
	/// also reported through the application's error object before it is returned.
	/// </summary>
	[Sybase.PowerBuilder.PBFunction("retrieve", new string[]{}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public override Sybase.PowerBuilder.PBLong retrieve() {
		Sybase.PowerBuilder.PBLong result = Sybase.PowerBuilder.PBLong.DefaultValue;
		Sybase.PowerBuilder.PBArray retrieveargs = new Sybase.PowerBuilder.PBUnboundedAnyArray();
		Sybase.PowerBuilder.PBInt l_count = Sybase.PowerBuilder.PBInt.DefaultValue;
		Sybase.PowerBuilder.PBString errtext = Sybase.PowerBuilder.PBString.DefaultValue;
		retrieveargs.AssignFrom(ia_criteria);
		// Padding starts just after the last real criterion. With three criteria, positions 4
		// through 100 get empty strings, so every one of the 100 indexes below exists.
		l_count = new Sybase.PowerBuilder.PBInt(PBSystemFunctions.UpperBound(ia_criteria) + new Sybase.PowerBuilder.PBInt(1));
		for (; l_count <= new Sybase.PowerBuilder.PBInt(100); l_count += (short) 1) {
			retrieveargs[retrieveargs.Extend(l_count)] = new Sybase.PowerBuilder.PBString("");
		}
		result = ids_data.Retrieve(new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(1)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(2)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(3)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(4)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(5)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(6)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(7)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(8)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(9)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(10)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(11)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(12)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(13)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(14)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(15)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(16)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(17)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(18)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(19)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(20)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(21)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(22)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(23)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(24)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(25)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(26)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(27)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(28)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(29)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(30)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(31)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(32)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(33)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(34)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(35)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(36)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(37)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(38)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(39)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(40)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(41)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(42)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(43)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(44)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(45)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(46)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(47)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(48)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(49)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(50)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(51)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(52)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(53)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(54)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(55)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(56)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(57)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(58)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(59)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(60)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(61)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(62)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(63)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(64)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(65)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(66)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(67)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(68)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(69)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(70)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(71)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(72)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(73)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(74)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(75)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(76)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(77)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(78)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(79)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(80)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(81)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(82)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(83)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(84)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(85)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(86)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(87)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(88)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(89)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(90)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(91)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(92)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(93)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(94)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(95)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(96)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(97)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(98)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(99)]), new Sybase.PowerBuilder.PBAny(retrieveargs[new Sybase.PowerBuilder.PBInt(100)]));
		// A failure is only reported when there is SQL error text, so a negative result without
		// any text is returned silently.
		if (new Sybase.PowerBuilder.PBBoolean(result < new Sybase.PowerBuilder.PBInt(0))) {
			errtext = new Sybase.PowerBuilder.PBString(ids_data.itr_object.SQLErrText);
			if (new Sybase.PowerBuilder.PBBoolean(errtext != new Sybase.PowerBuilder.PBString(""))) {
				getappobj().geterror().throwerror(new Sybase.PowerBuilder.PBString("Retrieve report failed"), new Sybase.PowerBuilder.PBString("Retrieve report failed\r\n") + errtext);
			}
		}
		return result;
	}

	/// <summary>
	/// Copies the typed criteria built by the last call to setretrievalcriteria_1_345252223 into
	/// the caller's array, and always returns 1.
	/// </summary>
	[Sybase.PowerBuilder.PBFunction("getretrievalcriteriaany", new string[]{"ref any"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBInt getretrievalcriteriaany_1_1875022546([Sybase.PowerBuilder.PBArray(typeof(Sybase.PowerBuilder.PBAny))] ref Sybase.PowerBuilder.PBArray criterialist) {
		criterialist.AssignFrom(ia_criteria);
		return new Sybase.PowerBuilder.PBInt(1);
	}

	/// <summary>
	/// Copies back the raw criteria strings exactly as the caller last passed them, and always
	/// returns 1.
	/// </summary>
	[Sybase.PowerBuilder.PBFunction("getretrievalcriteria", new string[]{"ref string"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBInt getretrievalcriteria_1_345252223([Sybase.PowerBuilder.PBArray(typeof(Sybase.PowerBuilder.PBString))] ref Sybase.PowerBuilder.PBArray criterialist) {
		criterialist.AssignFrom(is_criteria);
		return new Sybase.PowerBuilder.PBInt(1);
	}

	/// <summary>
	/// Passes the describe request straight to ids_data; deleterow uses it to read the update
	/// table.
	/// </summary>
	[Sybase.PowerBuilder.PBFunction("describe", new string[]{"string"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBString describe(Sybase.PowerBuilder.PBString propertylist) {
		return ids_data.Describe(propertylist);
	}

	/// <summary>
	/// Saves the data store's changes and returns 1 on success. A commit follows only when
	/// autocommit is true, so otherwise the caller must commit. Any other result rolls the
	/// transaction back and reports the failure through the application's error object before
	/// returning.
	/// </summary>
	[Sybase.PowerBuilder.PBFunction("save", new string[]{"boolean"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBInt save(Sybase.PowerBuilder.PBBoolean autocommit) {
		Sybase.PowerBuilder.PBInt result = Sybase.PowerBuilder.PBInt.DefaultValue;
		Sybase.PowerBuilder.PBString errtext = Sybase.PowerBuilder.PBString.DefaultValue;
		result = ids_data.pfc_update(new Sybase.PowerBuilder.PBBoolean(true), new Sybase.PowerBuilder.PBBoolean(true));
		if (new Sybase.PowerBuilder.PBBoolean(result == new Sybase.PowerBuilder.PBInt(1))) {
			if (autocommit) {
				ids_data.itr_object.of_commit();
			}
		}
		else {
			// The error text is read before the rollback, so the reported message belongs to the
			// failed update.
			errtext = new Sybase.PowerBuilder.PBString(ids_data.itr_object.SQLErrText);
			ids_data.itr_object.of_rollback();
			getappobj().geterror().throwerror(new Sybase.PowerBuilder.PBString("Save report failed"), new Sybase.PowerBuilder.PBString("Save report failed\r\n") + errtext);
		}
		return result;
	}

	/// <summary>
	/// Sets a column to null with the same results as setitem: -1 for a row out of range, 0 when
	/// the column is already null, and otherwise the result of the write and then of AcceptText.
	/// </summary>
	[Sybase.PowerBuilder.PBFunction("setitemnull", new string[]{"long", "string"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual Sybase.PowerBuilder.PBInt setitemnull(Sybase.PowerBuilder.PBLong row, Sybase.PowerBuilder.PBString column) {
		Sybase.PowerBuilder.PBInt lsc_result = Sybase.PowerBuilder.PBInt.DefaultValue;
		Sybase.PowerBuilder.PBAny ls_null = Sybase.PowerBuilder.PBAny.DefaultValue;
		// A null value is prepared in a local Any and then cast to string for of_setitem, so the
		// string-based setter can write it.
		ls_null.SetNull();
		if (new Sybase.PowerBuilder.PBBoolean(new Sybase.PowerBuilder.PBBoolean(row < new Sybase.PowerBuilder.PBInt(1)) | new Sybase.PowerBuilder.PBBoolean(row > rowcount()))) {
			return new Sybase.PowerBuilder.PBInt(-1);
		}
		// A column that is already null is left alone, so the row is not marked as changed.
		if (new Sybase.PowerBuilder.PBBoolean(PBSystemFunctions.IsNull(getitem(row, column)))) {
			return new Sybase.PowerBuilder.PBInt(0);
		}
		lsc_result = ids_data.inv_base.of_setitem(row, column, (Sybase.PowerBuilder.PBString) ls_null);
		if (new Sybase.PowerBuilder.PBBoolean(lsc_result == new Sybase.PowerBuilder.PBInt(1))) {
			lsc_result = ids_data.AcceptText();
		}
		return lsc_result;
	}

	/// <summary>
	/// Adds no behaviour of its own to the inherited create event.
	/// </summary>
	[Sybase.PowerBuilder.PBEvent("create")]
	public override void create() {
		base.create();
	}

	/// <summary>
	/// Adds no behaviour of its own to the inherited destroy event.
	/// </summary>
	[Sybase.PowerBuilder.PBEvent("destroy")]
	public override void destroy() {
		base.destroy();
	}

	/// <summary>
	/// Calls of_parsetoarray_3_345252223 on the given string service object to split as_source on
	/// as_delimiter into as_array, and returns the count that call gives back.
	/// </summary>
	public Sybase.PowerBuilder.PBLong of_parsetoarray_3_345252223_3_877135576(c__pfc_n_cst_string this__object, Sybase.PowerBuilder.PBString as_source, Sybase.PowerBuilder.PBString as_delimiter, ref Sybase.PowerBuilder.PBArray as_array) {
		Sybase.PowerBuilder.PBLong returnv = this__object.of_parsetoarray_3_345252223(as_source, as_delimiter, ref as_array);
		return returnv;
	}

	/// <summary>
	/// Does the same forwarding as the wrapper above; setretrievalcriteria_1_345252223 uses it only
	/// to split argument entries on tabs.
	/// </summary>
	public Sybase.PowerBuilder.PBLong of_parsetoarray_3_345252223_3_1167379834(c__pfc_n_cst_string this__object, Sybase.PowerBuilder.PBString as_source, Sybase.PowerBuilder.PBString as_delimiter, ref Sybase.PowerBuilder.PBArray as_array) {
		Sybase.PowerBuilder.PBLong returnv = this__object.of_parsetoarray_3_345252223(as_source, as_delimiter, ref as_array);
		return returnv;
	}

	/// <summary>
	/// Converts an Any into this type. An Any that holds an unbounded Any array is loaded into a
	/// new instance, and the result is null if FromUnboundedAnyArray returns zero or less. Any
	/// other value is cast directly.
	/// </summary>
	public static explicit operator c__n_intlist_report(Sybase.PowerBuilder.PBAny v) {
		if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
			Sybase.PowerBuilder.PBUnboundedAnyArray lpbua = (Sybase.PowerBuilder.PBUnboundedAnyArray) v.Value;
			c__n_intlist_report lnuo = new c__n_intlist_report();
			if (lnuo.FromUnboundedAnyArray(lpbua) > 0) {
				return lnuo;
			}
			return null;
		}
		return (c__n_intlist_report) v.Value;
	}

};
