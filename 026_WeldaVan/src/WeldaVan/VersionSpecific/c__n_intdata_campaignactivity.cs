/*
 * Loads and saves a single campaign activity row through ids_data, which the constructor binds to
 * d_detail_campaignactivity with campaignactivity as main table and campaignactivityid as key
 * field. load turns the id into a one-element string argument list and retrieves through the
 * wrapper helper. save calls the base save and turns any row count other than one into -1. When a
 * save succeeds and the row had been NewModified before it, the new id is inserted into
 * dba.campaignactivity_xtra using the datastore's transaction object.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;

	[PBGroup(@"n_intdata_campaignactivity", PBGroupType.FormTabUserType, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, @"dotnetxmlapi")]
	internal partial class c__n_intdata_campaignactivity : c__n_internaldataobj_detail {
		[PBFunction(@"load", new string[] {@"long"}, PBModifier.None, PBFunctionType.User)]
		public virtual PBLong load(PBLong id) {
			var data = this.ids_data;
			// Bounds 1..1 hold the single id. For example, load(42) retrieves with the argument
			// "42".
			var bounds = new PBArray.ArrayBounds(new [] {1, 1}, false);
			var retrieveArgs = new PBBoundedStringArray(bounds, new [] {PBSystemFunctions.String(id)}).ToUnbounded(typeof(PBAny));
			return (PBLong)of_saferetrieve_1_1875022546_1583897533(data, (PBUnboundedAnyArray)retrieveArgs);
		}
		
		[PBFunction(@"save", new string[] {@"boolean"}, PBModifier.None, PBFunctionType.User)]
		public override PBInt save(PBBoolean autocommit) {
			PBInt ll_rows_affected = PBInt.DefaultValue;
			PBLong ll_id = PBLong.DefaultValue;
			PBDWItemStatusValue ied_status = default;

			autocommit = true;
			// The status is read before saving, because the check below needs the pre-save state
			// of row 1.
			ied_status = this.ids_data.GetItemStatus(1, 0, new PBDWBufferValue(PBDWBuffer.Primary));
			ll_rows_affected = base.save(true);
			// Exactly one row must be present. Otherwise the result is -1 even if the base save
			// succeeded.
			if (rowcount() != 1) {
				ll_rows_affected = -1;
			}
			if (ll_rows_affected >= 0) {
				// The key is read from the prefixed column of row 1 after the save has run.
				ll_id = PBSystemFunctions.Long(getitem(1, @"campaignactivity_campaignactivityid"));
				if (ied_status == new PBDWItemStatusValue(PBDWItemStatus.NewModified)) {
					var session = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis;
					// ON EXISTING SKIP leaves an existing campaignactivity_xtra row untouched
					// instead of failing.
					var statement = new DBStatement(new string[] {"insert INTO dba.campaignactivity_xtra (compaignactivityid)ON EXISTING SKIP VALUES (", ")"}, new IPBValue[] {ll_id});
					PBSQL.Insert(session, statement, new IPBValue[] {ll_id}, this.ids_data.itr_object);
				}
			}
			return(PBInt)ll_rows_affected;
		}
		
		[PBEvent(@"create")]
		public override void create() {
			base.create();
		}
		
		[PBEvent(@"destroy")]
		public override void destroy() {
			base.destroy();
		}
		
		[PBEventToken(PBEventTokens.pbm_constructor)]
		[PBEvent(@"constructor")]
		public override PBLong constructor() {
			base.constructor();
			this.ids_data.DataObject = "d_detail_campaignactivity";
			this.is_maintablename = "campaignactivity";
			this.is_primarykeyfield = "campaignactivityid";
			return (PBLong)0;
		}
		
		/// <summary>
		/// Wraps args in a new unbounded any array before calling of_saferetrieve_1_1875022546,
		/// passing its result through.
		/// </summary>
		public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args) {
			PBArray anyArgs = new PBUnboundedAnyArray();
			anyArgs.AssignFrom(args);
			var ret = this__object.of_saferetrieve_1_1875022546(anyArgs);
			return ret;
		}
		
		public c__n_intdata_campaignactivity() : base() { _init(); }
		
		/// <summary>
		/// An unbounded any array becomes a new instance, or null if FromUnboundedAnyArray returns
		/// 0 or less. Other values are cast as they are.
		/// </summary>
		public static explicit operator c__n_intdata_campaignactivity(PBAny v) {
			if (v.Value is PBUnboundedAnyArray arr) {
				var t = new c__n_intdata_campaignactivity();
				if (t.FromUnboundedAnyArray(arr) > 0) { return t; }
				return null;
			}
			return (c__n_intdata_campaignactivity) v.Value;
		}
	}

