/*
 * Builds a DataWindow-backed data store, either from a syntax string or from a named report
 * definition, records its main table name without any dotted prefix, and retrieves rows with
 * criteria converted to the argument types the DataWindow declares. load passes its criteria
 * through of_getconvertedargs, which reads the declared retrieval arguments, splits them into
 * lines and tab-separated fields, and casts each criterion by its declared type name; list types
 * are split on commas. Retrieval is repeated until f_validateconnection accepts the store's
 * transaction. setconnection has to come before either initialise overload, because both hand
 * io_transactionobject to ids_data. save always commits and reports -1 unless exactly one row is
 * present.
 */
using System;
using Sybase.PowerBuilder;

    [PBGroup("n_intdata_custom", PBGroupType.User, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
    class c__n_intdata_custom : c__n_internaldataobj_detail
    {
        [PBFunction("load", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
        public virtual PBLong load_1_345252223([PBArray(typeof(PBString))] PBArray args)
        {
            PBArray ls_args = new PBUnboundedAnyArray();
            PBLong ll_rowsappended = PBLong.DefaultValue;
            // More than 100 criteria are refused with -100, which matches the 100-argument cap in
            // the conversion loop.
            if (PBSystemFunctions.UpperBound((PBAny)args) > 100)
            {
                return -100;
            }
            of_getconvertedargs_2_11846758348409985(this, (PBUnboundedAnyArray)(object)args.ToUnbounded(typeof(PBAny)), ref ls_args);
            do
            {
                // Retrieve always gets 100 arguments: ls_args[1] first, then ls_args[2] through
                // ls_args[100] in this fixed 99-slot array.
                PBAny[] la_args = new PBAny[99];
                for (int li_arg = 0; li_arg < 99; li_arg++)
                {
                    la_args[li_arg] = new PBAny((object)ls_args[li_arg + 2]);
                }
                ll_rowsappended = this.ids_data.Retrieve(new PBAny((object)ls_args[1]), la_args);
            } while (!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
            return ll_rowsappended;
        }

        [PBFunction("initialise", new string[] { "string", "string" }, PBModifier.Public, PBFunctionType.Function)]
        public virtual PBLong initialise(PBString tablename, PBString reportname)
        {
            // Loads the report definition named reportname, builds the store from its first
            // definition, then replaces the main table name with tablename. It returns -2 when the
            // definition load gives less than 1, and otherwise the result of binding the
            // transaction.
            PBLong ll_rc = PBLong.DefaultValue;
            PBInt li_pos = PBInt.DefaultValue;
            PBString ls_syntax = PBString.DefaultValue;
            PBString ls_tablename = PBString.DefaultValue;
            c__n_comadmindata_reportdefs l_reportdefs = null;
            // The report definitions come from the "reportdefs" object that the application object
            // supplies, checked for null before the cast.
            l_reportdefs = (c__n_comadmindata_reportdefs)(c__n_comobj)PBSystemFunctions.PBCheckNull(this.getappobj().getcomobject(new PBString("reportdefs"), new PBInt(2)));
            ll_rc = (PBLong)l_reportdefs.load(reportname);
            if (ll_rc < 1)
            {
                return -2;
            }
            ls_syntax = l_reportdefs.getreportdefinition(1);
            ll_rc = this.initialise(ls_syntax);
            ls_tablename = tablename;
            // Only the text after the first dot is kept; for example, "dbo.orders" has its dot at
            // 4, so Mid from 5 gives "orders".
            li_pos = (PBInt)PBSystemFunctions.Pos(ls_tablename, new PBString("."));
            if (li_pos > 0)
            {
                ls_tablename = PBSystemFunctions.Mid(ls_tablename, li_pos + 1);
            }
            // This overwrites the table name that the syntax overload just derived from the
            // DataWindow itself.
            this.is_maintablename = ls_tablename;
            return this.ids_data.of_settransobject(this.io_transactionobject);
        }

        [PBFunction("setconnection", new string[] { "n_tr" }, PBModifier.Public, PBFunctionType.Function)]
        public override PBInt setconnection(c__n_tr ao_transobject)
        {
            // The stored transaction is only applied to ids_data later, by initialise.
            this.io_transactionobject = ao_transobject;
            return new PBInt(1);
        }

        [PBFunction("setdefaultvalue", new string[] { "string", "string" }, PBModifier.Public, PBFunctionType.Function)]
        public virtual PBString setdefaultvalue(PBString columnname, PBString defaultvalue)
        {
            // Builds a Modify expression such as status.Initial='A' for columnname "status" and
            // defaultvalue "A", and returns the string that Modify gives back.
            return this.ids_data.Modify(columnname + new PBString(".Initial='") + defaultvalue + new PBString("'"));
        }

        [PBFunction("setincrementfield", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
        public virtual PBLong setincrementfield(PBString dbfieldname)
        {
            // Strips the main table prefix when present. With is_maintablename "orders" and
            // "orders.id", Left of 7 characters is "orders.", so Mid from 8 stores "id". Any other
            // name is stored unchanged, and the result is always 1.
            if (PBSystemFunctions.Left(dbfieldname, PBSystemFunctions.Len(this.is_maintablename) + 1) == this.is_maintablename + new PBString("."))
            {
                this.is_primarykeyfield = PBSystemFunctions.Mid(dbfieldname, PBSystemFunctions.Len(this.is_maintablename) + 2);
            }
            else
            {
                this.is_primarykeyfield = dbfieldname;
            }
            return 1;
        }

        [PBFunction("save", new string[] { "boolean" }, PBModifier.Public, PBFunctionType.Function)]
        public override PBInt save(PBBoolean autocommit)
        {
            PBInt li_rc = PBInt.DefaultValue;
            // The caller's autocommit value is ignored, and the base save always runs with
            // autocommit on.
            autocommit = new PBBoolean(true);
            this.ids_data.GetItemStatus(1, new PBInt(0), new PBDWBufferValue(PBDWBuffer.Primary));
            li_rc = base.save(new PBBoolean(true));
            // Even a successful base save is reported as -1 when the store does not hold exactly
            // one row.
            if (this.rowcount() != 1)
            {
                li_rc = new PBInt(-1);
            }
            return li_rc;
        }

        [PBFunction("initialise", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
        public virtual PBLong initialise(PBString syntax)
        {
            // Builds the store from DataWindow syntax and takes the main table from its
            // UpdateTable property, dropping any prefix up to the first dot.
            PBString ls_error = PBString.DefaultValue;
            PBString ls_tablename = PBString.DefaultValue;
            PBInt li_pos = PBInt.DefaultValue;
            this.ids_data.Create(syntax, ref ls_error);
            ls_tablename = this.ids_data.Describe(new PBString("DataWindow.Table.UpdateTable"));
            li_pos = (PBInt)PBSystemFunctions.Pos(ls_tablename, new PBString("."));
            if (li_pos > 0)
            {
                ls_tablename = PBSystemFunctions.Mid(ls_tablename, li_pos + 1);
            }
            this.is_maintablename = ls_tablename;
            // Binds the transaction set by setconnection; without an earlier setconnection,
            // io_transactionobject is whatever the field already holds.
            return this.ids_data.of_settransobject(this.io_transactionobject);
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

        [PBFunction("of_getconvertedargs", new string[] { "any", "ref any" }, PBModifier.Private, PBFunctionType.Function)]
        private PBInt of_getconvertedargs_2_1184675876([PBArray(typeof(PBAny))] PBArray criterialist, [PBArray(typeof(PBAny))] ref PBArray convertedlist)
        {
            // Turns each raw criterion into the type that the DataWindow declares for the argument
            // at the same position and returns the result in convertedlist. The return value is
            // one past the last index handled: 4 for three arguments, or 101 when the cap is hit.
            PBInt rc = PBInt.DefaultValue;
            PBInt lj = PBInt.DefaultValue;
            PBArray lls_temp = new PBUnboundedAnyArray();
            PBString ls_arguments = PBString.DefaultValue;
            PBArray ls_argumentslist = new PBUnboundedStringArray();
            PBArray ls_convertedarguments = new PBUnboundedStringArray();
            PBArray ld_converteddates = new PBUnboundedDateArray();
            PBArray ldt_converteddatetimes = new PBUnboundedDateTimeArray();
            PBArray lt_convertedtimes = new PBUnboundedTimeArray();
            PBArray ld_convertednumbers = new PBUnboundedDecimalArray();
            c__n_cst_string ln_string = (c__n_cst_string)((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));
            PBArray ls_convertedarray = new PBUnboundedStringArray();
            ls_arguments = ids_data.Describe(new PBString("DataWindow.Table.Arguments"));
            // When the description is "?", no conversion is done, and convertedlist ends up empty.
            if (ls_arguments != new PBString("?"))
            {
                // Both calls fill the same array, and the loop reads it as the second call, which
                // splits on line feed, leaves it.
                this.of_parsetoarray_3_345252223_3_877135576(ln_string, ls_arguments, new PBString("\r"), ref ls_argumentslist);
                this.of_parsetoarray_3_345252223_3_877135576(ln_string, ls_arguments, new PBString("\n"), ref ls_argumentslist);
                for (rc = 1; rc <= PBSystemFunctions.UpperBound((PBAny)ls_argumentslist); rc += 1)
                {
                    // No more than 100 declared arguments are converted, matching the limit
                    // checked in load.
                    if (!(rc <= 100))
                    {
                        break;
                    }
                    // Each argument line is split on tabs, and the second field is taken as the
                    // type name; for example, "id\tnumber" leads to Dec on criterion rc.
                    this.of_parsetoarray_3_345252223_3_1167379834(ln_string, (PBString)(object)ls_argumentslist[rc], new PBString("\t"), ref ls_convertedarray);
                    PBString ls_arg0 = (PBString)(object)ls_convertedarray[2];
                    if (ls_arg0 == new PBString("string"))
                    {
                        // Extend(rc) grows the result to rc entries, so converted values keep the
                        // same positions as their criteria.
                        lls_temp[lls_temp.Extend(rc)] = (PBAny)PBSystemFunctions.String(new PBAny((object)criterialist[rc]));
                    }
                    else if (ls_arg0 == new PBString("date"))
                    {
                        lls_temp[lls_temp.Extend(rc)] = (PBAny)PBSystemFunctions.Date(new PBAny((object)criterialist[rc]));
                    }
                    else if (ls_arg0 == new PBString("number"))
                    {
                        lls_temp[lls_temp.Extend(rc)] = (PBAny)PBSystemFunctions.Dec(new PBAny((object)criterialist[rc]));
                    }
                    else if (ls_arg0 == new PBString("time"))
                    {
                        lls_temp[lls_temp.Extend(rc)] = (PBAny)PBSystemFunctions.Time(new PBAny((object)criterialist[rc]));
                    }
                    else if (ls_arg0 == new PBString("datetime"))
                    {
                        lls_temp[lls_temp.Extend(rc)] = (PBAny)PBSystemFunctions.DateTime(new PBAny((object)criterialist[rc]));
                    }
                    else
                    {
                        // List types take the criterion as text split on commas, so "1,2,3" for a
                        // numberlist yields the decimals 1, 2 and 3.
                        this.of_parsetoarray_3_345252223_3_877135576(ln_string, PBSystemFunctions.String(new PBAny((object)criterialist[rc])), new PBString(","), ref ls_convertedarguments);
                        PBString ls_arg = (PBString)(object)ls_convertedarray[2];
                        if (ls_arg == new PBString("stringlist"))
                        {
                            lls_temp[lls_temp.Extend(rc)] = (PBAny)ls_convertedarguments;
                        }
                        else if (ls_arg == new PBString("datelist"))
                        {
                            for (lj = 1; lj <= PBSystemFunctions.UpperBound((PBAny)ls_convertedarguments); lj += 1)
                            {
                                ld_converteddates[ld_converteddates.Extend(lj)] = PBSystemFunctions.Date((PBString)(object)ls_convertedarguments[lj]);
                            }
                            lls_temp[lls_temp.Extend(rc)] = (PBAny)ld_converteddates;
                        }
                        else if (ls_arg == new PBString("numberlist"))
                        {
                            for (lj = 1; lj <= PBSystemFunctions.UpperBound((PBAny)ls_convertedarguments); lj += 1)
                            {
                                ld_convertednumbers[ld_convertednumbers.Extend(lj)] = PBSystemFunctions.Dec((PBAny)(PBString)(object)ls_convertedarguments[lj]);
                            }
                            lls_temp[lls_temp.Extend(rc)] = (PBAny)ld_convertednumbers;
                        }
                        else if (ls_arg == new PBString("timelist"))
                        {
                            for (lj = 1; lj <= PBSystemFunctions.UpperBound((PBAny)ls_convertedarguments); lj += 1)
                            {
                                lt_convertedtimes[lt_convertedtimes.Extend(lj)] = PBSystemFunctions.Time((PBString)(object)ls_convertedarguments[lj]);
                            }
                            lls_temp[lls_temp.Extend(rc)] = (PBAny)lt_convertedtimes;
                        }
                        else if (ls_arg == new PBString("datetimelist"))
                        {
                            for (lj = 1; lj <= PBSystemFunctions.UpperBound((PBAny)ls_convertedarguments); lj += 1)
                            {
                                ldt_converteddatetimes[ldt_converteddatetimes.Extend(lj)] = PBSystemFunctions.DateTime((PBAny)(PBString)(object)ls_convertedarguments[lj]);
                            }
                            lls_temp[lls_temp.Extend(rc)] = (PBAny)ldt_converteddatetimes;
                        }
                        else
                        {
                            // Any type name not handled above is passed on as a string.
                            lls_temp[lls_temp.Extend(rc)] = (PBAny)PBSystemFunctions.String(new PBAny((object)criterialist[rc]));
                        }
                    }
                }
            }
            convertedlist.AssignFrom(lls_temp);
            return rc;
        }

        private PBInt of_getconvertedargs_2_11846758348409985(c__n_intdata_custom this__object, PBArray criterialist, ref PBArray convertedlist)
        {
            // The criteria are copied into a new unbounded array before the private conversion
            // method is called.
            PBArray criterialist__mutable = new PBUnboundedAnyArray();
            criterialist__mutable.AssignFrom(criterialist);
            PBInt retval = this__object.of_getconvertedargs_2_1184675876(criterialist__mutable, ref convertedlist);
            return retval;
        }
        /// <summary>
        /// Forwards to of_parsetoarray_3_345252223 on the given string service; the wrapper below
        /// does the same.
        /// </summary>
        public PBLong of_parsetoarray_3_345252223_3_877135576(c__pfc_n_cst_string this__object, PBString as_source, PBString as_delimiter, ref PBArray as_array)
        {
            PBLong retval = this__object.of_parsetoarray_3_345252223(as_source, as_delimiter, ref as_array);
            return retval;
        }
        public PBLong of_parsetoarray_3_345252223_3_1167379834(c__pfc_n_cst_string this__object, PBString as_source, PBString as_delimiter, ref PBArray as_array)
        {
            PBLong retval = this__object.of_parsetoarray_3_345252223(as_source, as_delimiter, ref as_array);
            return retval;
        }
        public c__n_intdata_custom() => this._init();

        /// <summary>
        /// A value holding an unbounded any array is rebuilt into a new instance through
        /// FromUnboundedAnyArray, which gives null if that call does not return a positive result.
        /// Any other value is cast directly.
        /// </summary>
        public static explicit operator c__n_intdata_custom(PBAny v)
        {
            var val = v.Value;
            var arr = val as PBUnboundedAnyArray;
            if (arr != null)
            {
                var rval_ujc = new c__n_intdata_custom();
                if (rval_ujc.FromUnboundedAnyArray(arr) > 0)
                    return rval_ujc;
                else
                    return null;
            }
            return (c__n_intdata_custom)val;
        }
    }

