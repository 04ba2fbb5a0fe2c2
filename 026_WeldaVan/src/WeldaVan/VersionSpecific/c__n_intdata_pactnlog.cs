/*
 * Detail data object for the pactnlog table. The constructor sets the table name and key field and
 * derives the DataObject name from the table name. setprimarykey writes a key from the
 * application's autoincrement object into the current row, or clears it to null. setproblemstatus
 * loads a problem and records on row 1 its current status as the from-status, together with the
 * new status and the user.
 */
using System;
using Sybase.PowerBuilder;
using PowerBuilder = Sybase.PowerBuilder;

	[PBGroupAttribute("n_intdata_pactnlog", (PBGroupType)2, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intdata_pactnlog : c__n_internaldataobj_detail {

		[PBFunctionAttribute("load", new string[] {"long"}, 0, (PBFunctionType)4)]
		public virtual PBLong load(PBLong id) {
			// The id is passed as a string in a one-element argument array.
			return (PBLong)this.of_saferetrieve_1_1875022546_1583897533(this.ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] {1,1}, false), new PBString[] {PowerBuilder.PBSystemFunctions.String(id)}).ToUnbounded(typeof(PBAny)));
		}


		[PBFunctionAttribute("setprimarykey", new string[] {"boolean"}, (PBModifier)1, (PBFunctionType)4)]
		public override PBInt setprimarykey(PBBoolean state) {
			c__n_autoincrement ln_autoincrement = default(c__n_autoincrement);
			PBLong ll_newkey = PBLong.DefaultValue;
			PBLong ll_rowcount = PBLong.DefaultValue;
			// The key is assigned only when both the table name and the key field are non-empty;
			// otherwise 1 is returned and nothing is changed.
			if((Convert.ToBoolean(this.is_primarykeyfield > "" & this.is_maintablename > ""))) {
				// GetRow gives the current row, not a count, and having no current row returns 0.
				ll_rowcount = this.ids_data.GetRow();
				if((Convert.ToBoolean(ll_rowcount < 1))) {
					return new PBInt(0);
				}
				if ((Convert.ToBoolean(state))) {
					ln_autoincrement = this.getappobj().getautoincrement();
					// The next key is drawn per table name, using the datastore's transaction
					// object passed by reference.
					ll_newkey = ln_autoincrement.of_increment_2_1438818035<c__n_tr>(ref this.ids_data.itr_object, this.is_maintablename);
				} else {
					ll_newkey.SetNull();
				}
				// The column name is table plus key field, for example "pactnlog_pactionno".
				this.setitemnumber(ll_rowcount, this.is_maintablename + "_" + this.is_primarykeyfield, ll_newkey);
				// Returns -1 only when a key was requested but came back null; clearing the key
				// with state false returns 1.
				if((Convert.ToBoolean(PowerBuilder.PBSystemFunctions.IsNull(ll_newkey) & state))) {
					return new PBInt(-1);
				}
				return new PBInt(1);
			}
			return new PBInt(1);
		}


		[PBFunctionAttribute("setproblemstatus", new string[] {"long","long","string","string"}, 0, (PBFunctionType)4)]
		public virtual PBInt setproblemstatus(PBLong row, PBLong probno, PBString statuscode, PBString statusdetailcode) {
			c__n_comdata_problem luo_problem = default(c__n_comdata_problem);
			PBLong ll_rtn = PBLong.DefaultValue;
			// An empty detail code is stored as null rather than as an empty string.
			if((Convert.ToBoolean(PowerBuilder.PBSystemFunctions.Len(statusdetailcode) == 0))) {
				statusdetailcode.SetNull();
			}
			luo_problem = this.getappobj().getobjectfactory().getproblem();
			ll_rtn = luo_problem.load(probno);
			// Any non-negative load result counts as success. The status columns are always
			// written to row 1, and probno is stored as a string.
			if((Convert.ToBoolean(ll_rtn >= 0))) {
				this.setitem(1, "pactnlog_probno", PowerBuilder.PBSystemFunctions.String(probno));
				this.setitem(1, "pactnlog_fromstatus", luo_problem.getitem(1, "problem_probsttscd"));
				this.setitem(1, "pactnlog_tostatus", statuscode);
				this.setitem(1, "pactnlog_tosttsdtl", statusdetailcode);
				this.setitem(1, "pactnlog_user", this.getappobj().getuserid());
				return new PBInt(1);
			}
			return new PBInt(-1);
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
			this.is_maintablename = ("pactnlog");
			this.is_primarykeyfield = ("pactionno");
			// Runs after is_maintablename is set, so that the DataObject becomes
			// "d_detail_pactnlog".
			this.ids_data.DataObject = ("d_detail_") + this.is_maintablename;
			return new PBLong(0);
		}


		public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds __objThis__, PBArray args) {
			PBArray _a = new PBUnboundedAnyArray();
			_a.AssignFrom(args);
			PBInt __ret__ = __objThis__.of_saferetrieve_1_1875022546(_a);
			return __ret__;
		}


		public c__n_intdata_pactnlog() {
			this._init();
		}


		public static explicit operator c__n_intdata_pactnlog(PBAny v) {
			if (v.Value is PBUnboundedAnyArray ) {
				PBUnboundedAnyArray _v = (PBUnboundedAnyArray)(v.Value);
				c__n_intdata_pactnlog _c = new c__n_intdata_pactnlog();
				if (_c.FromUnboundedAnyArray(_v) > 0)
					return _c;
				else
					return null;
			}
			return (c__n_intdata_pactnlog) (v.Value);
		}
	}


