/*
 * Detail data object for the notepad table. The constructor binds ids_data to d_detail_notepad and
 * names the table and key field, so it must run before load or save. load retrieves the row
 * matching an id. save fills defaults on a newly inserted first row: note time, division and user
 * code. It then hands off to the base save, and returns -1 early when it cannot resolve a
 * division.
 */
using System;
using Sybase.PowerBuilder;
using PowerBuilder = Sybase.PowerBuilder;

	[PBGroupAttribute("n_intdata_notepad", (PBGroupType)2, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intdata_notepad : c__n_internaldataobj_detail {

		[PBFunctionAttribute("load", new string[] {"long"}, 0, (PBFunctionType)4)]
		public virtual PBLong load(PBLong id) {
			// The id is turned into a string and wrapped as the only element of a one-element
			// argument array. The retrieve result is returned as a long.
			return (PBLong)this.of_saferetrieve_1_1875022546_1583897533(this.ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] {1,1}, false), new PBString[] {PowerBuilder.PBSystemFunctions.String(id)}).ToUnbounded(typeof(PBAny)));
		}


		[PBFunctionAttribute("save", new string[] {"boolean"}, 0, (PBFunctionType)4)]
		public override PBInt save(PBBoolean autocommit) {
			PBLong ll_notedivno = PBLong.DefaultValue;
			PBDateTime ldt_notedatetime = PBDateTime.DefaultValue;
			PBLong ll_divno = PBLong.DefaultValue;
			PBLong ll_notecontno = PBLong.DefaultValue;
			PBString lstr_user = PBString.DefaultValue;
			// An empty datastore returns -1 without ever reaching the base save.
			ll_notedivno = this.ids_data.RowCount();
			if((Convert.ToBoolean(ll_notedivno < 1))) {
				return new PBInt(-1);
			}
			// Defaults are filled only when row 1 of the primary buffer is NewModified, that is,
			// inserted and edited. Existing rows go straight to the base save unchanged.
			if((Convert.ToBoolean(this.ids_data.GetItemStatus((PBLong)1, new PBInt(0), new PBDWBufferValue(PBDWBuffer.Primary)) == new PBDWItemStatusValue(PBDWItemStatus.NewModified)))) {
				ldt_notedatetime = this.ids_data.GetItemDateTime((PBLong)1, "notepad_notedatetime");
				if((Convert.ToBoolean(PowerBuilder.PBSystemFunctions.IsNull(ldt_notedatetime)))) {
					// A null note time is replaced with the current date and time and written back
					// to the row.
					ldt_notedatetime = PowerBuilder.PBSystemFunctions.DateTime(PowerBuilder.PBSystemFunctions.Today(), PowerBuilder.PBSystemFunctions.Now());
					this.ids_data.SetItem((PBLong)1, "notepad_notedatetime", ldt_notedatetime);
				}
				ll_divno = (PBLong)(this.ids_data.GetItemNumber((PBLong)1, "notepad_divno"));
				// A division of null or 0 is resolved from the note's contact. Without a contact
				// number there is nothing to look it up from, so the save fails.
				if((Convert.ToBoolean(PowerBuilder.PBSystemFunctions.IsNull(ll_divno) | ll_divno == 0))) {
					ll_notecontno = (PBLong)(this.ids_data.GetItemNumber((PBLong)1, "notepad_contno"));
					if((Convert.ToBoolean(PowerBuilder.PBSystemFunctions.IsNull(ll_notecontno) | ll_notecontno == 0))) {
						return new PBInt(-1);
					}
					IPBValue[] lv_output = new IPBValue[] {ll_divno};
					// The contact's divno is selected through the datastore's own transaction
					// object, and the single result is written into lv_output.
					PowerBuilder.DB.PBSQL.Select(((PBSessionBase)(PowerBuilder.Win.PBSession.CurrentSession)).RTThis, new PowerBuilder.DB.DBStatement(new PowerBuilder.DB.DBStatement(new string[] {"select divno  from dba.contact where contno = ", " "}, new IPBValue[] {ll_notecontno}), new PowerBuilder.DB.DBOutputVarInfo[] {new PowerBuilder.DB.DBOutputVarInfo(false)}), new IPBValue[] {ll_notecontno}, lv_output, new PowerBuilder.PBDataType[] {(PowerBuilder.PBDataType)8}, ids_data.itr_object);
					ll_divno = (PBLong)lv_output[0];
					// A missing or non-positive division from the lookup aborts with -1 before
					// anything is saved.
					if((Convert.ToBoolean(PowerBuilder.PBSystemFunctions.IsNull(ll_divno) | ll_divno < 1))) {
						return new PBInt(-1);
					}
					this.ids_data.SetItem((PBLong)(1), "notepad_divno", ll_divno);
				}
				lstr_user = this.ids_data.GetItemString((PBLong)1, "notepad_usercode");
				// A blank user code takes the upper-cased current user id, but only if it is at
				// most 3 characters long. For example "abc" is stored as "ABC", while "abcd"
				// leaves the field blank and the save still proceeds.
				if((Convert.ToBoolean(PowerBuilder.PBSystemFunctions.IsNull(lstr_user) | PowerBuilder.PBSystemFunctions.Trim(lstr_user) == ""))) {
					lstr_user = PowerBuilder.PBSystemFunctions.Upper(this.getappobj().getuserid());
					if((Convert.ToBoolean(PowerBuilder.PBSystemFunctions.Len(lstr_user) <= 3))) {
						this.ids_data.SetItem((PBLong)1, "notepad_usercode", lstr_user);
					}
				}
			}
			return base.save(autocommit);
		}


		[PBEventAttribute("create")]
		public override void create() {
			base.create();
		}


		[PBEventAttribute("destroy")]
		public override void destroy() {
			base.destroy();
		}


		[PBEventTokenAttribute(PBEventTokens.INCLUDEINCONSTRUCTORGENERATION)]
		[PBEventAttribute("constructor")]
		public override PBLong constructor() {
			base.constructor();
			this.ids_data.DataObject = ("d_detail_notepad");
			this.is_maintablename = ("notepad");
			this.is_primarykeyfield = ("noteid");
			return new PBLong(0);
		}


		/// <summary>
		/// Copies the arguments into an unbounded any array and retrieves ids_data through
		/// of_saferetrieve_1_1875022546, returning its result.
		/// </summary>
		public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds __objThis__, PBArray args) {
			PBArray _a = new PBUnboundedAnyArray();
			_a.AssignFrom(args);
			PBInt __ret__ = __objThis__.of_saferetrieve_1_1875022546(_a);
			return __ret__;
		}


		public c__n_intdata_notepad() {
			this._init();
		}


		/// <summary>
		/// A PBAny holding an unbounded any array yields a new instance filled from it, or null
		/// when that fill returns 0 or less. Any other value is cast directly.
		/// </summary>
		public static explicit operator c__n_intdata_notepad(PBAny v) {
			if (v.Value is PBUnboundedAnyArray ) {
				PBUnboundedAnyArray _v = (PBUnboundedAnyArray)(v.Value);
				c__n_intdata_notepad _c = new c__n_intdata_notepad();
				if (_c.FromUnboundedAnyArray(_v) > 0)
					return _c;
				else
					return null;
			}
			return (c__n_intdata_notepad) (v.Value);
		}
	}


