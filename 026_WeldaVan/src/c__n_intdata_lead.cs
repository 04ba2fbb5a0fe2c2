/*
 * Keeps one lead record and queues notes and recall changes against it, writing them to the
 * database only when save runs. A caller uses load or new, then adds notes with the addnote
 * overloads, which check the spoke code, build each note's text and record any recall change in
 * instance fields. save then writes, in order, the lead row, one spokehistory row, the recall
 * change, the status log, a lead_xtra row for new leads, and one notepad row per queued note. Any
 * step returning a negative value skips the later steps, which ends in a rollback and an error.
 * Status columns are kept out of setitem and go through setleadstatus.
 */
#define GC_BOEHM
using System;
using System.Data;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using EnumSys = Sybase.PowerBuilder;


	#region UserObject
	[Sybase.PowerBuilder.PBGroup("n_intdata_lead",Sybase.PowerBuilder.PBGroupType.PowerObject,"","c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 xyz 2. full build\\intnlobj.pbl",null,"dotnetxmlapi")]
	partial class c__n_intdata_lead : c__n_internaldataobj_detail
	{
		#region Variable Declaration

		/// <summary>
		/// Notes queued by addnote and waiting for save, stored at indexes 1 to ii_notecount; save
		/// empties the queue only when it succeeds.
		/// </summary>
		[PBArrayAttribute(typeof(PBString))]
		[PBVariable(VariableTypeKind.Instance,"is_notes",null,"n_intdata_lead",null,null,PBModifier.Protected,"")]
		protected PBArray is_notes = new PBUnboundedStringArray();
		/// <summary>
		/// Count of queued notes, which is also the index of the last one; addnote raises it before
		/// storing, so the first note lands at index 1.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance,"ii_notecount",null,"n_intdata_lead",0,typeof(PBInt),PBModifier.Protected,"= 0")]
		protected PBInt ii_notecount = new PBInt(0);
		/// <summary>
		/// Status log written by save when it holds rows; created in constructor and given the
		/// application object in setapplication.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance,"in_statuslog",null,"n_intdata_lead",null,null,PBModifier.Protected,"")]
		protected c__n_intdata_lactnlog in_statuslog;
		/// <summary>
		/// Spoke code of the most recent addnote call; save writes this single value to the
		/// spokehistory row shared by every queued note.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance,"is_spoke",null,"n_intdata_lead",null,null,PBModifier.Protected,"")]
		protected PBString is_spoke = PBString.DefaultValue;
		/// <summary>
		/// Set by addnote when the caller clears an existing recall; save then deletes the lead's
		/// recall rows instead of inserting one.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance,"ib_clearrecall",null,"n_intdata_lead",null,null,PBModifier.Protected,"")]
		protected PBBoolean ib_clearrecall = PBBoolean.DefaultValue;
		/// <summary>
		/// Recall user to write on save; an empty string means no recall change is queued.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance,"is_recalluser",null,"n_intdata_lead",null,null,PBModifier.Protected,"")]
		protected PBString is_recalluser = PBString.DefaultValue;
		[PBVariable(VariableTypeKind.Instance,"id_recalldate",null,"n_intdata_lead",null,null,PBModifier.Protected,"")]
		protected PBDate id_recalldate = PBDate.DefaultValue;
		[PBVariable(VariableTypeKind.Instance,"it_recalltime",null,"n_intdata_lead",null,null,PBModifier.Protected,"")]
		protected PBTime it_recalltime = PBTime.DefaultValue;
		#endregion

		#region Function
		/// <summary>
		/// Sets lead_leadno on row 1 to a new number from the application's auto-increment object
		/// when state is true, or to null when it is false. Returns 0 when ids_data reports no
		/// current row, -1 when a key was asked for but came back null, otherwise 1.
		/// </summary>
		[Sybase.PowerBuilder.PBFunction("setprimarykey",new string[] { "boolean", }, PBModifier.Protected,PBFunctionType.Function)]
		public override PBInt setprimarykey(PBBoolean state)
		{
			c__n_autoincrement lnv_autoincrement = null;
			PBLong ll_leadno = PBLong.DefaultValue;
			PBLong ll_rows = PBLong.DefaultValue;
			ll_rows = ids_data.GetRow();
			if( ll_rows < new PBInt(1) ) { return new PBInt(0); } 
			if( state )
			{
				lnv_autoincrement = this.getappobj().getautoincrement();
				ll_leadno = lnv_autoincrement.of_increment_2_1438818035<c__n_tr>(ref ids_data.itr_object,this.is_maintablename);
			}
			else
			{
				ll_leadno.SetNull();
			}
			// The value is stored even when null, so a failed increment still leaves row 1 with a
			// null key.
			ids_data.Object[new PBString("lead_leadno"),new PBUInt(1),new PBUnboundedLongArray(new PBLong[] { new PBInt(1), })] = ll_leadno;
			if( PBSystemFunctions.IsNull(ll_leadno) && state )
			{
				return new PBInt(-1);
			} 
			return new PBInt(1);
		}
		[Sybase.PowerBuilder.PBFunction("load",new string[] { "long", }, PBModifier.Public,PBFunctionType.Function)]
		public virtual PBLong load(PBLong leadid)
		{
			// Loading a different lead discards notes and recall changes queued for the previous
			// one, so they are never saved against the wrong lead.
			is_notes.AssignFrom(new PBUnboundedStringArray());
			this.ii_notecount = new PBInt(0);
			ib_clearrecall = false;
			is_recalluser = "";
			// The id is passed as a one-element string argument array, which the wrapper method
			// below copies into an Any array before retrieving.
			return this.of_saferetrieve_1_1875022546_1583897533(ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] { 1, 1, },false),new PBString[] { PBSystemFunctions.String(leadid), }).ToUnbounded(typeof(PBAny)));
		}
		[Sybase.PowerBuilder.PBFunction("addnote",new string[] { "string", }, PBModifier.Public,PBFunctionType.Function)]
		public virtual PBInt addnote(PBString note)
		{
			// Passes an empty spoke code, which addnote treats as missing and so falls back to the
			// default spoke code.
			return this.addnote(note,new PBString(""));
		}

		[Sybase.PowerBuilder.PBFunction("getnotepad",new string[] {  }, PBModifier.Public,PBFunctionType.Function)]
		public virtual PBString getnotepad()
		{
			return new PBString("ONLY IMPLEMENTED IN VERSIONLESS WRAPPER");
		}

		[Sybase.PowerBuilder.PBFunction("save",new string[] { "boolean", }, PBModifier.Public,PBFunctionType.Function)]
		public override PBInt save(PBBoolean autocommit)
		{
			PBDateTime ldtm_lastmoddate = PBDateTime.DefaultValue;
			PBString ls_lastmoduser = PBString.DefaultValue;
			PBString ls_leadno = PBString.DefaultValue;
			PBString ls_divno = PBString.DefaultValue;
			PBString ls_contno = PBString.DefaultValue;
			PBInt li_empcount = PBInt.DefaultValue;
			PBLong ll_leadno = PBLong.DefaultValue;
			PBDWItemStatusValue ldwis_itemstatus = new PBDWItemStatusValue();
			PBLong ll_spokeno = PBLong.DefaultValue;
			PBString ls_user = PBString.DefaultValue;
			PBInt li_count = PBInt.DefaultValue;
			PBInt li_oldrowcount = PBInt.DefaultValue;
			c__n_intdata_notepad lnv_notepad = null;
			PBString ls_dberror = PBString.DefaultValue;

			// The parameter is set to true here, so the commit or rollback at the end runs
			// whatever value the caller passed.
			autocommit = true;
			// Row 1's status is read before base.save runs; the lead_xtra insert further down uses
			// this saved status to spot a lead that is being inserted.
			ldwis_itemstatus = ids_data.GetItemStatus(new PBInt(1),new PBInt(0),new PBDWBufferValue(PBDWBuffer.Primary));
			li_empcount = base.save(false);
			// Any row count other than exactly one counts as failure, even when the base save
			// itself worked.
			if( this.rowcount() != 1 )
			{
				li_empcount = new PBInt(-1);
			} 
			if( li_empcount >= new PBInt(0) )
			{
				ll_leadno = PBSystemFunctions.Long(this.getitem(new PBInt(1),"lead_leadno"));
				// The spokehistory and recall writes run only when notes are queued, since addnote
				// is the only place that sets the recall fields.
				if( PBSystemFunctions.UpperBound(is_notes) > new PBInt(0) )
				{
					if( li_empcount >= new PBInt(0) )
					{
						ldtm_lastmoddate = PBSystemFunctions.DateTime(PBSystemFunctions.Today(),PBSystemFunctions.Now());
						ls_lastmoduser = this.getappobj().getuserid();
						ls_contno = this.getitem(new PBInt(1),"lead_contno");
						ls_leadno = this.getitem(new PBInt(1),"lead_leadno");
						ls_divno = this.getitem(new PBInt(1),"contact_divno");
						// Each embedded statement sits in a loop that repeats it until
						// f_validateconnection returns true for the transaction.
						for (; ;)
						{
							IPBValue[] lpb_outvalues = new IPBValue[] { ll_spokeno, };
							// Takes the next spokehistory id from the database; the same id is
							// later stored on every notepad row, linking the notes to this one
							// history entry.
							PBSQL.Select(Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis,new DBStatement(new DBStatement(new string[] {"select dba.getnextprimary ('spokehistory.spokehistoryid') from sys.dummy ",},null),new DBOutputVarInfo[] { new DBOutputVarInfo(false), }),null,lpb_outvalues,new PBDataType[] { PBDataType.Long, },this.ids_data.itr_object);
							ll_spokeno = (PBLong)lpb_outvalues[0];
							if( c__f_validateconnection.f_validateconnection( this.ids_data.itr_object ) ) { break; } 
						}
						for (; ;)
						{
							// Start and finish get the same timestamp, and the spoke code is
							// is_spoke, so with several queued notes only the last note's spoke
							// code is recorded.
							PBSQL.Insert(Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis,new DBStatement(new string[] {"insert into dba.spokehistory (spokehistoryid,spokestart,spokefinish,spokeuser,spokecode,contno,leadno)   values (",",",",",",",",",",",",",")   ",},new IPBValue[] { ll_spokeno, ldtm_lastmoddate, ldtm_lastmoddate, ls_lastmoduser, is_spoke, ls_contno, ls_leadno, }),new IPBValue[] { ll_spokeno, ldtm_lastmoddate, ldtm_lastmoddate, ls_lastmoduser, is_spoke, ls_contno, ls_leadno, },this.ids_data.itr_object);
							if( c__f_validateconnection.f_validateconnection( this.ids_data.itr_object ) ) { break; } 
						}
						if( this.ids_data.itr_object.SQLCode != 0 )
						{
							li_empcount = new PBInt(-1);
						} 
					}
					if( li_empcount >= new PBInt(0) )
					{
						if( ib_clearrecall )
						{
							for (; ;)
							{
								PBSQL.Delete(Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis,new DBStatement(new string[] {"delete from dba.recall where leadno = ","    ",},new IPBValue[] { ls_leadno, }),new IPBValue[] { ls_leadno, },this.ids_data.itr_object);
								if( c__f_validateconnection.f_validateconnection( this.ids_data.itr_object ) ) { break; } 
							}
						}
						else
						{
							// The insert uses "on existing update", so a lead that already has a
							// recall row gets it overwritten rather than a duplicate.
							if( is_recalluser != "" )
							{
								for (; ;)
								{
									PBSQL.Insert(Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis,new DBStatement(new string[] {"insert into dba.recall (leadno,recalldate,recalluser,recalltime)on existing update    values (",",",",",",",")   ",},new IPBValue[] { ls_leadno, id_recalldate, is_recalluser, it_recalltime, }),new IPBValue[] { ls_leadno, id_recalldate, is_recalluser, it_recalltime, },this.ids_data.itr_object);
									if( c__f_validateconnection.f_validateconnection( this.ids_data.itr_object ) ) { break; } 
								}
							} 
						}
						// Only the last statement run is checked; when neither recall branch runs,
						// this sees the spokehistory insert's code again, which already passed.
						if( this.ids_data.itr_object.SQLCode != 0 )
						{
							li_empcount = new PBInt(-1);
						} 
					}
				} 
			} 
			if( li_empcount >= new PBInt(0) )
			{
				if( in_statuslog.rowcount() > new PBInt(0) )
				{
					li_empcount = in_statuslog.save(false);
				} 
			} 
			if( li_empcount >= new PBInt(0) )
			{
				// Adds an extra lead_xtra row only for a lead that was new when save began; "on
				// existing skip" leaves any existing row unchanged.
				if( ldwis_itemstatus == new PBDWItemStatusValue(PBDWItemStatus.NewModified) )
				{
					PBSQL.Insert(Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis,new DBStatement(new string[] {"insert INTO dba.lead_xtra (leadno)ON EXISTING SKIP VALUES (",")",},new IPBValue[] { ll_leadno, }),new IPBValue[] { ll_leadno, },this.ids_data.itr_object);
				} 
			} 
			ls_user = this.getappobj().getuserid();
			if( li_empcount >= new PBInt(0) )
			{
				li_count = new PBInt(1);
				// The loop stops at the first failed note save; notes before it are already
				// committed by their own saves.
				for (; li_count <= PBSystemFunctions.UpperBound(is_notes) && li_empcount >= new PBInt(0); li_count += (short)1)
				{
					lnv_notepad = (c__n_intdata_notepad)(this.CreateInstance(typeof(c__n_intdata_notepad),new object[] {}));
					lnv_notepad.setapplication(this.getappobj());
					li_oldrowcount = lnv_notepad.@new();
					// The contact, division and lead values were read inside the notes block
					// above, which always ran when this loop has notes to process.
					lnv_notepad.setitem(li_oldrowcount,"notepad_usercode",ls_user);
					lnv_notepad.setitem(li_oldrowcount,"notepad_contno",ls_contno);
					lnv_notepad.setitem(li_oldrowcount,"notepad_divno",ls_divno);
					lnv_notepad.setitem(li_oldrowcount,"notepad_objecttype",new PBString("lead"));
					lnv_notepad.setitem(li_oldrowcount,"notepad_objectid",ls_leadno);
					lnv_notepad.setitem(li_oldrowcount,"notepad_notetext",(PBString)is_notes[li_count]);
					lnv_notepad.setitemnumber(li_oldrowcount,"notepad_spokehistoryid",ll_spokeno);
					lnv_notepad.setitemdatetime(li_oldrowcount,"notepad_notedatetime",PBSystemFunctions.DateTime(PBSystemFunctions.Today(),PBSystemFunctions.Now()));
					// Each note gets its own notepad object and is saved with autocommit true, so
					// each note is committed as soon as it is saved; the loop stops at the first
					// note save that returns a negative value.
					li_empcount = lnv_notepad.save(true);
				}
			} 
			// On success the queue is emptied; on failure it is kept, so the caller can call save
			// again.
			if( li_empcount >= new PBInt(0) )
			{
				if( autocommit )
				{
					this.ids_data.itr_object.of_commit();
				} 
				is_notes.AssignFrom(new PBUnboundedStringArray());
				this.ii_notecount = new PBInt(0);
			} 
			else
			{
				// The error text is read first so the message reflects the failing statement
				// rather than anything the rollback sets.
				ls_dberror = this.ids_data.itr_object.SQLErrText;
				if( autocommit )
				{
					this.ids_data.itr_object.of_rollback();
				} 
				this.getappobj().geterror().throwerror(new PBString("Save lead failed"),new PBString("Save lead failed\r\n") + ls_dberror);
			} 
			// Callers get the last step's result: negative on failure, otherwise the value from
			// the last step that ran.
			return li_empcount;
		}

		/// <summary>
		/// Refuses direct writes to the two lead status columns by returning -1; every other column
		/// goes to the base setitem.
		/// </summary>
		[Sybase.PowerBuilder.PBFunction("setitem",new string[] { "long", "string", "string", }, PBModifier.Public,PBFunctionType.Function)]
		public override PBInt setitem(PBLong row,PBString column,PBString value)
		{
			PBInt li_return = PBInt.DefaultValue;
			PBString lpb_switch0 = column;
			if( lpb_switch0 == new PBString("lead_leadsttscd") )
			{
				return new PBInt(-1);
			}
			if( lpb_switch0 == new PBString("lead_lsttsdtlcd") )
			{
				return new PBInt(-1);
			}
			li_return = base.setitem(row,column,value);
			return li_return;
		}
		/// <summary>
		/// Records a status change as a new action log entry made by the object factory, saved with
		/// autocommit true, instead of writing the status columns on this object. Returns 1
		/// whatever the log save returns.
		/// </summary>
		[Sybase.PowerBuilder.PBFunction("setleadstatus",new string[] { "long", "string", "string", }, PBModifier.Public,PBFunctionType.Function)]
		public virtual PBInt setleadstatus(PBLong row,PBString statuscode,PBString statusdetailcode)
		{
			PBString ls_leadsttscd = PBString.DefaultValue;
			PBString ls_leadno = PBString.DefaultValue;
			PBString ls_user = PBString.DefaultValue;
			c__n_comdata_lactnlog ln_leadstscode = null;

			ls_user = this.getappobj().getuserid();
			ls_leadno = this.getitem(row,"lead_leadno");
			ls_leadsttscd = this.getitem(row,"lead_leadsttscd");
			ln_leadstscode = this.getappobj().getobjectfactory().getleadactionlog();
			ln_leadstscode.newrecord();
			ln_leadstscode.setleadstatus(new PBInt(1),PBSystemFunctions.Long(ls_leadno),statuscode,statusdetailcode);
			ln_leadstscode.save(true);
			return new PBInt(1);
		}

		/// <summary>
		/// Empties the note queue before creating a row, so notes for an earlier lead are not saved
		/// with the new one.
		/// </summary>
		[Sybase.PowerBuilder.PBFunction("new",new string[] {  }, PBModifier.Public,PBFunctionType.Function)]
		public override PBInt @new()
		{
			is_notes.AssignFrom(new PBUnboundedStringArray());
			this.ii_notecount = new PBInt(0);
			return base.@new();
		}
		[Sybase.PowerBuilder.PBFunction("cleardata",new string[] {  }, PBModifier.Public,PBFunctionType.Function)]
		public override PBInt cleardata()
		{
			is_notes.AssignFrom(new PBUnboundedStringArray());
			this.ii_notecount = new PBInt(0);
			return base.cleardata();
		}
		/// <summary>
		/// The status log gets the application only when the base call returns a positive value;
		/// its own result then becomes the return value.
		/// </summary>
		[Sybase.PowerBuilder.PBFunction("setapplication",new string[] { "n_internal_application", }, PBModifier.Public,PBFunctionType.Function)]
		public override PBInt setapplication(c__n_internal_application ao_application)
		{
			PBInt li_rval = PBInt.DefaultValue;
			li_rval = base.setapplication(ao_application);
			if( li_rval > new PBInt(0) )
			{
				return in_statuslog.setapplication(ao_application);
			} 
			return li_rval;
		}
		/// <summary>
		/// Fills in the recall values currently on row 1, so the 5-argument overload normally finds
		/// no recall change and adds no recall text.
		/// </summary>
		[Sybase.PowerBuilder.PBFunction("addnote",new string[] { "string", "string", }, PBModifier.Public,PBFunctionType.Function)]
		public virtual PBInt addnote(PBString note,PBString spokecode)
		{
			return this.addnote(note,spokecode,this.getitem(new PBInt(1),"recall_recalluser"),PBSystemFunctions.Date(this.getitem(new PBInt(1),"recall_recalldate")),PBSystemFunctions.Time(this.getitem(new PBInt(1),"recall_recalltime")));
		}
		/// <summary>
		/// Checks the spoke code, compares the requested recall with the one on row 1 to queue a
		/// set or clear, then builds the note text and adds it to is_notes. Returns 1 in every path
		/// shown.
		/// </summary>
		[Sybase.PowerBuilder.PBFunction("addnote",new string[] { "string", "string", "string", "date", "time", }, PBModifier.Public,PBFunctionType.Function)]
		public virtual PBInt addnote(PBString note,PBString spokecode,PBString recalluser,PBDate recalldate,PBTime recalltime)
		{
			c__n_comdata_contact ln_contact = null;
			PBString ls_saleuser = PBString.DefaultValue;
			PBString ls_user = PBString.DefaultValue;
			PBString ls_text = PBString.DefaultValue;
			PBString ls_string = PBString.DefaultValue;
			PBString ls_contdivname = PBString.DefaultValue;
			PBString ls_contno = PBString.DefaultValue;
			PBInt li_count = PBInt.DefaultValue;
			PBBoolean lb_nospoke = PBBoolean.DefaultValue;
			PBLong ll_row = PBLong.DefaultValue;
			PBString ls_recalluser = PBString.DefaultValue;
			PBDateTime ldtm_recalldate = PBDateTime.DefaultValue;
			PBDateTime ldtm_recalltime = PBDateTime.DefaultValue;
			PBString ls_recall = PBString.DefaultValue;
			PBString ls_recalltime = PBString.DefaultValue;

			if( PBSystemFunctions.IsNull(note) )
			{
				note = "";
			} 
			lb_nospoke = false;
			// A null or blank spoke code, or one that matches no row in dba.spoke, is replaced
			// below by the default.
			if( PBSystemFunctions.IsNull(spokecode) || PBSystemFunctions.Trim(spokecode,true) == "" )
			{
				lb_nospoke = true;
			}
			else
			{
				for (; ;)
				{
					IPBValue[] lpb_outvalues = new IPBValue[] { li_count, };
					PBSQL.Select(Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis,new DBStatement(new DBStatement(new string[] {"select count (dba.spoke.spokecd) from dba.spoke where dba.spoke.spokecd = "," ",},new IPBValue[] { spokecode, }),new DBOutputVarInfo[] { new DBOutputVarInfo(false), }),new IPBValue[] { spokecode, },lpb_outvalues,new PBDataType[] { PBDataType.Int, },this.ids_data.itr_object);
					li_count = (PBInt)lpb_outvalues[0];
					if( c__f_validateconnection.f_validateconnection( this.ids_data.itr_object ) ) { break; } 
				}
				if( li_count < new PBInt(1) )
				{
					lb_nospoke = true;
				} 
			}
			if( lb_nospoke )
			{
				ls_contno = this.getitem(new PBInt(1),"lead_contno");
				// The contact number is converted to a long so the lookup can use it as a numeric
				// key.
				ll_row = PBSystemFunctions.Long(ls_contno);
				for (; ;)
				{
					IPBValue[] lpb_outvalues = new IPBValue[] { ls_saleuser, };
					PBSQL.Select(Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis,new DBStatement(new DBStatement(new string[] {"select division.opcompany  from dba.division,dba.contact where division.divno = contact.divno and contact.contno = "," ",},new IPBValue[] { ll_row, }),new DBOutputVarInfo[] { new DBOutputVarInfo(false), }),new IPBValue[] { ll_row, },lpb_outvalues,new PBDataType[] { PBDataType.String, },this.ids_data.itr_object);
					ls_saleuser = (PBString)lpb_outvalues[0];
					if( c__f_validateconnection.f_validateconnection( this.ids_data.itr_object ) ) { break; } 
				}
				// The default spoke code is the "default note spoke code" system option, looked up
				// with the division's opcompany value from the query above.
				spokecode = this.getappobj().getsystemoption("default note spoke code",ls_saleuser);
			} 
			is_spoke = spokecode;
			ls_recalluser = this.getitem(new PBInt(1),"recall_recalluser");
			if( PBSystemFunctions.IsNull(ls_recalluser) )
			{
				ls_recalluser = "";
			} 
			// A recall is cleared only when one exists on row 1 and the caller passes a null or
			// empty recall user.
			if( ( PBSystemFunctions.IsNull(recalluser) || recalluser == "" ) && ls_recalluser != "" )
			{
				ib_clearrecall = true;
				ls_text = new PBString("Recall cleared") + (PBString)PBSystemFunctions.Char(new PBInt(13)) + (PBString)PBSystemFunctions.Char(new PBInt(10));
			}
			else
			{
				ldtm_recalldate = this.getitemdatetime(new PBInt(1),"recall_recalldate");
				ls_recall = PBSystemFunctions.String(ldtm_recalldate,new PBString("dd-mm-yy;dd-mm-yy"));
				ldtm_recalltime = this.getitemdatetime(new PBInt(1),"recall_recalltime");
				ls_recalltime = PBSystemFunctions.String(ldtm_recalltime,new PBString("hh:mm;hh:mm"));
				// Date and time are compared as formatted strings, so only day, minute and user
				// differences count; 14:30:15 and 14:30:45 both give "14:30" and queue no change.
				if( ls_recalluser != recalluser || ls_recall != PBSystemFunctions.String(recalldate,new PBString("dd-mm-yy;dd-mm-yy")) || ls_recalltime != PBSystemFunctions.String(recalltime,new PBString("hh:mm;hh:mm")) )
				{
					ib_clearrecall = false;
					is_recalluser = recalluser;
					id_recalldate = recalldate;
					it_recalltime = recalltime;
					ls_user = this.getappobj().getuserid();
					// The date shows in "dd mmm yy" form, and the text ends with CR LF so the
					// caller's note starts on a new line.
					ls_text = new PBString("Recall set for ") + recalluser + new PBString(" (") + PBSystemFunctions.String(recalldate,new PBString("dd mmm yy")) + new PBString(") by ") + ls_user + (PBString)PBSystemFunctions.Char(new PBInt(13)) + (PBString)PBSystemFunctions.Char(new PBInt(10));
				} 
			}
			ln_contact = this.getappobj().getobjectfactory().getcontact();
			// A contact object is loaded just to get its full_name for the start of the note.
			ln_contact.load(PBSystemFunctions.Long(this.getitem(new PBInt(1),"lead_contno")));
			ls_contdivname = ln_contact.getitem(new PBInt(1),"full_name");
			for (; ;)
			{
				IPBValue[] lpb_outvalues = new IPBValue[] { ls_string, };
				PBSQL.Select(Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis,new DBStatement(new DBStatement(new string[] {"select dba.spoke.spokedesc  from dba.spoke where dba.spoke.spokecd = "," ",},new IPBValue[] { spokecode, }),new DBOutputVarInfo[] { new DBOutputVarInfo(false), }),new IPBValue[] { spokecode, },lpb_outvalues,new PBDataType[] { PBDataType.String, },this.ids_data.itr_object);
				ls_string = (PBString)lpb_outvalues[0];
				if( c__f_validateconnection.f_validateconnection( this.ids_data.itr_object ) ) { break; } 
			}
			// The note becomes "<full name> - <spoke description> - <recall text><note>" plus CR
			// LF; for example "Jo Bloggs - Phone call - Recall cleared\r\nLeft message\r\n".
			note = ls_contdivname + new PBString(" - ") + ls_string + new PBString(" - ") + ls_text + note + (PBString)PBSystemFunctions.Char(new PBInt(13)) + (PBString)PBSystemFunctions.Char(new PBInt(10));
			ii_notecount += new PBInt(1);
			// The array is grown to ii_notecount entries and the note stored in the last slot,
			// keeping queue order.
			is_notes[(PBLong)is_notes.Extend((int)((PBLong)ii_notecount))] = note;
			return new PBInt(1);
		}
		#endregion

		#region EventHandling
		[Sybase.PowerBuilder.PBEvent("create")]
		public override void create()
		{
			base.create();
		}
		[Sybase.PowerBuilder.PBEvent("destroy")]
		public override void destroy()
		{
			base.destroy();
		}
		/// <summary>
		/// Sets up the detail DataObject and the "lead" main table name that setprimarykey passes
		/// to the auto-increment call, creates the status log and starts with no recall change
		/// queued.
		/// </summary>
		[Sybase.PowerBuilder.PBEventToken(Sybase.PowerBuilder.PBEventTokens.Constructor)]
		[Sybase.PowerBuilder.PBEvent("constructor")]
		public override PBLong constructor()
		{
			PBLong rtn_code = PBLong.DefaultValue;
			base.constructor();
			ids_data.DataObject = "d_detail_lead";
			is_maintablename = "lead";
			this.in_statuslog = (c__n_intdata_lactnlog)(CreateInstance(typeof(c__n_intdata_lactnlog),new Object[] {}));
			ib_clearrecall = false;
			is_recalluser = "";
			return new PBLong(0);
		}
		#endregion
		/// <summary>
		/// Copies the arguments into an unbounded Any array and passes them to the given data
		/// store's of_saferetrieve_1_1875022546, returning its code.
		/// </summary>
		public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object,PBArray args )
		{
			PBArray argsarray = new PBUnboundedAnyArray();
			argsarray.AssignFrom(args);
		
			PBInt rtn_code = this__object.of_saferetrieve_1_1875022546(argsarray);
			return rtn_code;
				
		}
		#region Constructor
		public c__n_intdata_lead()
		{
			_init();
		}

		/// <summary>
		/// Converts a PBAny to this type. When the value is an unbounded Any array, a new instance
		/// is filled from it and null is returned if filling returns 0 or less; any other value is
		/// cast directly.
		/// </summary>
		public static explicit operator c__n_intdata_lead(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray)
			{
				PBUnboundedAnyArray dynamicArray = (PBUnboundedAnyArray)v.Value;
				c__n_intdata_lead result = new c__n_intdata_lead();
				if ( result.FromUnboundedAnyArray(dynamicArray) > 0 ) 
					return result;
				else
					return null;
			}
			else
				return (c__n_intdata_lead)v.Value; 
		}
		#endregion
	}
	#endregion

