/*
 * Manages one division record and the notes queued for it. The division row lives in the inherited
 * datastore, and addnote collects note strings in memory. save first writes the division row
 * through the base save. For a row that was new, it adds a division_xtra row keyed by the division
 * number. It then writes each queued note through its own notepad object and finally commits, or
 * rolls back on failure. load, new and cleardata empty the note queue so notes never carry over to
 * another record, and setprimarykey fills the division number from the shared auto-increment
 * source.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Inet;
using Sybase.PowerBuilder.RichTextEdit;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.WinWebDataWindowCommon;

	[Sybase.PowerBuilder.PBGroupAttribute("n_intdata_division", Sybase.PowerBuilder.PBGroupType.ExpressionService, "", "PL\\intnlOBJ.PBL", null, "dotnetxmlapi")]
	class c__n_intdata_division : c__n_internaldataobj_detail
	{
		/// <summary>
		/// Notes waiting to be written; they go to the notepad table only inside save, and the list
		/// is emptied after a successful save.
		/// </summary>
		[PBVariableAttribute(Sybase.PowerBuilder.VariableTypeKind.instance, "is_notes", null, "n_intdata_division", null, null, Sybase.PowerBuilder.PBModifier.Protected, "")]
		[Sybase.PowerBuilder.PBArrayAttribute(typeof(Sybase.PowerBuilder.PBString))]
		protected Sybase.PowerBuilder.PBArray is_notes = new Sybase.PowerBuilder.PBUnboundedStringArray();
		/// <summary>
		/// Number of queued notes; addnote uses it as the next array index, so it must be reset
		/// together with is_notes to restart numbering at 1.
		/// </summary>
		[PBVariableAttribute(Sybase.PowerBuilder.VariableTypeKind.instance, "ii_notecount", null, "n_intdata_division", 0, typeof(Sybase.PowerBuilder.PBInt), Sybase.PowerBuilder.PBModifier.Protected, "= 0")]
		protected Sybase.PowerBuilder.PBInt ii_notecount = new Sybase.PowerBuilder.PBInt(0);

		[PBFunctionAttribute("load", new string[] {"long"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.InstanceFunction)]
		public virtual Sybase.PowerBuilder.PBLong load(Sybase.PowerBuilder.PBLong id)
		{
			Sybase.PowerBuilder.PBLong l_ret;
			//
			is_notes.AssignFrom(new PBUnboundedStringArray());
			ii_notecount = 0;
			// The id travels as a one-element string argument list, e.g. id 42 becomes {"42"},
			// through the wrapper into the datastore's safe retrieve; that call's result is
			// returned unchanged.
			l_ret = (Sybase.PowerBuilder.PBLong)of_saferetrieve_1_1875022546_1583897533(this.ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] {1, 1}, false), new PBString[] { Sybase.PowerBuilder.PBSystemFunctions.String((PBAny)id) }).ToUnbounded(typeof(PBAny)));
			return (Sybase.PowerBuilder.PBLong)l_ret;
		}

		/// <summary>
		/// Fills division_divno in row 1 with the next number from the application's auto-increment
		/// source for is_maintablename, or with null when state is false. Returns 0 when there is
		/// no current row, -1 when a number was asked for but came back null, and otherwise 1.
		/// </summary>
		[PBFunctionAttribute("setprimarykey", new string[] {"boolean"}, Sybase.PowerBuilder.PBModifier.Protected, Sybase.PowerBuilder.PBFunctionType.InstanceFunction)]
		public override Sybase.PowerBuilder.PBInt setprimarykey(Sybase.PowerBuilder.PBBoolean state)
		{
			Sybase.PowerBuilder.PBLong ll_divno;
			Sybase.PowerBuilder.PBLong ll_rows;
			c__n_autoincrement lnv_autoincrement;
			//
			lnv_autoincrement=null;
			ll_divno = PBLong.DefaultValue;
			ll_rows = PBLong.DefaultValue;
			// GetRow reports the current row; 0 means there is none, and nothing is written.
			ll_rows = this.ids_data.GetRow();
			if ((long)ll_rows < (int)1)
			{
				return new PBInt(0);
			}
			if ((bool)state)
			{
				lnv_autoincrement=getappobj().getautoincrement();
				ll_divno=lnv_autoincrement.of_increment_2_1438818035<c__n_tr>(ref this.ids_data.itr_object, this.is_maintablename);
			}
			else
			{
				ll_divno.SetNull();
			}
			((Sybase.PowerBuilder.PBExtObject)this.ids_data.Object)[new Sybase.PowerBuilder.PBString("division_divno"), new Sybase.PowerBuilder.PBUInt(1), new Sybase.PowerBuilder.PBUnboundedLongArray(new Sybase.PowerBuilder.PBLong[] { new Sybase.PowerBuilder.PBLong(1) })] = (Sybase.PowerBuilder.PBAny)ll_divno;
			//
			if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.IsNull((Sybase.PowerBuilder.PBAny)ll_divno) & state))
			{
				// A null key only counts as failure when one was requested; clearing the key with
				// state false still returns 1.
				return new Sybase.PowerBuilder.PBInt(-1);
			}
			return new Sybase.PowerBuilder.PBInt(1);
		}
		[PBFunctionAttribute("save", new string[] {"boolean"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.InstanceFunction)]
		public override Sybase.PowerBuilder.PBInt save(Sybase.PowerBuilder.PBBoolean autocommit)
		{
			Sybase.PowerBuilder.PBInt l_ret;
			Sybase.PowerBuilder.PBLong ll_divno;
			Sybase.PowerBuilder.PBDWItemStatusValue lenm_dwitemstatus;
			Sybase.PowerBuilder.PBString ls_userid;
			Sybase.PowerBuilder.PBInt li_x;
			Sybase.PowerBuilder.PBInt ll_newrow;
			c__n_intdata_notepad lnv_notepad;
			//
			lnv_notepad=null;
			ls_userid = PBString.DefaultValue;
			lenm_dwitemstatus = new PBDWItemStatusValue();
			ll_divno = PBLong.DefaultValue;
			li_x = PBInt.DefaultValue;
			ll_newrow = PBInt.DefaultValue;
			// The argument is replaced with true here, so the commit or rollback at the end always
			// runs whatever the caller passed.
			autocommit = true;
			// Remember the status of the datastore buffer
			lenm_dwitemstatus = this.ids_data.GetItemStatus(1, 0, Sybase.PowerBuilder.PBDWBuffer.Primary);
			// Save the datastore row
			l_ret = base.save(true);
			// Anything other than exactly one row after the base save is treated as failure, which
			// skips division_xtra and the notes and leads to the rollback below.
			if (this.rowcount()!= (int)1)
			{
				l_ret = -1;
			}
			if (l_ret >= (Sybase.PowerBuilder.PBLong)0)
			{
				// get divno
				ll_divno = (Sybase.PowerBuilder.PBSystemFunctions.Long(this.getitem((Sybase.PowerBuilder.PBLong)1,"division_divno")));
			}
			// Update the division_xtra table if saved new, needed by division select reports
			if (l_ret>=(Sybase.PowerBuilder.PBLong)0 && ( lenm_dwitemstatus==Sybase.PowerBuilder.PBDWItemStatus.NewModified))
			{
				// Uses the item status captured before the base save, because saving changes it;
				// only a row that was NewModified beforehand gets its division_xtra row, with the
				// division number bound as the one value.
				Sybase.PowerBuilder.DB.PBSQL.Insert(((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new String[] { ("insert INTO dba.division_xtra (divno)" + "ON EXISTING SKIP"+" VALUES (" ), ")" }, new IPBValue[] { ll_divno }), new IPBValue[] { ll_divno }, ids_data.itr_object );
			}
			
			// user logged in's user id
			ls_userid = getappobj().getuserid();
			//
			// user entered notes
			if (l_ret >= (Sybase.PowerBuilder.PBLong)0)
			{
				// do the insert of notes if there are any
				for (li_x = 1; (bool)(li_x <= (Sybase.PowerBuilder.PBInt)Sybase.PowerBuilder.PBSystemFunctions.UpperBound((Sybase.PowerBuilder.PBAny)is_notes)); li_x += 1)
				{
					// Each note gets a fresh notepad object, so every note becomes its own row and
					// its own save call.
					lnv_notepad = (c__n_intdata_notepad)CreateInstance(typeof(c__n_intdata_notepad), new object[0]);
					// create a new row in the datastore for notes
					ll_newrow = lnv_notepad.@new();
					// set the user id
					lnv_notepad.setitem((Sybase.PowerBuilder.PBLong)ll_newrow, "notepad_usercode", ls_userid);
					// The division number is stored twice, as the numeric divno and, with object
					// type "division", as the string object id.
					lnv_notepad.setitemnumber((Sybase.PowerBuilder.PBLong)ll_newrow, "notepad_divno", (Sybase.PowerBuilder.PBDouble)ll_divno);
					lnv_notepad.setitem((Sybase.PowerBuilder.PBLong)ll_newrow, "notepad_objecttype", "division");
					lnv_notepad.setitem((Sybase.PowerBuilder.PBLong)ll_newrow, "notepad_objectid", Sybase.PowerBuilder.PBSystemFunctions.String((Sybase.PowerBuilder.PBAny)ll_divno));
					// set note text
					lnv_notepad.setitem((Sybase.PowerBuilder.PBLong)ll_newrow, "notepad_notetext", (Sybase.PowerBuilder.PBString)is_notes[(Sybase.PowerBuilder.PBLong)li_x]);
					// always use the current date as the note is only added to the database at time of a save
					lnv_notepad.setitemdatetime((Sybase.PowerBuilder.PBLong)ll_newrow, "notepad_notedatetime", Sybase.PowerBuilder.PBSystemFunctions.DateTime((Sybase.PowerBuilder.PBAny)Sybase.PowerBuilder.PBSystemFunctions.Today()));
					// update the database
					l_ret = lnv_notepad.save(true);
					// The first failing note save ends the loop; the negative l_ret then causes
					// the rollback, and the queue is kept because it is only emptied on success.
					if (l_ret < (Sybase.PowerBuilder.PBLong)0)
					{
						break;
					}
				}
			}
			
			// Reached with a non-negative l_ret only if the division save, the row count check and
			// every note save succeeded.
			if (l_ret >= (Sybase.PowerBuilder.PBLong)0)
			{
				// Commit
				if ((bool)autocommit)
				{
					ids_data.itr_object.of_commit();
				}
				// the pending notes are now saved
				is_notes.AssignFrom(new PBUnboundedStringArray());
				// Emptying the queue here keeps a second save from inserting the same notes again.
				ii_notecount = 0;
			}
			else if ((bool)autocommit)
			{
				// Rollback
				ids_data.itr_object.of_rollback();
			}
			// The result is the base save result, or the last note save result when there were
			// notes.
			return (Sybase.PowerBuilder.PBInt)l_ret;
		}
		/// <summary>
		/// Queues a note for the next save. Empty text stores nothing and returns 0; any other text
		/// gets CR LF appended, e.g. "abc" becomes "abc" followed by characters 13 and 10, and 1 is
		/// returned.
		/// </summary>
		[PBFunctionAttribute("addnote", new string[] {"string"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.InstanceFunction)]
		public virtual Sybase.PowerBuilder.PBInt addnote(Sybase.PowerBuilder.PBString note)
		{
			// add a note to the unsaved data
			if (note > "")
			{
				// add a carriage return line feed to the note
				note = note + (Sybase.PowerBuilder.PBString)Sybase.PowerBuilder.PBSystemFunctions.Char(13) + (Sybase.PowerBuilder.PBString)Sybase.PowerBuilder.PBSystemFunctions.Char(10);
				ii_notecount += 1;
				// The count is raised first, so Extend grows the array to that size and the note
				// lands at that index; the first note goes to index 1.
				is_notes[is_notes.Extend((int)ii_notecount)] = note;
				return new Sybase.PowerBuilder.PBInt(1);
			}
			// else noting to add
			return new Sybase.PowerBuilder.PBInt(0);
		}
		[PBFunctionAttribute("getnotepad", new string[] {}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.InstanceFunction)]
		public virtual Sybase.PowerBuilder.PBString getnotepad()
		{
			// Returns a fixed message rather than any note text.
			return new Sybase.PowerBuilder.PBString("ONLY IMPLEMENTED IN VERSIONLESS WRAPPER");
		}
		[PBFunctionAttribute("cleardata", new string[] {}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.InstanceFunction)]
		public override Sybase.PowerBuilder.PBInt cleardata()
		{
			// clear the unsaved notes on cleardata
			is_notes.AssignFrom(new PBUnboundedStringArray());
			ii_notecount = 0;
			return base.cleardata();
		}
		[PBFunctionAttribute("new", new string[] {}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.InstanceFunction)]
		public override Sybase.PowerBuilder.PBInt @new()
		{
			// clear the unsaved notes on new
			// as otherwise the old notes will still be added to the notepad table
			is_notes.AssignFrom(new PBUnboundedStringArray());
			ii_notecount = 0;
			//
			return base.@new();
		}
		[PBEventAttribute("create")]
		public override void create()
		{
			base.create();
		}
		[PBEventAttribute("destroy")]
		public override void destroy()
		{
			base.destroy();
		}
		[PBEventAttribute("constructor"), PBEventTokenAttribute(Sybase.PowerBuilder.PBEventTokens.autocreate)]
		public override Sybase.PowerBuilder.PBLong constructor()
		{
			//
			base.constructor();
			// Set after the base constructor runs; is_maintablename is also the key that
			// setprimarykey passes to the auto-increment source.
			ids_data.DataObject = "d_detail_division";
			is_maintablename = "division";
			return new Sybase.PowerBuilder.PBLong(0);
		}
		//***********************************************
		//		GENERATED FUNCTION WRAPPERS
		//***********************************************
		public Sybase.PowerBuilder.PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, 
		 Sybase.PowerBuilder.PBArray args)
		{
			// Copies the string arguments into an any array, because the datastore's safe retrieve
			// takes that array type.
			Sybase.PowerBuilder.PBArray lo_args;
			Sybase.PowerBuilder.PBInt lr_args;
			lo_args = new Sybase.PowerBuilder.PBUnboundedAnyArray();
			lo_args.AssignFrom(args);
			lr_args = this__object.of_saferetrieve_1_1875022546((Sybase.PowerBuilder.PBArray)lo_args);
			return lr_args;
		}
		//***********************************************
		//		CASTING OPERATORS
		//***********************************************
		public c__n_intdata_division() {_init();}
		/// <summary>
		/// An unbounded any array builds a new instance from its contents, giving null when
		/// FromUnboundedAnyArray does not return a positive value; any other value is cast
		/// directly.
		/// </summary>
		public static explicit operator c__n_intdata_division(Sybase.PowerBuilder.PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray)
			{
				PBUnboundedAnyArray combinedArgsArray = (PBUnboundedAnyArray)v.Value;
				c__n_intdata_division ret = new c__n_intdata_division();
				if( ret.FromUnboundedAnyArray(combinedArgsArray) > 0)
					return ret;
				else
					return null;
			}
			else
				return (c__n_intdata_division) v.Value;
		}
	}

