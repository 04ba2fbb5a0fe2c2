/*
 * Keeps one problem record in the ids_data datastore, along with a queue of note texts, a pending
 * recall change and a status log, and writes them all to the database in one save. addnote builds
 * each note text and stores the spoke code and recall choice in instance fields. setproblemstatus
 * adds rows to in_statuslog. save then writes the problem row, a spokehistory row, recall changes,
 * status rows, a problem_xtra row for new problems and one notepad row per queued note, and
 * commits or rolls back at the end. load, new and cleardata empty the note queue, and the
 * constructor must run before setapplication and save because it creates the status log and
 * selects the data object.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.WinWebDataWindowCommon;

/// <summary>
/// Problem-detail data object built on the detail base class; everything it reads or writes goes
/// through row 1 of ids_data and the transaction object ids_data.itr_object.
/// </summary>
[PBGroup("n_intdata_problem", Sybase.PowerBuilder.PBGroupType.Ojbect, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_problem : c__n_internaldataobj_detail
{
	/// <summary>
	/// Holds the pending status-change rows made by setproblemstatus; it is created in the
	/// constructor, given the application in setapplication and saved inside save's unit of work.
	/// </summary>
	[PBVariableAttribute(VariableTypeKind.Instance, "in_statuslog", null, "n_intdata_problem", null, null, PBModifier.Public, "")]
	protected c__n_intdata_pactnlog in_statuslog;

	///<summary>
	///<para> ReturnType: PBInt</para>
	///</summary>
	[PBFunctionAttribute("setprimarykey", new string[]
	{
		"boolean"
	}, PBModifier.Public, PBFunctionType.NonVirtual)]
	public override PBInt setprimarykey(PBBoolean state)
	{
		// Always writes the key into row 1 of problem_probno, whatever the current row is; the
		// current row only guards against an empty datastore.
		c__n_autoincrement autoincrement = null;
		PBLong newkey = PBLong.DefaultValue;
		PBLong currentrow = PBLong.DefaultValue;
		currentrow = ids_data.GetRow();
		// GetRow is below 1 when no row exists, so the method returns 0 and writes nothing.
		if (((PBLong)currentrow) < ((PBLong)((PBInt)1)))
		{
			return (PBInt)0;
		}
		if (state)
		{
			autoincrement = getappobj().getautoincrement();
			// Asks the application's autoincrement object for the next key of is_maintablename,
			// which the constructor sets to "problem".
			newkey = autoincrement.of_increment_2_1438818035<c__n_tr>(ref ids_data.itr_object, is_maintablename);
		}
		else
		{
			// With state false the key column is cleared to null.
			newkey.SetNull();
		}
		((PBExtObject)ids_data.Object)[new PBString("problem_probno"), new PBUInt((ushort)1), new PBUnboundedLongArray(new PBLong[]
		{
			(PBLong)((PBInt)1)
		})] = (PBAny)newkey;
		// The key is written even when null, so a true state with a null result returns -1 and
		// still leaves row 1 holding null.
		if (PBSystemFunctions.IsNull((PBAny)newkey) & state)
		{
			return new PBInt(-1);
		}
		return (PBInt)1;
	}

	///<summary>
	///<para> ReturnType: PBLong</para>
	///</summary>
	[PBFunctionAttribute("load", new string[]
	{
		"long"
	}, PBModifier.None, PBFunctionType.NonVirtual)]
	public virtual PBLong load(PBLong problemid)
	{
		// Loading another problem discards queued notes and any pending recall change so that they
		// cannot be saved against the new record.
		is_notes.AssignFrom(new PBUnboundedStringArray());
		ii_notecount = (PBInt)0;
		ib_clearrecall = (PBBoolean)0;
		is_recalluser = new PBString("");
		// The id becomes a one-element string argument list, so problemid 42 is retrieved with the
		// argument "42".
		return (PBLong)of_saferetrieve_1_1875022546_1583897533(ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds(new int[]
		{
			1,
			1
		}, false), new PBString[]
		{
			PBSystemFunctions.String((PBAny)problemid)
		}).ToUnbounded(typeof(PBAny)));
	}

	///<summary>
	///<para> ReturnType: PBInt</para>
	///</summary>
	[PBFunctionAttribute("addnote", new string[]
	{
		"string"
	}, PBModifier.None, PBFunctionType.NonVirtual)]
	public virtual PBInt addnote(PBString note)
	{
		// An empty spoke code makes the five-argument overload fall back to the default spoke for
		// the contact's operating company.
		return this.addnote(note, new PBString(""));
	}

	///<summary>
	///<para> ReturnType: PBString</para>
	///</summary>
	[PBFunctionAttribute("getnotepad", new string[]
	{
	}, PBModifier.None, PBFunctionType.NonVirtual)]
	public virtual PBString getnotepad()
	{
		// Returns a fixed text and reads no data.
		return new PBString("ONLY IMPLEMENTED IN VERSIONLESS WRAPPER");
	}

	///<summary>
	///<para> ReturnType: PBInt</para>
	///</summary>
	[PBFunctionAttribute("save", new string[]
	{
		"boolean"
	}, PBModifier.None, PBFunctionType.NonVirtual)]
	public override PBInt save(PBBoolean autocommit)
	{
		// Steps run in a fixed order on one transaction, and each later step is gated on result
		// still being non-negative, so the first failure skips all remaining writes and leads to
		// the rollback at the end.
		PBInt result = PBInt.DefaultValue;
		PBLong problemnumber = PBLong.DefaultValue;
		PBDWItemStatusValue itemstatus = default(PBDWItemStatusValue);
		PBDateTime spoketime = PBDateTime.DefaultValue;
		PBString userid = PBString.DefaultValue;
		PBString probno = PBString.DefaultValue;
		PBString divno = PBString.DefaultValue;
		PBString contno = PBString.DefaultValue;
		PBLong spokehistoryid = PBLong.DefaultValue;
		PBString noteuser = PBString.DefaultValue;
		PBInt noteindex = PBInt.DefaultValue;
		PBInt noterow = PBInt.DefaultValue;
		c__n_intdata_notepad notepad = null;
		PBString errortext = PBString.DefaultValue;
		// The caller's flag is replaced with true, so the commit or rollback below runs on every
		// call.
		autocommit = (PBBoolean)1;
		// Row 1's status is read before base.save because saving changes it; NewModified here
		// later marks a brand-new problem.
		itemstatus = ids_data.GetItemStatus((PBLong)((PBInt)1), (PBInt)0, new PBDWBufferValue(PBDWBuffer.Primary));
		result = base.save((PBBoolean)false);
		// The save counts as failed unless exactly one problem row exists after the base save.
		if (rowcount() != (PBLong)((PBInt)1))
		{
			result = new PBInt(-1);
		}
		if (((PBLong)result) >= ((PBLong)((PBInt)0)))
		{
			problemnumber = PBSystemFunctions.Long((PBAny)getitem((PBLong)((PBInt)1), "problem_probno"));
			// The spokehistory and recall work runs only when addnote has queued at least one
			// note.
			if (PBSystemFunctions.UpperBound((PBAny)is_notes) > (PBLong)((PBInt)0) && ((PBLong)result) >= ((PBLong)((PBInt)0)))
			{
				spoketime = PBSystemFunctions.DateTime(PBSystemFunctions.Today(), PBSystemFunctions.Now());
				userid = getappobj().getuserid();
				contno = getitem((PBLong)((PBInt)1), "problem_contno");
				probno = getitem((PBLong)((PBInt)1), "problem_probno");
				divno = getitem((PBLong)((PBInt)1), "contact_divno");
				// If no addnote call has set is_spoke, the system option is read without an
				// operating company, unlike the company-specific lookup in addnote.
				if (PBSystemFunctions.IsNull((PBAny)is_spoke) | (PBSystemFunctions.Trim(is_spoke) == new PBString("")))
				{
					is_spoke = getappobj().getsystemoption("default note spoke code");
				}
				// The next spokehistory id is fetched again for as long as f_validateconnection
				// reports the connection is not usable, so a dropped connection repeats the
				// select.
				do
				{
					IPBValue[] spokehistoryidout = new IPBValue[]
					{
						(IPBValue)spokehistoryid
					};
					PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]
					{
						"select dba.getnextprimary ('spokehistory.spokehistoryid') from sys.dummy "
					}, null), new DBOutputVarInfo[]
					{
						new DBOutputVarInfo(includeNullInfo: false)
					}), null, spokehistoryidout, new PBDataType[]
					{
						PBDataType.Long
					}, ids_data.itr_object);
					spokehistoryid = (PBLong)spokehistoryidout[0];
				}
				while (!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
				// One spokehistory row with equal start and finish times groups all notes in this
				// save; its id is copied onto each notepad row below.
				do
				{
					PBSQL.Insert(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string[]
					{
						"insert into dba.spokehistory (spokehistoryid,spokestart,spokefinish,spokeuser,spokecode,contno,probno)   values (",
						",",
						",",
						",",
						",",
						",",
						",",
						")   "
					}, new IPBValue[]
					{
						(IPBValue)spokehistoryid,
						(IPBValue)spoketime,
						(IPBValue)spoketime,
						(IPBValue)userid,
						(IPBValue)is_spoke,
						(IPBValue)contno,
						(IPBValue)probno
					}), new IPBValue[]
					{
						(IPBValue)spokehistoryid,
						(IPBValue)spoketime,
						(IPBValue)spoketime,
						(IPBValue)userid,
						(IPBValue)is_spoke,
						(IPBValue)contno,
						(IPBValue)probno
					}, ids_data.itr_object);
				}
				while (!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
				// A failed insert marks the save as failed, which blocks the recall step, the
				// status log, problem_xtra and the notes.
				if (ids_data.itr_object.SQLCode != (PBLong)((PBInt)0))
				{
					result = new PBInt(-1);
				}
				if (((PBLong)result) >= ((PBLong)((PBInt)0)))
				{
					// The recall flag from addnote takes priority: clearing deletes the problem's
					// recall rows, and otherwise a non-empty recall user inserts or updates the
					// row through ON EXISTING UPDATE.
					if (ib_clearrecall)
					{
						do
						{
							PBSQL.Delete(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string[]
							{
								"delete from dba.problemrecall where probno = ",
								"    "
							}, new IPBValue[]
							{
								(IPBValue)probno
							}), new IPBValue[]
							{
								(IPBValue)probno
							}, ids_data.itr_object);
						}
						while (!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
					}
					else if (is_recalluser != new PBString(""))
					{
						do
						{
							PBSQL.Insert(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string[]
							{
								"insert into dba.problemrecall (probno,recalldate,recalluser,recalltime)on existing update    values (",
								",",
								",",
								",",
								")   "
							}, new IPBValue[]
							{
								(IPBValue)probno,
								(IPBValue)id_recalldate,
								(IPBValue)is_recalluser,
								(IPBValue)it_recalltime
							}), new IPBValue[]
							{
								(IPBValue)probno,
								(IPBValue)id_recalldate,
								(IPBValue)is_recalluser,
								(IPBValue)it_recalltime
							}, ids_data.itr_object);
						}
						while (!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
					}
					// This checks whichever recall statement ran; if neither ran, SQLCode still
					// holds the result of the spokehistory insert, which was already zero.
					if (ids_data.itr_object.SQLCode != (PBLong)((PBInt)0))
					{
						result = new PBInt(-1);
					}
				}
			}
		}
		// Status rows from setproblemstatus are saved without commit, so they share this save's
		// commit or rollback.
		if (((PBLong)result) >= ((PBLong)((PBInt)0)) && in_statuslog.rowcount() > (PBLong)((PBInt)0))
		{
			result = in_statuslog.save((PBBoolean)false);
		}
		// ON EXISTING SKIP leaves any problem_xtra row already present for this probno untouched;
		// problemnumber was read from row 1 after the base save.
		if (((PBLong)result) >= ((PBLong)((PBInt)0)) && itemstatus == new PBDWItemStatusValue(PBDWItemStatus.NewModified))
		{
			PBSQL.Insert(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string[]
			{
				"insert INTO dba.problem_xtra (probno)ON EXISTING SKIP VALUES (",
				")"
			}, new IPBValue[]
			{
				(IPBValue)problemnumber
			}), new IPBValue[]
			{
				(IPBValue)problemnumber
			}, ids_data.itr_object);
		}
		// The note author is the current user, read once for all notes.
		noteuser = getappobj().getuserid();
		if (((PBLong)result) >= ((PBLong)((PBInt)0)))
		{
			noteindex = (PBInt)1;
			// Notes are written in the order addnote queued them, one new notepad object per note,
			// each tagged with objecttype "problem" and this probno.
			while (noteindex <= (PBInt)PBSystemFunctions.UpperBound((PBAny)is_notes) && ((PBLong)result) >= ((PBLong)((PBInt)0)))
			{
				notepad = (c__n_intdata_notepad)CreateInstance(typeof(c__n_intdata_notepad), new object[0]);
				notepad.setapplication(getappobj());
				noterow = notepad.@new();
				notepad.setitem((PBLong)noterow, "notepad_usercode", noteuser);
				notepad.setitem((PBLong)noterow, "notepad_contno", contno);
				notepad.setitem((PBLong)noterow, "notepad_divno", divno);
				notepad.setitem((PBLong)noterow, "notepad_objecttype", "problem");
				notepad.setitem((PBLong)noterow, "notepad_objectid", probno);
				notepad.setitem((PBLong)noterow, "notepad_notetext", (PBString)is_notes[(PBLong)noteindex]);
				notepad.setitemnumber((PBLong)noterow, "notepad_spokehistoryid", (PBDouble)spokehistoryid);
				notepad.setitemdatetime((PBLong)noterow, "notepad_notedatetime", PBSystemFunctions.DateTime(PBSystemFunctions.Today(), PBSystemFunctions.Now()));
				// Each note saves with false inside this unit of work. The loop stops at the first
				// failure, so any failed note decides the rollback below.
				result = notepad.save((PBBoolean)false);
				noteindex += (PBInt)(short)1;
			}
		}
		// On success the queue is emptied; on failure the notes stay queued, so a later save will
		// try them again.
		if (((PBLong)result) >= ((PBLong)((PBInt)0)))
		{
			if (autocommit)
			{
				ids_data.itr_object.of_commit();
			}
			is_notes.AssignFrom(new PBUnboundedStringArray());
			ii_notecount = (PBInt)0;
		}
		else
		{
			// The error text is copied before the rollback call, which runs on the same
			// transaction object.
			errortext = ids_data.itr_object.SQLErrText;
			if (autocommit)
			{
				ids_data.itr_object.of_rollback();
			}
			// The failure is also reported through the application's error object, and result
			// still goes back to the caller.
			getappobj().geterror().throwerror(new PBString("Save problem failed"), new PBString("Save problem failed\r\n") + errortext);
		}
		return result;
	}

	///<summary>
	///<para> ReturnType: PBInt</para>
	///</summary>
	[PBFunctionAttribute("setitem", new string[]
	{
		"long",
		"string",
		"string"
	}, PBModifier.None, PBFunctionType.NonVirtual)]
	public override PBInt setitem(PBLong row, PBString column, PBString value)
	{
		// The two status columns cannot be set here and return -1; status changes go through
		// setproblemstatus, which records them in in_statuslog.
		PBInt result = PBInt.DefaultValue;
		PBString columnname = column;
		if (columnname == new PBString("problem_probsttscd"))
		{
			return new PBInt(-1);
		}
		if (columnname == new PBString("problem_psttsdtlcd"))
		{
			return new PBInt(-1);
		}
		result = base.setitem(row, column, value);
		return result;
	}

	///<summary>
	///<para> ReturnType: PBInt</para>
	///</summary>
	[PBFunctionAttribute("setproblemstatus", new string[]
	{
		"long",
		"string",
		"string"
	}, PBModifier.None, PBFunctionType.NonVirtual)]
	public virtual PBInt setproblemstatus(PBLong row, PBString statuscode, PBString statusdetailcode)
	{
		// Logs one status transition from the row's current problem_probsttscd to the requested
		// codes, but does not write those codes into ids_data; the log row reaches the database
		// only when save runs.
		PBString fromstatus = PBString.DefaultValue;
		PBString probno = PBString.DefaultValue;
		PBString userid = PBString.DefaultValue;
		PBLong logrow = PBLong.DefaultValue;
		userid = getappobj().getuserid();
		probno = getitem(row, "problem_probno");
		fromstatus = getitem(row, "problem_probsttscd");
		// Each call adds another log row, so two calls before a save produce two transitions with
		// the same from-status.
		logrow = (PBLong)in_statuslog.@new();
		in_statuslog.setitem(logrow, "pactnlog_probno", probno);
		in_statuslog.setitem(logrow, "pactnlog_fromstatus", fromstatus);
		in_statuslog.setitem(logrow, "pactnlog_tostatus", statuscode);
		in_statuslog.setitem(logrow, "pactnlog_tosttsdtl", statusdetailcode);
		in_statuslog.setitem(logrow, "pactnlog_user", userid);
		return (PBInt)1;
	}

	///<summary>
	///<para> ReturnType: PBInt</para>
	///</summary>
	[PBFunctionAttribute("new", new string[]
	{
	}, PBModifier.None, PBFunctionType.NonVirtual)]
	public override PBInt @new()
	{
		// A new problem starts with an empty note queue; ib_clearrecall and the recall fields are
		// reset only by load.
		is_notes.AssignFrom(new PBUnboundedStringArray());
		ii_notecount = (PBInt)0;
		return base.@new();
	}

	///<summary>
	///<para> ReturnType: PBInt</para>
	///</summary>
	[PBFunctionAttribute("cleardata", new string[]
	{
	}, PBModifier.None, PBFunctionType.NonVirtual)]
	public override PBInt cleardata()
	{
		// Clearing the data also drops queued notes, keeping is_notes and ii_notecount in step.
		is_notes.AssignFrom(new PBUnboundedStringArray());
		ii_notecount = (PBInt)0;
		return base.cleardata();
	}

	///<summary>
	///<para> ReturnType: PBInt</para>
	///</summary>
	[PBFunctionAttribute("setapplication", new string[]
	{
		"n_internal_application"
	}, PBModifier.None, PBFunctionType.NonVirtual)]
	public override PBInt setapplication(c__n_internal_application ao_application)
	{
		// The status log gets the same application only when the base call succeeds with a
		// positive result; otherwise the base result is returned as it is.
		PBInt result = PBInt.DefaultValue;
		result = base.setapplication(ao_application);
		if (((PBLong)result) > ((PBLong)((PBInt)0)))
		{
			return in_statuslog.setapplication(ao_application);
		}
		return result;
	}

	///<summary>
	///<para> ReturnType: PBInt</para>
	///</summary>
	[PBFunctionAttribute("addnote", new string[]
	{
		"string",
		"string",
		"string",
		"date",
		"time"
	}, PBModifier.None, PBFunctionType.NonVirtual)]
	public virtual PBInt addnote(PBString note, PBString spokecode, PBString recalluser, PBDate recalldate, PBTime recalltime)
	{
		c__n_comdata_contact contact = null;
		PBString fullname = PBString.DefaultValue;
		PBString spokedesc = PBString.DefaultValue;
		PBString recalltext = PBString.DefaultValue;
		PBString opcompany = PBString.DefaultValue;
		PBString contno = PBString.DefaultValue;
		PBString setbyuser = PBString.DefaultValue;
		PBInt spokecount = PBInt.DefaultValue;
		PBBoolean usedefaultspoke = PBBoolean.DefaultValue;
		PBLong contactnumber = PBLong.DefaultValue;
		PBString currentrecalluser = PBString.DefaultValue;
		PBDateTime currentrecalldate = PBDateTime.DefaultValue;
		PBDateTime currentrecalltime = PBDateTime.DefaultValue;
		PBString currentdatetext = PBString.DefaultValue;
		PBString currenttimetext = PBString.DefaultValue;
		// A null note becomes empty, so the note still records the contact, spoke and any recall
		// text.
		if (PBSystemFunctions.IsNull((PBAny)note))
		{
			note = new PBString("");
		}
		usedefaultspoke = (PBBoolean)0;
		// A null or blank spoke code, or one with no row in dba.spoke, switches to the default;
		// for example a code "XYZ" that the count query returns 0 for goes to the default path.
		if (PBSystemFunctions.IsNull((PBAny)spokecode) | (PBSystemFunctions.Trim(spokecode, (PBBoolean)1) == new PBString("")))
		{
			usedefaultspoke = (PBBoolean)1;
		}
		else
		{
			// The count query is repeated for as long as f_validateconnection reports the
			// connection is not usable.
			do
			{
				IPBValue[] spokecountout = new IPBValue[]
				{
					(IPBValue)spokecount
				};
				PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]
				{
					"select count (dba.spoke.spokecd) from dba.spoke where dba.spoke.spokecd = ",
					" "
				}, new IPBValue[]
				{
					(IPBValue)spokecode
				}), new DBOutputVarInfo[]
				{
					new DBOutputVarInfo(includeNullInfo: false)
				}), new IPBValue[]
				{
					(IPBValue)spokecode
				}, spokecountout, new PBDataType[]
				{
					PBDataType.Int
				}, ids_data.itr_object);
				spokecount = (PBInt)spokecountout[0];
			}
			while (!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
			if (((PBLong)spokecount) < ((PBLong)((PBInt)1)))
			{
				usedefaultspoke = (PBBoolean)1;
			}
		}
		if (usedefaultspoke)
		{
			// The default spoke depends on the operating company of the division that the
			// problem's contact belongs to.
			contno = getitem((PBLong)((PBInt)1), "problem_contno");
			contactnumber = PBSystemFunctions.Long((PBAny)contno);
			do
			{
				IPBValue[] opcompanyout = new IPBValue[]
				{
					(IPBValue)opcompany
				};
				PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]
				{
					"select division.opcompany  from dba.division,dba.contact where division.divno = contact.divno and contact.contno = ",
					" "
				}, new IPBValue[]
				{
					(IPBValue)contactnumber
				}), new DBOutputVarInfo[]
				{
					new DBOutputVarInfo(includeNullInfo: false)
				}), new IPBValue[]
				{
					(IPBValue)contactnumber
				}, opcompanyout, new PBDataType[]
				{
					PBDataType.String
				}, ids_data.itr_object);
				opcompany = (PBString)opcompanyout[0];
			}
			while (!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
			spokecode = getappobj().getsystemoption("default note spoke code", opcompany);
		}
		// The chosen code is kept for save's spokehistory row; a later addnote call overwrites it,
		// so the last call's spoke is the one saved.
		is_spoke = spokecode;
		currentrecalluser = getitem((PBLong)((PBInt)1), "problemrecall_recalluser");
		if (PBSystemFunctions.IsNull((PBAny)currentrecalluser))
		{
			currentrecalluser = new PBString("");
		}
		// An empty or null new recall user while one is currently stored means the recall is to be
		// cleared; if none is stored, the else branch compares the values instead.
		if ((PBSystemFunctions.IsNull((PBAny)recalluser) | (recalluser == new PBString(""))) & (currentrecalluser != new PBString("")))
		{
			ib_clearrecall = (PBBoolean)1;
			recalltext = new PBString("Recall cleared") + (PBString)PBSystemFunctions.Char((PBInt)13) + (PBString)PBSystemFunctions.Char((PBInt)10);
		}
		else
		{
			currentrecalldate = getitemdatetime((PBLong)((PBInt)1), "problemrecall_recalldate");
			// The stored and new date and time are both turned into text with the same formats, so
			// the comparison is by displayed day and minute and not by raw value.
			currentdatetext = PBSystemFunctions.String((PBAny)currentrecalldate, "dd-mm-yy;dd-mm-yy");
			currentrecalltime = getitemdatetime((PBLong)((PBInt)1), "problemrecall_recalltime");
			currenttimetext = PBSystemFunctions.String((PBAny)currentrecalltime, "hh:mm;hh:mm");
			// Any difference in user, date or time replaces the pending recall and clears
			// ib_clearrecall; if nothing differs, no recall text is added and the earlier pending
			// state is kept.
			if (currentrecalluser != recalluser | currentdatetext != PBSystemFunctions.String((PBAny)recalldate, "dd-mm-yy;dd-mm-yy") | currenttimetext != PBSystemFunctions.String((PBAny)recalltime, "hh:mm;hh:mm"))
			{
				ib_clearrecall = (PBBoolean)0;
				is_recalluser = recalluser;
				id_recalldate = recalldate;
				it_recalltime = recalltime;
				setbyuser = getappobj().getuserid();
				recalltext = new PBString("Recall set for ") + recalluser + new PBString(" (") + PBSystemFunctions.String((PBAny)recalldate, "dd mmm yy") + new PBString(") by ") + setbyuser + (PBString)PBSystemFunctions.Char((PBInt)13) + (PBString)PBSystemFunctions.Char((PBInt)10);
			}
		}
		// The contact's full name is loaded through the object factory for the contact number in
		// row 1.
		contact = getappobj().getobjectfactory().getcontact();
		contact.load(PBSystemFunctions.Long((PBAny)getitem((PBLong)((PBInt)1), "problem_contno")));
		fullname = contact.getitem((PBLong)((PBInt)1), "full_name");
		do
		{
			IPBValue[] spokedescout = new IPBValue[]
			{
				(IPBValue)spokedesc
			};
			PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]
			{
				"select dba.spoke.spokedesc  from dba.spoke where dba.spoke.spokecd = ",
				" "
			}, new IPBValue[]
			{
				(IPBValue)spokecode
			}), new DBOutputVarInfo[]
			{
				new DBOutputVarInfo(includeNullInfo: false)
			}), new IPBValue[]
			{
				(IPBValue)spokecode
			}, spokedescout, new PBDataType[]
			{
				PBDataType.String
			}, ids_data.itr_object);
			spokedesc = (PBString)spokedescout[0];
		}
		while (!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
		// The stored text is full name, spoke description, recall text, note and a CR LF; for
		// example with spoke description "Phone" and no recall change it is "<full name> - Phone -
		// Called back\r\n".
		note = fullname + new PBString(" - ") + spokedesc + new PBString(" - ") + recalltext + note + (PBString)PBSystemFunctions.Char((PBInt)13) + (PBString)PBSystemFunctions.Char((PBInt)10);
		ii_notecount += (PBInt)1;
		// The array grows to ii_notecount entries and the note goes into that last slot, so after
		// two calls slots 1 and 2 hold the notes in call order.
		is_notes[is_notes.Extend((int)(PBLong)ii_notecount)] = note;
		return (PBInt)1;
	}

	///<summary>
	///<para> ReturnType: PBInt</para>
	///</summary>
	[PBFunctionAttribute("addnote", new string[]
	{
		"string",
		"string"
	}, PBModifier.None, PBFunctionType.NonVirtual)]
	public virtual PBInt addnote(PBString note, PBString spokecode)
	{
		// Passes row 1's stored recall user, date and time back in, so the five-argument overload
		// compares the recall fields against their own values.
		return this.addnote(note, spokecode, getitem((PBLong)((PBInt)1), "problemrecall_recalluser"), PBSystemFunctions.Date(getitem((PBLong)((PBInt)1), "problemrecall_recalldate")), PBSystemFunctions.Time(getitem((PBLong)((PBInt)1), "problemrecall_recalltime")));
	}

	[PBEventAttribute("create")]
	public override void create()
	{
		// Only hands the event to the base class.
		base.create();
	}

	[PBEventAttribute("destroy")]
	public override void destroy()
	{
		// Only hands the event to the base class.
		base.destroy();
	}

	[PBEventTokenAttribute(PBEventTokens.pbm_constructor)]
	[PBEventAttribute("constructor")]
	public override PBLong constructor()
	{
		// Selects the problem detail data object and the main table name that setprimarykey uses,
		// then creates the status log that setapplication, setproblemstatus and save need.
		base.constructor();
		ids_data.DataObject = "d_detail_problem";
		is_maintablename = "problem";
		in_statuslog = (c__n_intdata_pactnlog)CreateInstance(typeof(c__n_intdata_pactnlog), new object[0]);
		return (PBLong)0;
	}

	/// <summary>
	/// Copies the string argument list into an any-typed array, which is the argument type the
	/// datastore's retrieve method takes.
	/// </summary>
	public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
	{
		PBArray anyargs = new PBUnboundedAnyArray();
		anyargs.AssignFrom(args);
		return this__object.of_saferetrieve_1_1875022546(anyargs);
	}

	/// <summary>
	/// Pending note texts, numbered from 1, that addnote fills and save writes out.
	/// </summary>
	[PBArrayAttribute(typeof(PBString))]
	[PBVariableAttribute(VariableTypeKind.Instance, "is_notes", null, "n_intdata_problem", null, null, PBModifier.Public, "")]
	protected PBArray is_notes = new PBUnboundedStringArray();

	/// <summary>
	/// Kept equal to the number of entries in is_notes; addnote uses it as the next slot.
	/// </summary>
	[PBVariableAttribute(VariableTypeKind.Instance, "ii_notecount", null, "n_intdata_problem", 0, typeof(PBInt), PBModifier.Public, "= 0")]
	protected PBInt ii_notecount = (PBInt)0;

	/// <summary>
	/// Spoke code chosen by the last addnote call and used for the spokehistory row.
	/// </summary>
	[PBVariableAttribute(VariableTypeKind.Instance, "is_spoke", null, "n_intdata_problem", null, null, PBModifier.Public, "")]
	protected PBString is_spoke = PBString.DefaultValue;

	/// <summary>
	/// Set by addnote when the recall is to be removed; save then deletes the problem's recall rows
	/// instead of writing is_recalluser.
	/// </summary>
	[PBVariableAttribute(VariableTypeKind.Instance, "ib_clearrecall", null, "n_intdata_problem", null, null, PBModifier.Public, "")]
	protected PBBoolean ib_clearrecall = PBBoolean.DefaultValue;

	/// <summary>
	/// A non-empty value makes save insert or update the recall row with this user and the date and
	/// time below.
	/// </summary>
	[PBVariableAttribute(VariableTypeKind.Instance, "is_recalluser", null, "n_intdata_problem", null, null, PBModifier.Public, "")]
	protected PBString is_recalluser = PBString.DefaultValue;

	[PBVariableAttribute(VariableTypeKind.Instance, "id_recalldate", null, "n_intdata_problem", null, null, PBModifier.Public, "")]
	protected PBDate id_recalldate = PBDate.DefaultValue;

	[PBVariableAttribute(VariableTypeKind.Instance, "it_recalltime", null, "n_intdata_problem", null, null, PBModifier.Public, "")]
	protected PBTime it_recalltime = PBTime.DefaultValue;

	public c__n_intdata_problem()
	{
		// _init runs for every instance created through this constructor, including the one built
		// in the conversion operator below.
		_init();
	}

	public static explicit operator c__n_intdata_problem(PBAny v)
	{
		// A PBAny holding an unbounded any array is unpacked into a new instance; if
		// FromUnboundedAnyArray returns 0 or less, null is returned, and any other value is cast
		// directly.
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray anyarray = (PBUnboundedAnyArray)v.Value;
			c__n_intdata_problem result = new c__n_intdata_problem();
			if (result.FromUnboundedAnyArray(anyarray) > 0)
			{
				return result;
			}
			return null;
		}
		return (c__n_intdata_problem)v.Value;
	}
}
