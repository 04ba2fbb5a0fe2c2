/*
 * Loads and saves a single campaign row through the inherited datastore ids_data, which the
 * constructor binds to d_detail_campaign with campaign as main table and campaignid as key field.
 * load sends the id as a one-element string argument list through the helper into the datastore's
 * of_saferetrieve_1_1875022546. save hands off to the base save and counts anything other than one
 * row as failure. After a successful save of a new row, it inserts the matching id into
 * dba.campaign_xtra on the same transaction object.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;

	[PBGroup(@"n_intdata_campaign", PBGroupType.FormTabUserType, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, @"dotnetxmlapi")]
	internal partial class c__n_intdata_campaign : c__n_internaldataobj_detail {
		[PBFunction(@"load", new string[] {@"long"}, PBModifier.None, PBFunctionType.User)]
		public virtual PBLong load(PBLong id) {
			var data = this.ids_data;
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
			// Row 1's status is captured before base.save, so the check further down sees the
			// status as it was before saving.
			ied_status = this.ids_data.GetItemStatus(1, 0, new PBDWBufferValue(PBDWBuffer.Primary));
			ll_rows_affected = base.save(true);
			// A success from the base save still becomes -1 when there are zero or several rows,
			// which also skips the extra-table insert.
			if (rowcount() != 1) {
				ll_rows_affected = -1;
			}
			if (ll_rows_affected >= 0) {
				// The id is read back from row 1 after the save, using the table-prefixed column
				// name.
				ll_id = PBSystemFunctions.Long(getitem(1, @"campaign_campaignid"));
				if (ied_status == new PBDWItemStatusValue(PBDWItemStatus.NewModified)) {
					var session = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis;
					// ON EXISTING SKIP makes the insert do nothing when a campaign_xtra row with
					// this id already exists.
					var statement = new DBStatement(new string[] {"insert INTO dba.campaign_xtra (compaignid)ON EXISTING SKIP VALUES (", ")"}, new IPBValue[] {ll_id});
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
			this.ids_data.DataObject = "d_detail_campaign";
			this.is_maintablename = "campaign";
			this.is_primarykeyfield = "campaignid";
			return (PBLong)0;
		}
		
		/// <summary>
		/// Copies args into a fresh unbounded any array, then returns the datastore's retrieve
		/// result unchanged.
		/// </summary>
		public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args) {
			PBArray anyArgs = new PBUnboundedAnyArray();
			anyArgs.AssignFrom(args);
			var ret = this__object.of_saferetrieve_1_1875022546(anyArgs);
			return ret;
		}
		
		public c__n_intdata_campaign() : base() { _init(); }
		
		/// <summary>
		/// An unbounded any array is unpacked into a new instance, giving null when
		/// FromUnboundedAnyArray returns 0 or less. Any other value is cast directly.
		/// </summary>
		public static explicit operator c__n_intdata_campaign(PBAny v) {
			if (v.Value is PBUnboundedAnyArray arr) {
				var t = new c__n_intdata_campaign();
				if (t.FromUnboundedAnyArray(arr) > 0) { return t; }
				return null;
			}
			return (c__n_intdata_campaign) v.Value;
		}
	}

