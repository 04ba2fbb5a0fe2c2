/*
 * Wraps a private datastore, ids_data, which the constructor creates and every data method
 * delegates to. The wrapper adds 1-based row range checks, filter bookkeeping, rewriting of the
 * WHERE clause in the current SELECT, data sharing with DataWindows and datastores, XML and blob
 * state transfer, and file export. The first SELECT seen by addselectcriteriasql or
 * clearselectcriteria is kept in is_originalsql, so later criteria build on each other until
 * clearselectcriteria restores it. setconnection, which setapplication calls with the system
 * connection, records the transaction so sharedata can push it to PFC-based DataWindows. The
 * destructor destroys the datastore.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Common;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.WinWebDataWindowCommon;
	[PBGroup("n_internaldataobj", PBGroupType.NonVisualObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_internaldataobj : @c__n_internalobject
	{
		/// <summary>
		/// Transaction last given to setconnection. sharedata(datawindow) passes it on and replaces
		/// it if the dynamic call returns the argument as by-reference.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance, "io_transactionobject", null, "n_internaldataobj", null, null, PBModifier.Protected, "")]
		protected c__n_tr io_transactionobject;
		/// <summary>
		/// Created in the constructor; every data method dereferences it, so none of them can be
		/// used before the constructor has run.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance, "ids_data", null, "n_internaldataobj", null, null, PBModifier.Protected, "")]
		protected c__n_ds_internalobj ids_data;
		[PBEvent("sqlpreview")]
		[PBNoImplement]
		public virtual PBLong sqlpreview(PBSQLPreviewFunctionValue request, PBSQLPreviewTypeValue sqltype, PBString sqlsyntax, PBDWBufferValue buffer, PBLong row)
		{
			// At this level the hook only returns a null long; descendants supply behaviour.
			return PBLong.NullValue;

		}

		[PBEvent("dataitemchanged")]
		public virtual PBLong dataitemchanged(PBLong row, PBDWObject dwo, PBString data)
		{
			// Returns 0 here; descendants override to react to item changes.
			return (PBLong)(new PBInt(0));

		}

		[PBFunction("getxml", new string[] {}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBString getxml()
		{
			// Walks the dot-notation path datawindow.data.xml on the datastore's Object through
			// dynamic property lookups and converts the final value to a string.
			PBAny la_datawindow = ((PBExtObject)ids_data.Object)[new PBString("datawindow"), PBBoolean.False];
			return PBSystemFunctions.String(((PBExtObject)((PBExtObject)la_datawindow.Value)[new PBString("data"), PBBoolean.False].Value)[new PBString("xml"), PBBoolean.True]);

		}

		[PBFunction("getxmldtd", new string[] {}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBString getxmldtd()
		{
			PBAny la_datawindow = ((PBExtObject)ids_data.Object)[new PBString("datawindow"), PBBoolean.False];
			// Same lookup path as getxml, but the last property read is xmldtd.
			return PBSystemFunctions.String(((PBExtObject)((PBExtObject)la_datawindow.Value)[new PBString("data"), PBBoolean.False].Value)[new PBString("xmldtd"), PBBoolean.True]);

		}

		[PBFunction("setfilter", new string[] {"string"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBInt setfilter(PBString filter)
		{
			PBInt li_rc = PBInt.DefaultValue;

			// SetFilter only stores the expression; Filter() below applies it, and it runs only
			// when SetFilter returned a non-negative code.
			li_rc = ids_data.SetFilter(filter);
			if ((bool)((PBLong)li_rc >= (PBLong)(new PBInt(0))))
			{
				li_rc = ids_data.Filter();
			}
			if ((bool)((PBLong)li_rc >= (PBLong)(new PBInt(0))))
			{
				// is_filter changes only when both steps succeed, so a failed filter leaves
				// getfilter reporting the last filter that was applied.
				is_filter = filter;
			}
			return li_rc;

		}

		[PBFunction("getfilter", new string[] {}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBString getfilter()
		{
			// Returns the field's initial value until setfilter succeeds.
			return is_filter;

		}

		[PBFunction("rowcount", new string[] {}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBLong rowcount()
		{
			return ids_data.RowCount();

		}

		[PBFunction("getitem", new string[] {"long","string"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBString getitem(PBLong row, PBString column)
		{
			// Rows are 1-based. With 3 rows, row 0 or row 4 returns an empty string without
			// touching the datastore.
			if ((bool)((row < (PBLong)(new PBInt(1))) | (row > rowcount())))
			{
				return new PBString("");
			}
			// Unlike getitemformatted, this goes through the base service's unformatted read.
			return ids_data.inv_base.of_getitemunformatted(row, column);

		}

		[PBFunction("getsqlselect", new string[] {}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBString getsqlselect()
		{
			PBString text = PBString.DefaultValue;

			text = ids_data.@GetSQLSelect();
			return text;

		}

		[PBFunction("setsqlselect", new string[] {"string"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBInt setsqlselect(PBString sql)
		{
			// Passed straight through; addselectcriteriasql treats a result below 1 as a syntax
			// error.
			return ids_data.SetSQLSelect(sql);

		}

		[PBFunction("setconnection", new string[] {"n_tr"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBInt setconnection(c__n_tr ao_transobject)
		{
			// Stored before the datastore call, so sharedata uses this transaction even if
			// of_settransobject reports failure.
			io_transactionobject = ao_transobject;
			return ids_data.of_settransobject(ao_transobject);

		}

		[PBFunction("addselectcriteriasql", new string[] {"string"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBInt addselectcriteriasql(PBString sql)
		{
			PBString table_clause = PBString.DefaultValue;
			PBString lstr_where = PBString.DefaultValue;
			PBInt li_index = PBInt.DefaultValue;
			PBArray lstr_sql = new PBUnboundedArray(typeof(c__n_cst_sqlattrib));
			c__n_cst_sql lnv_sql = (c__n_cst_sql)((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_sql));
			c__n_cst_string lnv_string = (c__n_cst_string)((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));



			// Empty or null criteria returns 0 before anything else, so is_originalsql is not
			// captured on such calls.
			if ((bool)((sql == new PBString("")) | PBSystemFunctions.IsNull((PBAny)sql)))
			{
				return new PBInt(0);
			}

			// The original SELECT is captured only on the first call. Later calls parse the
			// already-extended SQL, so criteria accumulate until clearselectcriteria.
			if ((bool)(is_originalsql == new PBString("")))
			{
				is_originalsql = getsqlselect();
			}

			lstr_where = sql;

			// The current SELECT, possibly already extended, is the one rewritten; if it is empty
			// or null, 0 is returned.
			table_clause = getsqlselect();
			if ((bool)((table_clause == new PBString("")) | PBSystemFunctions.IsNull((PBAny)table_clause)))
			{
				return new PBInt(0);
			}

			table_clause = lnv_string.of_globalreplace(table_clause, new PBString("union"), new PBString("***u*n*i*o*n***"));
			// The parser fills lstr_sql with statement parts. Only element 1's where clause is
			// changed below: the new criteria goes in front, joined with " and " when both strings
			// are longer than one character. Example: existing "status = 1" plus "name = 'A'"
			// gives "name = 'A' and status = 1".
			li_index = of_parse_2_2113381388_2_pfc_n_1219979905(lnv_sql, table_clause, ref lstr_sql);

			//Join the existing where clause with "and" when both clauses are present.
			if ((bool)((PBSystemFunctions.Len(((c__n_cst_sqlattrib)lstr_sql[(PBLong)(new PBInt(1))]).s_where) > (PBLong)(new PBInt(1))) & (PBSystemFunctions.Len(lstr_where) > (PBLong)(new PBInt(1)))))
			{
				((c__n_cst_sqlattrib)lstr_sql[lstr_sql.Extend((int)(PBLong)(new PBInt(1)))]).s_where = new PBString(" and ") + ((c__n_cst_sqlattrib)lstr_sql[(PBLong)(new PBInt(1))]).s_where;
			}

			//prefix the existing where with the new where clause
			((c__n_cst_sqlattrib)lstr_sql[lstr_sql.Extend((int)(PBLong)(new PBInt(1)))]).s_where = lstr_where + ((c__n_cst_sqlattrib)lstr_sql[(PBLong)(new PBInt(1))]).s_where;

			// Rebuilds the SELECT text from the edited parts through the assemble wrapper.
			table_clause = of_assemble_1_2113381388_1_pfc1284198292(lnv_sql, lstr_sql.ToUnbounded(typeof(c__n_cst_sqlattrib)));
			table_clause = lnv_string.of_globalreplace(table_clause, new PBString("***u*n*i*o*n***"), new PBString("union"));

			// li_index is reused to hold the setsqlselect result, which is also what the caller
			// gets back.
			li_index = setsqlselect(table_clause);
			if ((bool)((PBLong)li_index < (PBLong)(new PBInt(1))))
			{
				// A result below 1 is reported through the application's error object as an
				// invalid SELECT statement.
				getappobj().geterror().throwerror(new PBString("Syntax Error"), new PBString("Invalid SQL Select Statement"));
			}
			return li_index;

		}

		[PBFunction("clearselectcriteria", new string[] {}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBInt clearselectcriteria()
		{
			// If nothing has been captured yet, this call only records the current SELECT and
			// restores nothing. Later calls reset to it. Returns 1 whatever setsqlselect returns.
			if ((bool)(is_originalsql == new PBString("")))
			{
				is_originalsql = getsqlselect();
			}
			else
			{
				setsqlselect(is_originalsql);
			}
			return new PBInt(1);

		}

		[PBFunction("addselectcriteria", new string[] {"string","string","integer"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBInt addselectcriteria(PBString field, PBString value, PBInt matchtype)
		{
			PBString lstr_sql = PBString.DefaultValue;

			// matchtype 0 builds <>, 1 builds =, and 2 builds LIKE, where any wildcards must
			// already be in value. Example: field name, value O'Neil, matchtype 1 gives name =
			// 'O''Neil'.
			if ((bool)(matchtype == new PBInt(0)))
			{
				lstr_sql = (((field + new PBString(" <> '")) + cleansqlstring(value)) + new PBString("'"));
			}
			if ((bool)(matchtype == new PBInt(1)))
			{
				lstr_sql = (((field + new PBString(" = '")) + cleansqlstring(value)) + new PBString("'"));
			}
			if ((bool)(matchtype == new PBInt(2)))
			{
				lstr_sql = (((field + new PBString(" LIKE '")) + cleansqlstring(value)) + new PBString("'"));
			}
			return addselectcriteriasql(lstr_sql);

		}

		[PBFunction("setsourcexml", new string[] {"string"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBInt setsourcexml(PBString xml)
		{
			PBInt li_rc = PBInt.DefaultValue;

			// Reset runs first so the import replaces the current rows instead of adding to them.
			ids_data.Reset();
			li_rc = (PBInt)ids_data.ImportString(new PBSaveAsTypeValue(PBSaveAsType.XMLType), xml);
			return li_rc;

		}

		[PBFunction("sharedata", new string[] {"datawindow","boolean"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBInt sharedata(PBDataWindow datawindow, PBBoolean automaticview)
		{
			PBInt li_rc = PBInt.DefaultValue;

			// With automaticview, the DataWindow first takes the datastore's DataObject, because
			// ShareData needs matching result set descriptions.
			if ((bool)automaticview)
			{
				datawindow.DataObject = ids_data.DataObject;
			}
			li_rc = ids_data.ShareData((IPBDataWindowControl)(PBDataWindow)PBSystemFunctions.PBCheckNull(datawindow));
			// Only DataWindows whose pfc_descendant event returns 1 get the stored transaction,
			// sent through a dynamic of_settransobject call.
			if ((bool)(datawindow.TriggerEvent(new PBString("pfc_descendant")) == new PBInt(1)))
			{
				invokesettransobject<c__n_tr>(datawindow, ref io_transactionobject);
			}
			return li_rc;

		}

		[PBFunction("cleardata", new string[] {}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBInt cleardata()
		{
			return ids_data.Reset();

		}

		[PBFunction("getitemdatetime", new string[] {"long","string"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBDateTime getitemdatetime(PBLong row, PBString column)
		{
			PBDate ld_values = PBDate.DefaultValue;
			PBDateTime ldt_values = PBDateTime.DefaultValue;
			PBTime lt_value = PBTime.DefaultValue;

			ld_values.SetNull();
			// An out-of-range row skips every read and returns the variable's initial value.
			if (!(bool)((row < (PBLong)(new PBInt(1))) | (row > rowcount())))
			{
				try
				{
					try
					{
						PBString lstr_type = PBString.DefaultValue;

						// Compares the first five characters of ColType, lowercased and trimmed.
						// "datetime" becomes "datet", "date" and "time" stay as they are, and any
						// other type leaves the result unchanged.
						lstr_type = PBSystemFunctions.Trim(PBSystemFunctions.Lower(PBSystemFunctions.Left(ids_data.Describe(column + new PBString(".ColType")), (PBLong)(new PBInt(5)))));
						if ((bool)(lstr_type == new PBString("date")))
						{
							ld_values = ids_data.GetItemDate(row, column);
							// A date column is widened to a datetime at midnight.
							ldt_values = PBSystemFunctions.DateTime(ld_values, PBSystemFunctions.Time(new PBString("00:00")));
						}
						else if ((bool)(lstr_type == new PBString("datet")))
						{
							ldt_values = ids_data.GetItemDateTime(row, column);
						}
						else if ((bool)(lstr_type == new PBString("time")))
						{
							lt_value = ids_data.GetItemTime(row, column);
							// A time column is placed on 1900-01-01 so it fits the datetime return
							// type.
							ldt_values = PBSystemFunctions.DateTime(PBSystemFunctions.Date(new PBString("1900-01-01")), lt_value);
						}
					}
					catch (System.DivideByZeroException)
					{
						// Each .NET exception is mapped to a runtime error. The outer catch of
						// PBRuntimeErrorE swallows it, so the caller gets whatever value was held
						// at that point.
						PBRuntimeError.Throw(RuntimeErrorCode.DivideByZeroException);
						throw new System.Exception();
					}
					catch (System.NullReferenceException)
					{
						PBRuntimeError.Throw(RuntimeErrorCode.NullObjectException);
						throw new System.Exception();
					}
					catch (System.IndexOutOfRangeException)
					{
						PBRuntimeError.Throw(RuntimeErrorCode.OutOfRangeException);
						throw new System.Exception();
					}
				}
				catch (PBRuntimeErrorE)
				{
				}
			}
			return ldt_values;

		}

		[PBFunction("getitemformatted", new string[] {"long","string"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBString getitemformatted(PBLong row, PBString column)
		{
			if ((bool)((row < (PBLong)(new PBInt(1))) | (row > rowcount())))
			{
				return new PBString("");
			}
			// Formatted counterpart of getitem; it uses the same range rule and the same empty
			// result.
			return ids_data.inv_base.of_getitem(row, column);

		}

		[PBFunction("sharedata", new string[] {"datastore","boolean"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBInt sharedata(PBDataStore datastore, PBBoolean automaticview)
		{
			// Same sharing as the DataWindow overload, but no transaction is pushed to the target
			// datastore.
			if ((bool)automaticview)
			{
				datastore.DataObject = ids_data.DataObject;
			}
			return ids_data.ShareData((IPBDataStore)(PBDataStore)PBSystemFunctions.PBCheckNull(datastore));

		}

		[PBFunction("getitemnumber", new string[] {"long","string"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBDecimal getitemnumber(PBLong row, PBString column)
		{
			PBDecimal ldc_return = new PBDecimal(0);

			// Starts as null, so an out-of-range row or a failed read returns a null decimal
			// rather than 0.
			ldc_return.SetNull();
			if (!(bool)((row < (PBLong)(new PBInt(1))) | (row > rowcount())))
			{
				try
				{
					try
					{
						// AssignFrom copies the read value into the decimal that was set to null
						// earlier.
						ldc_return.AssignFrom((PBDecimal)ids_data.GetItemNumber(row, column));
					}
					catch (System.DivideByZeroException)
					{
						PBRuntimeError.Throw(RuntimeErrorCode.DivideByZeroException);
						throw new System.Exception();
					}
					catch (System.NullReferenceException)
					{
						PBRuntimeError.Throw(RuntimeErrorCode.NullObjectException);
						throw new System.Exception();
					}
					catch (System.IndexOutOfRangeException)
					{
						PBRuntimeError.Throw(RuntimeErrorCode.OutOfRangeException);
						throw new System.Exception();
					}
				}
				catch (PBRuntimeErrorE)
				{
				}
			}
			return ldc_return;

		}

		[PBFunction("describedw", new string[] {"string"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBString describedw(PBString query)
		{
			// Raw Describe passthrough; the caller must build valid describe syntax.
			return ids_data.Describe(query);

		}

		[PBFunction("setfullstate", new string[] {"blob"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBInt setfullstate(PBBlob binarydata)
		{
			PBInt li_ret = PBInt.DefaultValue;

			li_ret = ids_data.SetFullState(binarydata.ToPBBlob(-1));

			// SetFullState replaces the datastore's state. If its itr_object is then valid,
			// of_settransobject is called again with that transaction to re-apply it.
			if ((bool)PBSystemFunctions.IsValid((PBPowerObject)ids_data.itr_object))
			{
				ids_data.of_settransobject(ids_data.itr_object);
			}
			return li_ret;

		}

		[PBFunction("cleansqlstring", new string[] {"string"}, PBModifier.Protected, PBFunctionType.Instance)]
		public virtual PBString cleansqlstring(PBString text)
		{
			c__n_cst_string lnv_string = (c__n_cst_string)((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));
			PBString lstr_text = PBString.DefaultValue;
			// Doubles each single quote so the value can sit inside a quoted SQL literal. Example:
			// O'Neil becomes O''Neil.
			lstr_text = lnv_string.of_globalreplace(text, new PBString("'"), new PBString("''"), new PBBoolean(true));

			return lstr_text;

		}

		[PBFunction("deleterow", new string[] {"long"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBInt deleterow(PBLong row)
		{
			PBInt li_Rc = PBInt.DefaultValue;

			// Returns -1 for an out-of-range row; otherwise it returns DeleteRow's own result.
			if ((bool)((row < (PBLong)(new PBInt(1))) | (row > rowcount())))
			{
				return new PBInt(-1);
			}

			li_Rc = ids_data.DeleteRow(row);

			return li_Rc;

		}

		[PBFunction("getitemurlenc", new string[] {"long","string"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBString getitemurlenc(PBLong row, PBString column)
		{
			PBOleObject lole_control = null;



			// A new OLE automation object is created and connected on every call. The unformatted
			// item from getitem, which is an empty string for a bad row, goes to its encodeurl
			// method.
			lole_control = (PBOleObject)base.CreateInstance(typeof(PBOleObject));
			lole_control.connectToNewObject(new PBString("PSCRMSystemControl.Object"));
			PBAny[] la_args = new PBAny[1];

			la_args[0] = (PBAny)getitem(row, column);
			return (PBString)lole_control.__invoke_method(new PBString("encodeurl"), new PBUInt((ushort)1), new PBUnboundedAnyArray(la_args), PBBoolean.True);

		}

		[PBFunction("saveas", new string[] {"string","integer","boolean"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBLong saveas(PBString filename, PBInt savetype, PBBoolean includecolumnheaders)
		{
			PBSaveAsTypeValue llsv_param;
			llsv_param = default(PBSaveAsTypeValue);
			c__n_enum_applicationsettings lnv_enum = (c__n_enum_applicationsettings)((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_enum_applicationsettings));

			// Codes 1 to 7 choose Excel8, Text, CSV, SQLInsert, HTMLTable, XML and PDF. Any other
			// code returns -2 without saving.
			PBInt switch_0 = savetype;
			if ((bool)(switch_0 == new PBInt(1)))
			{
				llsv_param = new PBSaveAsTypeValue(PBSaveAsType.Excel8);
			}
			else if ((bool)(switch_0 == new PBInt(2)))
			{
				llsv_param = new PBSaveAsTypeValue(PBSaveAsType.Text);
			}
			else if ((bool)(switch_0 == new PBInt(3)))
			{
				llsv_param = new PBSaveAsTypeValue(PBSaveAsType.CSV);
			}
			else if ((bool)(switch_0 == new PBInt(4)))
			{
				llsv_param = new PBSaveAsTypeValue(PBSaveAsType.SQLInsert);
			}
			else if ((bool)(switch_0 == new PBInt(5)))
			{
				llsv_param = new PBSaveAsTypeValue(PBSaveAsType.HTMLTable);
			}
			else if ((bool)(switch_0 == new PBInt(6)))
			{
				llsv_param = new PBSaveAsTypeValue(PBSaveAsType.XMLType);
			}
			else if ((bool)(switch_0 == new PBInt(7)))
			{
				llsv_param = new PBSaveAsTypeValue(PBSaveAsType.PDF);
				// The PDF export method depends on the ghostscriptenabled preference, which
				// defaults to false: Distill through a named printer, or otherwise XSL-FO without
				// printing. Modify changes stay on the datastore for later exports.
				if ((bool)getappobj().getprofile().loadsettingboolean(c__n_enum_applicationsettings.section_preferences, c__n_enum_applicationsettings.preferences_ghostscriptenabled, new PBBoolean(false)))
				{
					ids_data.Modify(new PBString("Datawindow.Export.PDF.Method=Distill!"));
					ids_data.Modify(new PBString("DataWindow.Export.PDF.Distill.CustomPostScript=1"));
					ids_data.Modify(new PBString("DataWindow.Printer=\"WeldaVan PDF Printer\" "));

				}
				else
				{
					ids_data.Modify(new PBString("Datawindow.Export.PDF.Method=XSLFOP!"));
					ids_data.Modify(new PBString("Datawindow.Export.PDF.xslfop.print=No"));

				}
			}
			else
			{
				return (PBLong)(new PBInt(-2));
			}
			// Every format is written with UTF-8 encoding.
			return (PBLong)ids_data.SaveAs(filename, llsv_param, includecolumnheaders, new PBEncodingValue(PBEncoding.UTF8));

		}

		[PBFunction("setapplication", new string[] {"n_internal_application"}, PBModifier.Public, PBFunctionType.Instance)]
		public override PBInt setapplication( c__n_internal_application ao_application)
		{
			PBInt li_rc = PBInt.DefaultValue;

			// The base implementation runs first. The application's system connection then becomes
			// this object's transaction, and the base result is returned, not setconnection's.
			li_rc = base.setapplication(ao_application);
			this.setconnection(ao_application.getconnectionmanager().getsystemconnection());

			return li_rc;

		}

		[PBFunction("isitemnull", new string[] {"long","string"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBBoolean isitemnull(PBLong row, PBString column)
		{
			// Out-of-range rows are reported as not null.
			if ((bool)((row < (PBLong)(new PBInt(1))) | (row > rowcount())))
			{
				return new PBBoolean(false);
			}
			return ids_data.inv_base.of_isitemnull(row, column);

		}

		[PBFunction("modifydw", new string[] {"string"}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBString modifydw(PBString syntax)
		{
			return ids_data.Modify(syntax);

		}

		[PBFunction("getdatawindowobjectname", new string[] {}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBString getdatawindowobjectname()
		{
			return ids_data.@DataObject;

		}

		[PBFunction("getfullstate", new string[] {}, PBModifier.Public, PBFunctionType.Instance)]
		public virtual PBBlob getfullstate()
		{
			PBBlob lblb_return = PBBlob.DefaultValue;
			// GetFullState fills the blob through its reference argument.
			ids_data.GetFullState(ref lblb_return);

			return lblb_return;

		}

		[PBEvent("create")]
		public override void create()
		{
			base.create();

		}

		[PBEvent("destroy")]
		public override void destroy()
		{
			base.destroy();

		}

		[PBEvent("constructor")]
		[PBEventToken(PBEventTokens.PBConstructor)]
		public override PBLong constructor()
		{
			base.constructor();

			// Creates the datastore, enables its base service and registers this object as its
			// requestor; all later delegation depends on these steps.
			ids_data = (c__n_ds_internalobj)base.CreateInstance(typeof(c__n_ds_internalobj));
			ids_data.of_setbase(new PBBoolean(true));
			ids_data.of_setrequestor( this);

			return new PBLong(0);

		}

		[PBEvent("destructor")]
		[PBEventToken(PBEventTokens.PBDestructor)]
		public override PBLong destructor()
		{
			base.destructor();

			// The datastore is destroyed only while both it and the application object are still
			// valid.
			if ((bool)(PBSystemFunctions.IsValid((PBPowerObject)ids_data) & PBSystemFunctions.IsValid((PBPowerObject)getappobj())))
			{
				((IPBSession)PBSession.CurrentSession).DestroyObject((object)ids_data);
			}
			return new PBLong(0);

		}



		/// <summary>
		/// Calls of_parse_2_2113381388 on the given object; astr_sql is passed by reference and
		/// receives the parsed statement parts.
		/// </summary>
		public PBInt of_parse_2_2113381388_2_pfc_n_1219979905(c__pfc_n_cst_sql this__object, PBString as_sql, ref PBArray astr_sql)
		{
			PBInt returnValue_0 = this__object.of_parse_2_2113381388(as_sql, ref astr_sql);

			return returnValue_0;
		}

		public PBString of_assemble_1_2113381388_1_pfc1284198292(c__pfc_n_cst_sql this__object, PBArray astr_sql)
		{
			// The parts are copied into a fresh unbounded array before assembly, so the callee
			// gets a copy and not the caller's array.
			PBArray local__astr_sql = new PBUnboundedArray(typeof(c__n_cst_sqlattrib));
			local__astr_sql.AssignFrom(astr_sql);
			PBString returnValue_0 = this__object.of_assemble_1_2113381388(local__astr_sql);

			return returnValue_0;
		}

		/// <summary>
		/// Calls of_settransobject dynamically on the DataWindow, since PBDataWindow does not
		/// declare it, and copies the value back when the call marks the argument as by-reference.
		/// </summary>
		private PBAny invokesettransobject<T0>(PBDataWindow this__object, ref T0 transobject) where T0 : c__n_tr
		{
			PBArgument[] largs = new PBArgument[1];
			PBAny la_return;

			largs[0] = new PBArgument((object)transobject, ParameterStyle.ByValue, typeof(c__n_tr));
			la_return = PBMethod.InvokeDynamic((object)this__object, "of_settransobject", ref largs);
			if (largs[0].Style == ParameterStyle.ByReference)
			{
				transobject = (T0)largs[0].Value;
			}
			return la_return;
		}

		/// <summary>
		/// Last filter expression that setfilter applied successfully.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance, "is_filter", null, "n_internaldataobj", "", typeof(PBString), PBModifier.Protected, "= ''")]
		protected PBString is_filter = new PBString("");

		/// <summary>
		/// SELECT captured by addselectcriteriasql or clearselectcriteria while the field still
		/// equals ''; clearselectcriteria restores it.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance, "is_originalsql", null, "n_internaldataobj", null, null, PBModifier.Protected, "")]
		protected PBString is_originalsql = PBString.DefaultValue;

		[PBVariable(VariableTypeKind.Instance, "is_maintablename", null, "n_internaldataobj", null, null, PBModifier.Protected, "")]
		protected PBString is_maintablename = PBString.DefaultValue;



		public c__n_internaldataobj()
		{
			this._init();
		}


		/// <summary>
		/// An unbounded any-array is rebuilt into a new instance, and null is returned when
		/// FromUnboundedAnyArray gives 0 or less. Any other value is cast directly.
		/// </summary>
		public static explicit operator c__n_internaldataobj(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray)
			{
				PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value;
				var ret = new c__n_internaldataobj();
				if (ret.FromUnboundedAnyArray(a) > 0)
				{
					return ret;
				}
				return null;
			}
			return (c__n_internaldataobj)v.Value;
		}



	}


