/* WARNING: This code was generated from a Powerbuilder library. Do not modify unless you really know what you are doing. 
Code generated on 2018-05-08 at 00:21:41 for PowerBuilder 12.6.9 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using Dw = Sybase.PowerBuilder.WinWebDataWindowCommon;
using Dwc = Sybase.PowerBuilder.WinWebDataWindowCommon;
using P = Sybase.PowerBuilder.WinWebDataWindowCommon.PBDWObject;
using Menu = System.Windows.Forms.Menu;
using pbdwe160_tlb;
using Sybase.PowerBuilder.DB;
using pbdwe165_tlb;
    [PBGroup("n_intdata_contactb2c", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_intdata_contactb2c : c__n_internaldataobj_detail
    {
        /// <summary>
        /// Pending note texts, each ending in a carriage return and line feed, waiting for the next
        /// save to write them as notepad rows. Entries occupy positions 1 to ii_notecount, and the
        /// list is emptied by load, new, cleardata and a successful save.
        /// </summary>
        [PBVariable(VariableTypeKind.Instance, "is_notes", null, "n_intdata_contactb2c", null, null, PBModifier.Protected, "")]
        [PBArray(typeof(PBString))]
        protected PBArray is_notes = new PBUnboundedStringArray();
        /// <summary>
        /// Number of pending notes, which is also the 1-based position of the most recently added
        /// note. It is kept in step with is_notes: every place that empties the array sets this
        /// back to zero.
        /// </summary>
        [PBVariable(VariableTypeKind.Instance, "ii_notecount", null, "n_intdata_contactb2c", 0, typeof(PBInt), PBModifier.Protected, "= 0")]
        protected PBInt ii_notecount = new PBInt(0);
        public c__n_intdata_contactb2c()
        {
            _init();
        }
        /// <summary>
        /// Starts a fresh read of one contact. It first discards any pending notes, so notes added
        /// for an earlier contact cannot be saved against this one. It then retrieves ids_data with
        /// the contact id converted to a string as the single retrieval argument. The result of the
        /// datastore's safe retrieve is returned as a long.
        /// </summary>
        [PBFunction("load", new string[] {
        "long"
        }, PBModifier.Public, PBFunctionType.Function)]
        public virtual PBLong load(PBLong contactid)
        {
            // TRANSLATOR c__n_intdata_contactb2c - Processing function load()
            PBArray notes_1;
            PBArray args_2;
            notes_1 = new PBUnboundedStringArray();
            is_notes.AssignFrom(notes_1);
            ii_notecount = new PBInt(0);
            args_2 = new PBUnboundedStringArray();
            // The retrieval argument list has exactly one entry. For example, a contact id of 1001
            // becomes the string "1001".
            args_2.SetExplicit(new PBString[] {
                    PBSystemFunctions.String(contactid)
                });
            return (PBLong)of_saferetrieve_1_1875022546_1583897533(
                ids_data,
                (PBArray)args_2.ToUnbounded(typeof(PBAny)));
        }
        /// <summary>
        /// Queues a note for the next save and returns 1, or returns 0 and stores nothing when the
        /// note does not compare greater than the empty string. For example, addnote("Call back")
        /// with no earlier notes stores "Call back" plus CR LF at position 1, sets ii_notecount to
        /// 1 and returns 1.
        /// </summary>
        [PBFunction("addnote", new string[] {
        "string"
        }, PBModifier.Public, PBFunctionType.Function)]
        public virtual PBInt addnote(PBString note)
        {
            // TRANSLATOR c__n_intdata_contactb2c - Processing function addnote()
            if (note > new PBString(
                ""))
            {
                // Chars 13 and 10 append a carriage return and line feed, so each stored note ends
                // on its own line.
                note = note + PBSystemFunctions.Char(
                    new PBInt(13)) + PBSystemFunctions.Char(
                    new PBInt(10));
                ii_notecount = ii_notecount + new PBInt(1);
                // The array is extended to the new count, and the note is written at that
                // position. The count therefore has to be raised first, as the line above does.
                is_notes[is_notes.Extend(
                    (int)(PBLong)ii_notecount)] = note;
                return new PBInt(1);
            }
            else
            {
                return new PBInt(0);
            }
        }
        [PBFunction("getnotepad", new string[] {
        }, PBModifier.Public, PBFunctionType.Function)]
        public virtual PBString getnotepad()
        {
            // TRANSLATOR c__n_intdata_contactb2c - Processing function getnotepad()
            return new PBString(
                "ONLY IMPLEMENTED IN VERSIONLESS WRAPPER");
        }
        /// <summary>
        /// Writes the contact, its division and company, a contact_xtra row, two phone rows for a
        /// new contact, and every pending note. The caller's autocommit argument is replaced with
        /// true, so the final commit or rollback always runs. The base save is called with false,
        /// so nothing is committed before that point. The method returns the base save's result, -1
        /// when the datastore does not hold exactly one row, or the result of the last note save.
        /// </summary>
        [PBFunction("save", new string[] {
        "boolean"
        }, PBModifier.Public, PBFunctionType.Function)]
        public override PBInt save(PBBoolean autocommit)
        {
            // TRANSLATOR c__n_intdata_contactb2c - Processing function save()
            PBInt l_rc_2;
            PBLong l_contactno_3;
            PBDWItemStatusValue l_cs_3;
            PBArray l_contactcol_4;
            PBArray l_contactless_4;
            PBArray l_divcol_5;
            PBArray l_compcol_5;
            PBArray compless_6;
            PBArray compcol_7;
            PBString l_Divno_8;
            c__n_intdata_addphone l_phone_2;
            PBString l_usercode_2;
            PBInt ll_count_2;
            PBInt newrow_2;
            c__n_intdata_notepad lnvo_notepad_1;
            l_contactcol_4 = new PBUnboundedStringArray();
            l_contactcol_4.SetExplicit(new PBString[] {
                    new PBString("contact_contno"),
                    new PBString("contact_prefdname"),
                    new PBString("contact_title"),
                    new PBString("contact_forename"),
                    new PBString("contact_surname"),
                    new PBString("contact_salutation"),
                    new PBString("contact_email"),
                    new PBString("contact_jobtitle"),
                    new PBString("contact_rolecd"),
                    new PBString("contact_primephone"),
                    new PBString("contact_primefax"),
                    new PBString("contact_source"),
                    new PBString("contact_mailflag"),
                    new PBString("contact_faxflag"),
                    new PBString("contact_swapmailfg"),
                    new PBString("contact_createdate"),
                    new PBString("contact_memolines"),
                    new PBString("contact_lastmemodt"),
                    new PBString("contact_addrno"),
                    new PBString("contact_divno"),
                    new PBString("contact_spokecd"),
                    new PBString("contact_spokedate"),
                    new PBString("contact_spoketime"),
                    new PBString("contact_secretaryname"),
                    new PBString("contact_secretaryphone"),
                    new PBString("contact_secretaryemail"),
                    new PBString("contact_department"),
                    new PBString("statusflag"),
                    new PBString("contact_emailflag")
                });
            l_contactless_4 = new PBUnboundedStringArray();
            l_contactless_4.SetExplicit(new PBString[] {
                    new PBString("contact_contno")
                });
            l_divcol_5 = new PBUnboundedStringArray();
            l_divcol_5.SetExplicit(new PBString[] {
                    new PBString("division_divno"),
                    new PBString("division_compno"),
                    new PBString("division_fcurrcode"),
                    new PBString("division_opcompany"),
                    new PBString("division_addrno"),
                    new PBString("division_statusflag"),
                    new PBString("division_oprano")
                });
            l_compcol_5 = new PBUnboundedStringArray();
            l_compcol_5.SetExplicit(new PBString[] {
                    new PBString("division_divno")
                });
            l_contactno_3 = PBLong.DefaultValue;
            l_cs_3 = new PBDWItemStatusValue();
            compless_6 = new PBUnboundedStringArray();
            compless_6.SetExplicit(new PBString[] {
                    new PBString("company_owner"),
                    new PBString("company_comptypecd"),
                    new PBString("company_statusflag"),
                    new PBString("company_compno")
                });
            l_Divno_8 = PBString.DefaultValue;
            compcol_7 = new PBUnboundedStringArray();
            compcol_7.SetExplicit(new PBString[] {
                    new PBString("company_compno")
                });
            l_phone_2 = null;
            l_usercode_2 = PBString.DefaultValue;
            ll_count_2 = PBInt.DefaultValue;
            newrow_2 = PBInt.DefaultValue;
            lnvo_notepad_1 = null;
            autocommit = new PBBoolean(
                true);
            // Multi-table mode lets the single datastore row update three tables. Each table is
            // registered with its key column list first and its updatable column list second.
            ids_data.of_SetMultiTable(
                new PBBoolean(
                    true));
            // Company is registered with company_compno as its key and owner, type, status and
            // number as its updatable columns.
            of_addtoupdate_3_1718855842_3_1807704799(
                ids_data.inv_multitable,
                new PBString(
                    "dba.company"),
                compcol_7,
                compless_6);
            // Division is keyed on division_divno and updates its number, company, currency,
            // operating company, address, status and operator columns.
            of_addtoupdate_3_1718855842_3_1807704799(
                ids_data.inv_multitable,
                new PBString(
                    "dba.division"),
                l_compcol_5,
                l_divcol_5);
            // Contact is keyed on contact_contno. Most of its detail columns are listed as
            // updatable, including statusflag and contact_emailflag.
            of_addtoupdate_3_1718855842_3_1807704799(
                ids_data.inv_multitable,
                new PBString(
                    "dba.contact"),
                l_contactless_4,
                l_contactcol_4);
            // The row-level status of row 1 is read before the base save runs, because the save
            // can change it. It is used later to tell whether this save inserted a new contact.
            l_cs_3 = ids_data.GetItemStatus(
                new PBInt(
                    1),
                new PBInt(
                    0),
                new PBDWBufferValue(PBDWBuffer.Primary));
            l_rc_2 = base.save(
                new PBBoolean(
                    false));
            // Even a successful base save is turned into -1 when the datastore does not hold
            // exactly one row. Every later step that depends on l_rc_2 is then skipped, and the
            // final branch rolls back.
            if ((rowcount()) != new PBInt(
                1))
            {
                l_rc_2 = new PBInt(
                    -1);
            }
            if (l_rc_2 >= new PBInt(
                0))
            {
                // The contact number and division number are read from row 1 after saving. They
                // link the extra row, the phone rows and the notes to the saved contact.
                l_contactno_3 = PBSystemFunctions.Long(
                    getitem(
                        new PBInt(
                            1),
                        new PBString(
                            "contact_contno")));
                l_Divno_8 = getitem(
                    new PBInt(
                        1),
                    new PBString(
                        "contact_divno"));
            }
            // This branch runs only for a row that was new and modified before the save, which
            // means a contact inserted by this call. Its inserts do not assign l_rc_2, so their
            // outcomes play no part in the commit or rollback decision.
            if (l_rc_2 >= new PBInt(
                0) && l_cs_3 == new PBDWItemStatusValue(
                    PBDWItemStatus.NewModified))
            {
                {
                    IntPtr currentPowerObject = ((PBSessionBase)PBSession.CurrentSession).RTThis;
                    // The statement text is split around a single bound value, the contact number.
                    // ON EXISTING SKIP makes the insert leave an existing contact_xtra row for
                    // that number unchanged.
                    DBStatement sql_n_trans1 = new DBStatement(new string[] {
                        "insert INTO dba.contact_xtra (contno)ON EXISTING SKIP VALUES (",
                        ")" }, new IPBValue[] {
                        l_contactno_3});
                    PBSQL.Insert(currentPowerObject, sql_n_trans1, new IPBValue[] {
                        l_contactno_3}, (PBTransaction)ids_data.itr_object);
                }
                // One addphone object is reused for two rows. Each new() call starts a fresh row
                // 1, and each row is saved before the next one is started.
                l_phone_2 = (c__n_intdata_addphone)this.CreateInstance(typeof(c__n_intdata_addphone));
                l_phone_2.setapplication(getappobj());
                l_phone_2.@new();
                // The first phone row copies contact_primephone under type PRIMEPHONE. The second,
                // further down, copies contact_primefax under type PRIMEFAX. Both use the contact
                // number as a string.
                l_phone_2.setitem(
                    new PBInt(
                        1),
                    new PBString(
                        "addphone_contno"),
                    PBSystemFunctions.String(
                        l_contactno_3));
                l_phone_2.setitem(
                    new PBInt(
                        1),
                    new PBString(
                        "addphone_typecd"),
                    new PBString(
                        "PRIMEPHONE"));
                l_phone_2.setitem(
                    new PBInt(
                        1),
                    new PBString(
                        "addphone_description"),
                    new PBString(
                        "Primary Phone"));
                l_phone_2.setitem(
                    new PBInt(
                        1),
                    new PBString(
                        "addphone_phone"),
                    getitem(
                        new PBInt(
                            1),
                        new PBString(
                            "contact_primephone")));
                l_phone_2.save(
                    new PBBoolean(
                        true));
                l_phone_2.@new();
                l_phone_2.setitem(
                    new PBInt(
                        1),
                    new PBString(
                        "addphone_contno"),
                    PBSystemFunctions.String(
                        l_contactno_3));
                l_phone_2.setitem(
                    new PBInt(
                        1),
                    new PBString(
                        "addphone_typecd"),
                    new PBString(
                        "PRIMEFAX"));
                l_phone_2.setitem(
                    new PBInt(
                        1),
                    new PBString(
                        "addphone_description"),
                    new PBString(
                        "Primary Fax"));
                l_phone_2.setitem(
                    new PBInt(
                        1),
                    new PBString(
                        "addphone_phone"),
                    getitem(
                        new PBInt(
                            1),
                        new PBString(
                            "contact_primefax")));
                l_phone_2.save(
                    new PBBoolean(
                        true));
            }
            // The user id is fetched once, and every note written by this save carries it.
            l_usercode_2 = getappobj().getuserid();
            if (l_rc_2 >= new PBInt(
                0))
            {
                ll_count_2 = new PBInt(
                    1);
                // The loop walks positions 1 to UpperBound(is_notes) and stops early once l_rc_2
                // goes negative. For example, with two pending notes where the first note's save
                // returns -1, only one notepad save is attempted.
                for (;ll_count_2 <= (PBSystemFunctions.UpperBound(is_notes)) && l_rc_2 >= new PBInt(0);ll_count_2 = ll_count_2 + (short)1)
                {
                    // Each note gets its own notepad object, and its save commits on its own
                    // terms. The row number that new() returns is used for every setitem call.
                    lnvo_notepad_1 = (c__n_intdata_notepad)this.CreateInstance(typeof(c__n_intdata_notepad));
                    lnvo_notepad_1.setapplication(getappobj());
                    newrow_2 = lnvo_notepad_1.@new();
                    // Each note row holds the user, contact number, division number, object type
                    // "contact", the contact number as a string object id, the note text and a
                    // timestamp.
                    lnvo_notepad_1.setitem(
                        newrow_2,
                        new PBString(
                            "notepad_usercode"),
                        l_usercode_2);
                    lnvo_notepad_1.setitemnumber(
                        newrow_2,
                        new PBString(
                            "notepad_contno"),
                        l_contactno_3);
                    lnvo_notepad_1.setitem(
                        newrow_2,
                        new PBString(
                            "notepad_divno"),
                        l_Divno_8);
                    lnvo_notepad_1.setitem(
                        newrow_2,
                        new PBString(
                            "notepad_objecttype"),
                        new PBString(
                            "contact"));
                    lnvo_notepad_1.setitem(
                        newrow_2,
                        new PBString(
                            "notepad_objectid"),
                        PBSystemFunctions.String(
                            l_contactno_3));
                    lnvo_notepad_1.setitem(
                        newrow_2,
                        new PBString(
                            "notepad_notetext"),
                        (PBString)is_notes[ll_count_2]);
                    // Today() and Now() are combined, giving the current date and time of day at
                    // the moment each note is written.
                    lnvo_notepad_1.setitemdatetime(
                        newrow_2,
                        new PBString(
                            "notepad_notedatetime"),
                        PBSystemFunctions.DateTime(
                            PBSystemFunctions.Today(),
                            PBSystemFunctions.Now()));
                    // Each note's save sets l_rc_2, and the loop stops at the first failed note so
                    // that failure decides between commit and rollback.
                    l_rc_2 = lnvo_notepad_1.save(
                        new PBBoolean(
                            true));
                }
            }
            // A negative result from the contact save, the row-count check or any note save
            // rolls back the whole transaction.
            if (l_rc_2 >= new PBInt(
                0))
            {
                if (autocommit)
                {
                    ids_data.itr_object.of_commit();
                }
                // Pending notes are cleared only after a successful save. After a failure they are
                // kept, so a later save call tries to write them again.
                is_notes.AssignFrom(new PBUnboundedStringArray());
                ii_notecount = new PBInt(0);
            }
            else
            {
                if (autocommit)
                {
                    ids_data.itr_object.of_rollback();
                }
            }
            return l_rc_2;
        }
        /// <summary>
        /// Assigns new keys to the contact, its division and its company, or sets all three to null
        /// when state is false. It returns 0 when the datastore has no current row and -1 when
        /// state is true but no contact number came back. Otherwise it returns 1.
        /// </summary>
        [PBFunction("setprimarykey", new string[] {
        "boolean"
        }, PBModifier.Protected, PBFunctionType.Function)]
        public override PBInt setprimarykey(PBBoolean state)
        {
            // TRANSLATOR c__n_intdata_contactb2c - Processing function setprimarykey()
            c__n_autoincrement l_auto_3;
            PBLong l_contno_3;
            PBLong l_comp_3;
            PBLong l_divno_3;
            PBLong l_row_4;
            l_auto_3 = null;
            l_contno_3 = PBLong.DefaultValue;
            l_comp_3 = PBLong.DefaultValue;
            l_divno_3 = PBLong.DefaultValue;
            // GetRow only checks that a current row exists. Every write below goes to row 1,
            // whatever the current row is.
            l_row_4 = ids_data.GetRow();
            if ((l_row_4) < new PBInt(
                1))
            {
                return new PBInt(
                    0);
            }
            if (state)
            {
                l_auto_3 = getappobj().getautoincrement();
                // The contact key is taken from the counter named by is_maintablename, which the
                // constructor sets to "contact". The company and division keys use counters named
                // "company" and "division". All three requests go through the datastore's
                // transaction object.
                l_contno_3 = l_auto_3.of_increment_2_1438818035<c__n_tr>(
                    ref ids_data.itr_object,
                    is_maintablename);
                l_comp_3 = l_auto_3.of_increment_2_1438818035<c__n_tr>(
                    ref ids_data.itr_object,
                    new PBString(
                        "company"));
                l_divno_3 = l_auto_3.of_increment_2_1438818035<c__n_tr>(
                    ref ids_data.itr_object,
                    new PBString(
                        "division"));
            }
            else
            {
                l_contno_3.SetNull();
                l_comp_3.SetNull();
                l_divno_3.SetNull();
            }
            // Row 1 is linked as follows: contact_contno gets the new contact key, and both
            // division_divno and contact_divno get the new division key. Both company_compno and
            // division_compno get the new company key. For example, keys 1001, 57 and 88 give
            // contact 1001 in division 88 of company 57.
            ids_data.Object[new PBString(
                "contact_contno"), new PBUInt(
                (ushort)1), new PBUnboundedLongArray(
                new PBLong[] {
                    new PBInt(
                        1)
                })] = l_contno_3;
            ids_data.Object[new PBString(
                "division_divno"), new PBUInt(
                (ushort)1), new PBUnboundedLongArray(
                new PBLong[] {
                    new PBInt(
                        1)
                })] = l_divno_3;
            ids_data.Object[new PBString(
                "company_compno"), new PBUInt(
                (ushort)1), new PBUnboundedLongArray(
                new PBLong[] {
                    new PBInt(
                        1)
                })] = l_comp_3;
            // The division's address number is copied from contact_addrno in row 1. The division
            // then shares the contact's address.
            ids_data.Object[new PBString(
                "division_addrno"), new PBUInt(
                (ushort)1), new PBUnboundedLongArray(
                new PBLong[] {
                    new PBInt(
                        1)
                })] = ids_data.Object[new PBString(
                "contact_addrno"), new PBUInt(
                (ushort)1), new PBUnboundedLongArray(
                new PBLong[] {
                    new PBInt(
                        1)
                }), PBBoolean.True];
            ids_data.Object[new PBString(
                "contact_divno"), new PBUInt(
                (ushort)1), new PBUnboundedLongArray(
                new PBLong[] {
                    new PBInt(
                        1)
                })] = l_divno_3;
            ids_data.Object[new PBString(
                "division_compno"), new PBUInt(
                (ushort)1), new PBUnboundedLongArray(
                new PBLong[] {
                    new PBInt(
                        1)
                })] = l_comp_3;
            // Only a null contact key is treated as failure. A null company or division key still
            // returns 1.
            if ((PBSystemFunctions.IsNull(l_contno_3)) && state)
            {
                return new PBInt(
                    -1);
            }
            return new PBInt(
                1);
        }
        /// <summary>
        /// The pending notes are discarded before the base new() creates the blank record, so notes
        /// queued earlier cannot attach to the new contact. The base result is returned unchanged.
        /// </summary>
        [PBFunction("new", new string[] {
        }, PBModifier.Public, PBFunctionType.Function)]
        public override PBInt @new()
        {
            // TRANSLATOR c__n_intdata_contactb2c - Processing function new()
            PBArray notes_2;
            notes_2 = new PBUnboundedStringArray();
            is_notes.AssignFrom(notes_2);
            ii_notecount = new PBInt(0);
            return base.@new();
        }
        /// <summary>
        /// Pending notes are discarded together with the datastore contents. The base cleardata
        /// result is returned unchanged.
        /// </summary>
        [PBFunction("cleardata", new string[] {
        }, PBModifier.Public, PBFunctionType.Function)]
        public override PBInt cleardata()
        {
            // TRANSLATOR c__n_intdata_contactb2c - Processing function cleardata()
            PBArray notes_2;
            notes_2 = new PBUnboundedStringArray();
            is_notes.AssignFrom(notes_2);
            ii_notecount = new PBInt(0);
            return base.cleardata();
        }
        [PBEvent("create")]
        public override void create()
        {
            // TRANSLATOR c__n_intdata_contactb2c - Processing event create()
            base.create();
        }
        [PBEvent("destroy")]
        public override void destroy()
        {
            // TRANSLATOR c__n_intdata_contactb2c - Processing event destroy()
            base.destroy();
        }
        /// <summary>
        /// The datastore's data object and main table name are set after the base constructor has
        /// run. The main table name is read by setprimarykey. The base constructor's result is
        /// stored but not returned; the event always returns 0.
        /// </summary>
        [PBEvent("constructor")]
        [PBEventToken(PBEventTokens.ac_constructor)]
        public override PBLong constructor()
        {
            // TRANSLATOR c__n_intdata_contactb2c - Processing event constructor()
            PBLong l_rtn_2;
            l_rtn_2 = PBLong.DefaultValue;
            l_rtn_2 = base.constructor();
            ids_data.DataObject = new PBString(
                "d_detail_contactb2c");
            is_maintablename = new PBString(
                "contact");
            return new PBLong(
                0);
        }
        /// <summary>
        /// Passes the datastore a fresh array filled from the retrieval arguments rather than the
        /// caller's array, then returns the datastore's result.
        /// </summary>
        public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
        {
            PBArray mod_args;
            PBInt result;
            // generate temp ref copy
            mod_args = new PBUnboundedAnyArray();
            mod_args.AssignFrom(args);
            result = this__object.of_saferetrieve_1_1875022546(mod_args);
            return result;
        }
        /// <summary>
        /// Hands the table name and fresh copies of both column lists to the multi-table service.
        /// The key list comes first and the updatable list second. The service's result is
        /// returned.
        /// </summary>
        public PBInt of_addtoupdate_3_1718855842_3_1807704799(c__pfc_n_cst_dssrv_multitable this__object, PBString as_table, PBArray as_keycolumns, PBArray as_updateable_cols)
        {
            PBArray mod_as_keycolumns;
            PBArray mod_as_updateable_cols;
            PBInt result;
            // generate temp ref copy
            mod_as_keycolumns = new PBUnboundedStringArray();
            mod_as_keycolumns.AssignFrom(as_keycolumns);
            // generate temp ref copy
            mod_as_updateable_cols = new PBUnboundedStringArray();
            mod_as_updateable_cols.AssignFrom(as_updateable_cols);
            result = this__object.of_addtoupdate_3_1718855842(as_table, mod_as_keycolumns, mod_as_updateable_cols);
            return result;
        }
        /// <summary>
        /// Converts an Any value to this type. An unbounded Any array is unpacked into a new
        /// instance, and null is returned when FromUnboundedAnyArray reports zero or less. Any
        /// other value is cast directly, so a value of another type throws InvalidCastException.
        /// </summary>
        public static explicit operator c__n_intdata_contactb2c(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray temp = (PBUnboundedAnyArray)v.Value;
                c__n_intdata_contactb2c val = new c__n_intdata_contactb2c();
                if (val.FromUnboundedAnyArray(temp) > 0)
                {
                    return val;
                }
                return null;
            }
            else
            {
                return (c__n_intdata_contactb2c)v.Value;
            }
        }
    }

