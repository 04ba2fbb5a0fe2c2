/*
 * Loads, edits and saves one contact record through the datastore bound to d_detail_contact, with
 * "contact" as its main table. The addnote overloads do not write anything: they build a note line
 * and queue it in is_notes, and they record the spoke code and any recall change in instance
 * fields. save writes the contact through the base class and then uses that queued state. It
 * inserts one spokehistory row, applies the recall change to contactrecall, adds contact_xtra and
 * phone rows for new contacts, and inserts one notepad row per queued note. Finally it commits or
 * rolls back. load, new, cleardata and a successful save empty the queue, so addnote must be
 * called after the contact row is present.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;

/// <summary>
/// Row 1 of ids_data is treated as the single contact throughout, and save fails unless exactly one
/// row is present.
/// </summary>
[PBGroup(PBGroupType.Object, @"n_intdata_contact", "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_contact: c__n_internaldataobj_detail {
	/// <summary>
	/// Reloads the contact with the given id and returns the result of the safe retrieve wrapper
	/// below.
	/// </summary>
	[PBFunction("load", new string[]{"long"}, PBModifier.Public, PBFunctionType.Event)]
	public virtual PBLong load(PBLong contactid) {
		is_notes.AssignFrom(((PBArray)new PBUnboundedStringArray())); ii_notecount.AssignFrom(((PBInt)0));
		ib_clearrecall.AssignFrom(((PBBoolean)false)); is_recalluser.AssignFrom(((PBString)""));
		// Queued notes and recall changes belong to the previous contact and are dropped before the
		// retrieve. The id is passed as a one-element string argument.
		return (PBLong)of_saferetrieve_1_1875022546_1583897533(this.ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds(new[]{1, 1}, false), new PBString[1]{PBSystemFunctions.String(contactid.ToAny())}).ToUnbounded(typeof(PBAny)));
	}

	/// <summary>
	/// Passes an empty spoke code, so the chain through the two-argument overload replaces it with
	/// the division's default spoke code and keeps the row's current recall values.
	/// </summary>
	[PBFunction("addnote", new string[]{"string"}, PBModifier.Public, PBFunctionType.Event)]
	public virtual PBInt addnote(PBString note) {
		return addnote(note, "");
	}

	[PBFunction("getnotepad", new string[]{}, PBModifier.Public, PBFunctionType.Event)]
	public virtual PBString getnotepad() {
		return "ONLY IMPLEMENTED IN VERSIONLESS WRAPPER";
	}

	/// <summary>
	/// Returns a negative value on failure, after rolling back and raising "Save contact failed".
	/// Otherwise it returns the base save result, or the result of the last notepad save when notes
	/// were queued.
	/// </summary>
	[PBFunction("save", new string[]{"boolean"}, PBModifier.Public, PBFunctionType.Event)]
	public override PBInt save(PBBoolean autocommit) {
		PBInt li_rc = PBInt.DefaultValue;
		PBDateTime ldt_today = PBDateTime.DefaultValue;
		PBString ls_userid = PBString.DefaultValue;
		PBString ls_contno = PBString.DefaultValue;
		PBString ls_divno = PBString.DefaultValue;
		PBLong ll_contno = PBLong.DefaultValue;
		PBDWItemStatusValue l_itemstatus = new PBDWItemStatusValue();
		PBLong ll_spokehistoryid = PBLong.DefaultValue;
		PBString ls_primephone = PBString.DefaultValue;
		c__n_intdata_addphone ln_addphone = null;
		PBString ls_assocuser = PBString.DefaultValue;
		PBInt li_cnt = PBInt.DefaultValue;
		PBInt li_add = PBInt.DefaultValue;
		c__n_intdata_notepad ln_notepad = null;
		PBString msgtext = PBString.DefaultValue;
		autocommit.AssignFrom(((PBBoolean)true));
		// The status is read before the base save so the later check sees the state row 1 had
		// before it was written. Only NewModified, a newly inserted contact, leads to the
		// contact_xtra and phone inserts.
		l_itemstatus.AssignFrom(this.ids_data.GetItemStatus((PBLong)(PBInt)1, (PBInt)0, new PBDWBufferValue(PBDWBuffer.Primary)));
		// Passing false keeps the base save from committing on its own, so the commit or rollback
		// at the end covers every write made here.
		li_rc.AssignFrom(base.save((PBBoolean)false));
		// A row count other than one forces failure even if the base save succeeded. For example,
		// zero rows after cleardata gives li_rc = -1 and nothing further is written.
		if ((PBBoolean)((PBLong)this.rowcount() != (PBLong)(PBInt)1)) {
			li_rc.AssignFrom(((PBInt)(-1)));
		}
		if ((PBBoolean)((PBLong)li_rc >= (PBLong)(PBInt)0)) {
			ll_contno.AssignFrom(PBSystemFunctions.Long(this.getitem((PBLong)(PBInt)1, "contact_contno").ToAny()));
			// A spokehistory row is written only when at least one note is queued. With no notes,
			// ll_spokehistoryid stays at its default, and the note loop below never runs.
			if ((PBBoolean)(PBSystemFunctions.UpperBound(is_notes.ToAny()) > (PBLong)(PBInt)0)) {
				ldt_today.AssignFrom(PBSystemFunctions.DateTime(PBSystemFunctions.Today(), PBSystemFunctions.Now()));
				ls_userid.AssignFrom(this.getappobj().getuserid());
				ls_contno.AssignFrom(this.getitem((PBLong)(PBInt)1, "contact_contno"));
				ls_divno.AssignFrom(this.getitem((PBLong)(PBInt)1, "contact_divno"));
				// Each statement in these do-while blocks is re-run until f_validateconnection
				// returns true for the datastore's transaction.
				do {
					Sybase.PowerBuilder.IPBValue[] inparms0 = new Sybase.PowerBuilder.IPBValue[1] {
						ll_spokehistoryid
					};
					Sybase.PowerBuilder.PBDataType[] outparmtypes0 = new Sybase.PowerBuilder.PBDataType[1] {
						Sybase.PowerBuilder.PBDataType.Long
					};
					// Despite its name, inparms0 receives the selected value, which is copied back
					// into ll_spokehistoryid on the next line.
					Sybase.PowerBuilder.DB.PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]{"select dba.getnextprimary ('spokehistory.spokehistoryid') from sys.dummy "}, (IPBValue[])null), new DBOutputVarInfo[1] {
						new DBOutputVarInfo(false)
					}), null, inparms0, outparmtypes0, (PBTransaction)this.ids_data.itr_object);
					ll_spokehistoryid.AssignFrom((PBLong)inparms0[0]);
				}
				while ((PBBoolean)!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
				do {
					// Start and finish both use the same timestamp. The spoke code is is_spoke, so
					// only the code from the most recent addnote call is recorded.
					Sybase.PowerBuilder.DB.PBSQL.Insert(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string[]{"insert into dba.spokehistory (spokehistoryid,spokestart,spokefinish,spokeuser,spokecode,contno)   values (", ",", ",", ",", ",", ",", ")   "},
													new IPBValue[]{ll_spokehistoryid, ldt_today, ldt_today, ls_userid, is_spoke, ls_contno}), new IPBValue[] {ll_spokehistoryid, ldt_today, ldt_today, ls_userid, is_spoke, ls_contno}, (PBTransaction)this.ids_data.itr_object);
				}
				while ((PBBoolean)!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
				// SQLCode reflects only the last statement run, which is this insert; the key
				// select above is not checked.
				if ((PBBoolean)(this.ids_data.itr_object.SQLCode != (PBLong)(PBInt)0)) {
					li_rc.AssignFrom(((PBInt)(-1)));
				}
				if ((PBBoolean)((PBLong)li_rc >= (PBLong)(PBInt)0)) {
					// A queued clear takes priority over a queued set. An empty is_recalluser
					// means no recall change was queued, and then neither statement runs.
					if ((PBBoolean)ib_clearrecall) {
						do {
							Sybase.PowerBuilder.DB.PBSQL.Delete(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string[]{@"delete from dba.contactrecall where contno = ", @"    "}, new IPBValue[]{ls_contno}), new IPBValue[] {ls_contno}, (PBTransaction)this.ids_data.itr_object);
						}
						while ((PBBoolean)!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
					}
					else if ((PBBoolean)(is_recalluser != (PBString)"")) {
						do {
							// The ON EXISTING UPDATE clause overwrites the contact's existing
							// contactrecall row instead of failing on a duplicate key.
							Sybase.PowerBuilder.DB.PBSQL.Insert(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string[]{"insert into dba.contactrecall (contno,recalldate,recalluser,recalltime)on existing update    values (", ",", ",", ",", ")   "},
													new IPBValue[]{ls_contno, id_recalldate, is_recalluser, it_recalltime}), new IPBValue[] {ls_contno, id_recalldate, is_recalluser, it_recalltime}, (PBTransaction)this.ids_data.itr_object);
						}
						while ((PBBoolean)!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
					}
					// When neither recall statement ran, SQLCode still holds the result of the
					// spokehistory insert, which already passed this check.
					if ((PBBoolean)(this.ids_data.itr_object.SQLCode != (PBLong)(PBInt)0)) {
						li_rc.AssignFrom(((PBInt)(-1)));
					}
				}
			}
		}
		// Runs only for a contact that was new before this save.
		if ((PBBoolean)((PBLong)li_rc >= (PBLong)(PBInt)0) && (PBBoolean)(l_itemstatus == new PBDWItemStatusValue(PBDWItemStatus.NewModified))) {
			// ON EXISTING SKIP leaves an existing contact_xtra row untouched.
			Sybase.PowerBuilder.DB.PBSQL.Insert(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string[]{@"insert INTO dba.contact_xtra (contno)ON EXISTING SKIP VALUES (", ")"}, new IPBValue[]{ll_contno}), new IPBValue[] {ll_contno}, (PBTransaction)this.ids_data.itr_object);
			// One addphone object writes two rows, primary phone then primary fax, with new() and
			// save(true) for each.
			ln_addphone = (c__n_intdata_addphone)this.CreateInstance(typeof(c__n_intdata_addphone));
			ln_addphone.setapplication(this.getappobj());
			ln_addphone.@new();
			ln_addphone.setitem((PBLong)(PBInt)1, "addphone_contno", PBSystemFunctions.String(ll_contno.ToAny()));
			ln_addphone.setitem((PBLong)(PBInt)1, "addphone_typecd", "PRIMEPHONE");
			ln_addphone.setitem((PBLong)(PBInt)1, "addphone_description", "Primary Phone");
			ls_primephone.AssignFrom(this.getitem((PBLong)(PBInt)1, "contact_primephone"));
			// A null or empty number still produces a row, with status flag "D" and no phone value
			// set.
			if ((PBBoolean)(PBSystemFunctions.IsNull(ls_primephone.ToAny()) | (PBLong)PBSystemFunctions.Len(ls_primephone) == (PBLong)(PBInt)0)) {
				ln_addphone.setitem((PBLong)(PBInt)1, "addphone_statusflag", "D");
			}
			else {
				ln_addphone.setitem((PBLong)(PBInt)1, "addphone_phone", ls_primephone);
			}
			ln_addphone.save((PBBoolean)true);
			ln_addphone.@new();
			ln_addphone.setitem((PBLong)(PBInt)1, "addphone_contno", PBSystemFunctions.String(ll_contno.ToAny()));
			ln_addphone.setitem((PBLong)(PBInt)1, "addphone_typecd", "PRIMEFAX");
			ln_addphone.setitem((PBLong)(PBInt)1, "addphone_description", "Primary Fax");
			ls_primephone.AssignFrom(this.getitem((PBLong)(PBInt)1, "contact_primefax"));
			if ((PBBoolean)(PBSystemFunctions.IsNull(ls_primephone.ToAny()) | (PBLong)PBSystemFunctions.Len(ls_primephone) == (PBLong)(PBInt)0)) {
				ln_addphone.setitem((PBLong)(PBInt)1, "addphone_statusflag", "D");
			}
			else {
				ln_addphone.setitem((PBLong)(PBInt)1, "addphone_phone", ls_primephone);
			}
			ln_addphone.save((PBBoolean)true);
		}
		// The current user id becomes the usercode on each notepad row.
		ls_assocuser.AssignFrom(this.getappobj().getuserid());
		if ((PBBoolean)((PBLong)li_rc >= (PBLong)(PBInt)0)) {
			li_add.AssignFrom(((PBInt)1));
			// The loop stops at the first notepad save that returns a negative value. For example,
			// with three notes and a failure on the second, the third is not attempted and the
			// failure branch below runs.
			for (;(PBBoolean)(li_add <= (PBInt)PBSystemFunctions.UpperBound(is_notes.ToAny())) && (PBBoolean)((PBLong)li_rc >= (PBLong)(PBInt)0);li_add = (PBInt)(li_add.AsNumber() + 1)) {
				ln_notepad = (c__n_intdata_notepad)this.CreateInstance(typeof(c__n_intdata_notepad));
				ln_notepad.setapplication(this.getappobj());
				li_cnt.AssignFrom(ln_notepad.@new());
				ln_notepad.setitem((PBLong)li_cnt, "notepad_usercode", ls_assocuser);
				ln_notepad.setitem((PBLong)li_cnt, "notepad_contno", ls_contno);
				ln_notepad.setitem((PBLong)li_cnt, "notepad_divno", ls_divno);
				ln_notepad.setitem((PBLong)li_cnt, "notepad_objecttype", "contact");
				ln_notepad.setitem((PBLong)li_cnt, "notepad_objectid", ls_contno);
				ln_notepad.setitem((PBLong)li_cnt, "notepad_notetext", (PBString)is_notes[(PBLong)li_add]);
				// Every note from this save points to the single spokehistory row inserted above.
				ln_notepad.setitemnumber((PBLong)li_cnt, "notepad_spokehistoryid", (PBDouble)ll_spokehistoryid);
				// Each note gets the time of its own insert, not the spokehistory timestamp.
				ln_notepad.setitemdatetime((PBLong)li_cnt, "notepad_notedatetime", PBSystemFunctions.DateTime(PBSystemFunctions.Today(), PBSystemFunctions.Now()));
				li_rc.AssignFrom(ln_notepad.save((PBBoolean)true));
			}
		}
		// The queue is emptied only on success, so after a failure the queued notes remain for
		// another save.
		if ((PBBoolean)((PBLong)li_rc >= (PBLong)(PBInt)0)) {
			if ((PBBoolean)autocommit) {
				this.ids_data.itr_object.of_commit();
			}
			is_notes.AssignFrom(((PBArray)new PBUnboundedStringArray())); ii_notecount.AssignFrom(((PBInt)0));
		}
		else {
			// The error text is read before the rollback call so the message shows the failing
			// statement's text.
			msgtext.AssignFrom(this.ids_data.itr_object.SQLErrText);
			if ((PBBoolean)autocommit) {
				this.ids_data.itr_object.of_rollback();
			}
			this.getappobj().geterror().throwerror("Save contact failed", "Save contact failed\r\n" + msgtext);
		}
		return li_rc;
	}

	/// <summary>
	/// Returns 0 when the datastore has no current row. It returns -1 when a key was requested but
	/// the increment gave null, and 1 otherwise. Passing false writes a null contact_contno.
	/// </summary>
	[PBFunction("setprimarykey", new string[]{"boolean"}, PBModifier.Protected, PBFunctionType.Event)]
	public override PBInt setprimarykey(PBBoolean state) {
		c__n_autoincrement ln_autoindex = null;
		PBLong contcode = PBLong.DefaultValue;
		PBLong ll_rows = PBLong.DefaultValue;
		ll_rows.AssignFrom(this.ids_data.GetRow());
		if ((PBBoolean)(ll_rows < (PBLong)(PBInt)1)) {
			return (PBInt)0;
		}
		if ((PBBoolean)state) {
			ln_autoindex = this.getappobj().getautoincrement();
			// The key is drawn for is_maintablename, which the constructor sets to "contact".
			contcode.AssignFrom(ln_autoindex.of_increment_2_1438818035<c__n_tr>(ref this.ids_data.itr_object, is_maintablename));
		}
		else {
			contcode.SetNull();
		}
		((PBExtObject)this.ids_data.Object)[(PBString)"contact_contno", new PBUInt((ushort)1), (PBArray)new PBUnboundedLongArray(new PBLong[1] {
					 (PBLong)(PBInt)1
				})] = (PBAny)contcode;
		// For example, state true with a null key returns -1 even though the null was already
		// written to the column.
		if ((PBBoolean)(PBSystemFunctions.IsNull(contcode.ToAny()) & state)) {
			return (PBInt)(-1);
		}
		return (PBInt)1;
	}

	/// <summary>
	/// Drops queued notes along with the data so they cannot be saved against another contact.
	/// </summary>
	[PBFunction("cleardata", new string[]{}, PBModifier.Public, PBFunctionType.Event)]
	public override PBInt cleardata() {
		is_notes.AssignFrom(((PBArray)new PBUnboundedStringArray())); ii_notecount.AssignFrom(((PBInt)0));
		return base.cleardata();
	}

	[PBFunction("new", new string[]{}, PBModifier.Public, PBFunctionType.Event)]
	public override PBInt @new() {
		is_notes.AssignFrom(((PBArray)new PBUnboundedStringArray())); ii_notecount.AssignFrom(((PBInt)0));
		return base.@new();
	}

	/// <summary>
	/// Checks the spoke code and decides whether the recall is being cleared, set or left alone. It
	/// then builds a note line and appends it to the queue, always returning 1.
	/// </summary>
	[PBFunction("addnote", new string[]{"string", "string", "string", "date", "time"}, PBModifier.Public, PBFunctionType.Event)]
	public virtual PBInt addnote(PBString note, PBString spokecode, PBString recalluser, PBDate recalldate, PBTime recalltime) {
		PBString ls_notepadadd = PBString.DefaultValue;
		PBString ls_spokedesc = PBString.DefaultValue;
		PBString ls_spokereason = PBString.DefaultValue;
		PBString ls_opco = PBString.DefaultValue;
		PBString ls_contno = PBString.DefaultValue;
		PBString ls_recallclear = PBString.DefaultValue;
		PBInt li_cnt = PBInt.DefaultValue;
		PBBoolean lb_clearrecall = PBBoolean.DefaultValue;
		PBLong ll_contno = PBLong.DefaultValue;
		PBString ls_userid = PBString.DefaultValue;
		PBDateTime ldt_recalldate = PBDateTime.DefaultValue;
		PBDateTime ldt_recalltime = PBDateTime.DefaultValue;
		PBString ls_recalldate = PBString.DefaultValue;
		PBString ls_recalltime = PBString.DefaultValue;
		PBString ls_recallnote = PBString.DefaultValue;
		if ((PBBoolean)PBSystemFunctions.IsNull(note.ToAny())) {
			note.AssignFrom(((PBString)""));
		}
		lb_clearrecall.AssignFrom(((PBBoolean)false));
		// A null, blank or whitespace-only spoke code goes straight to the default lookup.
		if ((PBBoolean)(PBSystemFunctions.IsNull(spokecode.ToAny()) | PBSystemFunctions.Trim(spokecode, (PBBoolean)true) == (PBString)"")) {
			lb_clearrecall.AssignFrom(((PBBoolean)true));
		}
		else {
			do {
				Sybase.PowerBuilder.IPBValue[] outparms0 = new Sybase.PowerBuilder.IPBValue[1] {
					li_cnt
				};
				Sybase.PowerBuilder.DB.PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]{@"select count (dba.spoke.spokecd) from dba.spoke where dba.spoke.spokecd = ", @" "},
													new IPBValue[]{spokecode}), new DBOutputVarInfo[1] {
						new DBOutputVarInfo(false)
					}), new IPBValue[] {spokecode}, outparms0, new PBDataType[1] {
						PBDataType.Int
					}, (PBTransaction)this.ids_data.itr_object);
				li_cnt.AssignFrom((PBInt)outparms0[0]);
			}
			while ((PBBoolean)!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
			// A count of zero means the code is not in dba.spoke, so the default code is used
			// instead.
			if ((PBBoolean)((PBLong)li_cnt < (PBLong)(PBInt)1)) {
				lb_clearrecall.AssignFrom(((PBBoolean)true));
			}
		}
		// This local flag only selects the default spoke code and is separate from ib_clearrecall.
		if ((PBBoolean)lb_clearrecall) {
			ls_contno.AssignFrom(this.getitem((PBLong)(PBInt)1, "contact_contno"));
			ll_contno.AssignFrom(PBSystemFunctions.Long(ls_contno.ToAny()));
			do {
				Sybase.PowerBuilder.IPBValue[] outparms1 = new Sybase.PowerBuilder.IPBValue[1] {
					ls_opco
				};
				Sybase.PowerBuilder.DB.PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]{@"select division.opcompany  from dba.division,dba.contact where division.divno = contact.divno and contact.contno = ", @" "},
													new IPBValue[]{ll_contno}), new DBOutputVarInfo[1] {
						new DBOutputVarInfo(false)
					}), new IPBValue[] {ll_contno}, outparms1, new PBDataType[1] {
						PBDataType.String
					}, (PBTransaction)this.ids_data.itr_object);
				ls_opco.AssignFrom((PBString)outparms1[0]);
			}
			while ((PBBoolean)!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
			// The default code comes from the "default note spoke code" system option for the
			// operating company of the contact's division.
			spokecode.AssignFrom(this.getappobj().getsystemoption((PBString)"default note spoke code", ls_opco));
		}
		// Each call overwrites is_spoke, so save records the spoke code of the last addnote call.
		is_spoke.AssignFrom(spokecode);
		// The recall user currently on the row. A null value is treated as empty so the
		// comparisons below work.
		ls_recallclear.AssignFrom(this.getitem((PBLong)(PBInt)1, "contactrecall_recalluser"));
		if ((PBBoolean)PBSystemFunctions.IsNull(ls_recallclear.ToAny())) {
			ls_recallclear.AssignFrom(((PBString)""));
		}
		// The recall is cleared when the caller passes no recall user but one is currently set.
		// For example, a row with recall user "AB" and an empty argument queues a clear and
		// prefixes the note with "Recall cleared".
		if ((PBBoolean)((PBSystemFunctions.IsNull(recalluser.ToAny()) | recalluser == (PBString)"") & ls_recallclear != (PBString)"")) {
			ib_clearrecall.AssignFrom(((PBBoolean)true));
			ls_recallnote.AssignFrom((PBString)"Recall cleared" + (PBString)PBSystemFunctions.Char(((PBInt)13).ToAny()) + (PBString)PBSystemFunctions.Char(((PBInt)10).ToAny()));
		}
		else {
			ldt_recalldate.AssignFrom(this.getitemdatetime((PBLong)(PBInt)1, "contactrecall_recalldate"));
			// Dates are compared as formatted text and times only to the minute. A stored 10:15:30
			// and a passed 10:15:00 both format as "10:15" and count as unchanged.
			ls_recalldate.AssignFrom(PBSystemFunctions.String(ldt_recalldate.ToAny(), (PBString)"dd-mm-yy;dd-mm-yy"));
			ldt_recalltime.AssignFrom(this.getitemdatetime((PBLong)(PBInt)1, "contactrecall_recalltime"));
			ls_recalltime.AssignFrom(PBSystemFunctions.String(ldt_recalltime.ToAny(), (PBString)"hh:mm;hh:mm"));
			// A set is queued only when the user, date or time differs from the row. Otherwise no
			// change is queued and ls_recallnote stays empty.
			if ((PBBoolean)(ls_recallclear != recalluser | ls_recalldate != PBSystemFunctions.String(recalldate.ToAny(), (PBString)"dd-mm-yy;dd-mm-yy") | ls_recalltime != PBSystemFunctions.String(recalltime.ToAny(), (PBString)"hh:mm;hh:mm"))) {
				// A set replaces any clear queued by an earlier addnote call before the save.
				ib_clearrecall.AssignFrom(((PBBoolean)false));
				is_recalluser.AssignFrom(recalluser);
				id_recalldate.AssignFrom(recalldate);
				it_recalltime.AssignFrom(recalltime);
				ls_userid.AssignFrom(this.getappobj().getuserid());
				ls_recallnote.AssignFrom((PBString)"Recall set for " + recalluser + (PBString)" (" + PBSystemFunctions.String(recalldate.ToAny(), (PBString)"dd mmm yy") + (PBString)") by " + ls_userid + (PBString)PBSystemFunctions.Char(((PBInt)13).ToAny()) + (PBString)PBSystemFunctions.Char(((PBInt)10).ToAny()));
			}
		}
		// The contact's full name starts the note line.
		ls_spokereason.AssignFrom(this.getitem((PBLong)(PBInt)1, "full_name"));
		do {
			Sybase.PowerBuilder.IPBValue[] outparms2 = new Sybase.PowerBuilder.IPBValue[1] {
				ls_spokedesc
			};
			Sybase.PowerBuilder.DB.PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]{@"select dba.spoke.spokedesc  from dba.spoke where dba.spoke.spokecd = ", @" "}, new IPBValue[]{spokecode}), new DBOutputVarInfo[1] {
					new DBOutputVarInfo(false)
				}), new IPBValue[] {spokecode}, outparms2, new PBDataType[1] {
					PBDataType.String
				}, (PBTransaction)this.ids_data.itr_object);
			ls_spokedesc.AssignFrom((PBString)outparms2[0]);
		}
		while ((PBBoolean)!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
		// The note line is the full name, " - ", the spoke description, " - ", any recall text,
		// the note text and a closing CR LF. A null note was already replaced with an empty string
		// above.
		ls_notepadadd.AssignFrom(ls_spokereason + (PBString)" - " + ls_spokedesc + (PBString)" - " + ls_recallnote + note + (PBString)PBSystemFunctions.Char(((PBInt)13).ToAny()) + (PBString)PBSystemFunctions.Char(((PBInt)10).ToAny()));
		ii_notecount.AssignFrom(ii_notecount.AsNumber() + 1);
		// Extending to the new count and writing at that index keeps ii_notecount equal to the
		// array length.
		is_notes[is_notes.Extend((int)ii_notecount.AsNumber())] = ls_notepadadd;
		return (PBInt)1;
	}

	/// <summary>
	/// Fills in the row's current recall user, date and time, so the five-argument overload
	/// normally finds no recall change to queue.
	/// </summary>
	[PBFunction("addnote", new string[]{"string", "string"}, PBModifier.Public, PBFunctionType.Event)]
	public virtual PBInt addnote(PBString note, PBString spokecode) {
		return addnote(note, spokecode, this.getitem((PBLong)(PBInt)1, "contactrecall_recalluser"), PBSystemFunctions.Date(this.getitem((PBLong)(PBInt)1, "contactrecall_recalldate")), PBSystemFunctions.Time(this.getitem((PBLong)(PBInt)1, "contactrecall_recalltime")));
	}

	[PBEvent("create")]
	public override void create() {
		base.create();
	}

	[PBEvent("destroy")]
	public override void destroy() {
		base.destroy();
	}

	[PBEvent("constructor")]
	[PBEventToken(PBEventTokens.PBX_UNIVERSAL_EVENT_CONSTRUCTOR)]
	public override PBLong constructor() {
		base.constructor();
		// The main table name set here is the one setprimarykey uses to draw new contact numbers.
		this.ids_data.DataObject = "d_detail_contact";
		is_maintablename.AssignFrom(((PBString)"contact"));
		return (PBLong)0;
	}

	/// <summary>
	/// Copies the arguments into an unbounded Any array and returns the result of the datastore's
	/// safe retrieve.
	/// </summary>
	public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args) {
		PBArray _args = new PBUnboundedAnyArray();
		_args.AssignFrom(args);
		PBInt li_rc = this__object.of_saferetrieve_1_1875022546(_args);
		return li_rc;
	}

	/// <summary>
	/// Queued note lines waiting for the next successful save.
	/// </summary>
	[PBArray(typeof(PBString))]
	[PBVariable(VariableTypeKind.Instance, "is_notes", null, "n_intdata_contact", null, null, PBModifier.Protected, "")]
	protected PBArray is_notes = new PBUnboundedStringArray();

	/// <summary>
	/// Number of queued notes, kept equal to the upper bound of is_notes by addnote.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "ii_notecount", null, "n_intdata_contact", 0, typeof(PBInt), PBModifier.Protected, "= 0")]
	protected PBInt ii_notecount = (PBInt)0;

	/// <summary>
	/// Spoke code from the last addnote call, used for the spokehistory row in save.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "is_spoke", null, "n_intdata_contact", null, null, PBModifier.Protected, "")]
	protected PBString is_spoke = PBString.DefaultValue;

	/// <summary>
	/// Set by addnote when the recall is to be deleted, and cleared when a later call sets a new
	/// recall.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "ib_clearrecall", null, "n_intdata_contact", null, null, PBModifier.Protected, "")]
	protected PBBoolean ib_clearrecall = PBBoolean.DefaultValue;

	/// <summary>
	/// Recall user to write on save. It is reset to empty by load, and a non-empty value queues the
	/// contactrecall upsert.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "is_recalluser", null, "n_intdata_contact", null, null, PBModifier.Protected, "")]
	protected PBString is_recalluser = PBString.DefaultValue;

	/// <summary>
	/// Recall date to write with is_recalluser.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "id_recalldate", null, "n_intdata_contact", null, null, PBModifier.Protected, "")]
	protected PBDate id_recalldate = PBDate.DefaultValue;

	/// <summary>
	/// Recall time to write with is_recalluser.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "it_recalltime", null, "n_intdata_contact", null, null, PBModifier.Protected, "")]
	protected PBTime it_recalltime = PBTime.DefaultValue;

	public c__n_intdata_contact() {
		this._init();
	}

	/// <summary>
	/// An Any holding an unbounded Any array is unpacked into a new instance, returning null when
	/// FromUnboundedAnyArray returns zero or less. Any other value is cast directly, and the cast
	/// throws if the value is of another type.
	/// </summary>
	public static explicit operator c__n_intdata_contact(PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray val = (PBUnboundedAnyArray)v.Value;
			c__n_intdata_contact result = new c__n_intdata_contact();
			if (result.FromUnboundedAnyArray(val) > 0) {
				return result;
			}
			return null;
		}
		return (c__n_intdata_contact)v.Value;
	}
}
