/*
 * Detail objects of this kind build their datastore at run time from select * on dba.<main table>
 * instead of using a fixed data object. setconnection generates that syntax, prefixes every column
 * name with the table name, and sets key-only updates before handing over to the base. save
 * validates the data, turns a NewModified first row into DataModified and calls overrideinsert,
 * then runs pfc_update. It commits when the result is 1 and rolls back otherwise. load and
 * overrideinsert return -1 here, and subclasses can override them.
 */
using System.Runtime.InteropServices;
using Sybase.PowerBuilder;

	[PBGroup(@"n_internaldataobj_detail_xtra", PBGroupType.FormTabUserType, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, @"dotnetxmlapi")]
	internal partial class c__n_internaldataobj_detail_xtra : c__n_internaldataobj_detail {
		[PBFunction(@"setconnection", new string[] {@"n_tr"}, PBModifier.None, PBFunctionType.User)]
		public override PBInt setconnection(c__n_tr ao_transobject) {
			PBString ls_errors = PBString.DefaultValue;
			PBString ls_syntax = PBString.DefaultValue;
			PBString ls_new_syntax = PBString.DefaultValue;
			PBString ls_sqlselect = PBString.DefaultValue;
			PBInt li_ret = (PBInt)0;
			
			var lnv_string = (c__n_cst_string)((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));
			ls_sqlselect = @"select * from dba." + this.is_maintablename;
			// When SyntaxFromSQL reports any error text, the datastore is left as it was and -1 is
			// returned.
			ls_syntax = ao_transobject.SyntaxFromSQL(ls_sqlselect, "", ref ls_errors);
			if (ls_errors == @"") {
				// Each " name=" becomes " name=<table>_". For example, column id in table t
				// becomes t_id, the same prefixed style the detail classes use with getitem.
				ls_new_syntax = lnv_string.of_globalreplace(ls_syntax, @" name=", @" name=" + this.is_maintablename + @"_");
				this.ids_data.Create(ls_new_syntax, ref ls_errors);
				// UpdateKeyInPlace lets key columns be updated in place, and UpdateWhere=0 builds
				// the WHERE clause from key columns only.
				this.ids_data.Modify(@"DataWindow.Table.UpdateKeyInPlace='Yes'");
				this.ids_data.Modify(@"DataWindow.Table.UpdateWhere=0");
				li_ret = base.setconnection(ao_transobject);
			}
			else {
				li_ret = -1;
			}
			return li_ret;
		}
		
		[PBFunction(@"load", new string[] {@"long"}, PBModifier.None, PBFunctionType.User)]
		public virtual PBLong load(PBLong id) {
			// Returns -1 here, so a caller can tell that nothing was retrieved unless a subclass
			// overrides this.
			return (PBLong)(-1);
		}
		
		[PBFunction(@"setprimarykey", new string[] {@"boolean"}, PBModifier.Protected, PBFunctionType.User)]
		public override PBInt setprimarykey(PBBoolean state) {
			// Override and do not set the key
			return (PBInt)1;
		}
		
		[PBFunction(@"setnewmodified", new string[] {}, PBModifier.None, PBFunctionType.User)]
		public virtual PBInt setnewmodified() {
			// Marks row 1 as NewModified so that save later takes the new-row branch.
			return this.ids_data.SetItemStatus(1, 0, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NewModified));
		}
		
		[PBFunction(@"save", new string[] {@"boolean"}, PBModifier.None, PBFunctionType.User)]
		public override PBInt save(PBBoolean autocommit) {
			PBLong ll_rows = PBLong.DefaultValue;
			PBLong ll_ret = PBLong.DefaultValue;
			PBLong ll_col = PBLong.DefaultValue;
			PBLong ll_cols = PBLong.DefaultValue;
			
			ll_rows = rowcount();
			// With no rows there is nothing to save, so -1 is returned before validation.
			if (ll_rows < 1) {
				return -1;
			}
			ll_ret = validatedata();
			// A validatedata result below 1 is returned as it is, with neither commit nor
			// rollback.
			if (ll_ret < 1) {
				return (PBInt)ll_ret;
			}
			// A NewModified row is switched to DataModified, so pfc_update issues an UPDATE rather
			// than an INSERT for it.
			if (this.ids_data.GetItemStatus(1, 0, new PBDWBufferValue(PBDWBuffer.Primary)) == new PBDWItemStatusValue(PBDWItemStatus.NewModified)) {
				ll_cols = PBSystemFunctions.Long(this.ids_data.Describe(@"DataWindow.Column.Count"));
				for (ll_col = 1; ll_col <= ll_cols; ll_col = ll_col + 1) {
					if (this.ids_data.GetItemStatus(1, (PBInt)ll_col, new PBDWBufferValue(PBDWBuffer.Primary)) == new PBDWItemStatusValue(PBDWItemStatus.DataModified)) {
						this.ids_data.SetItemStatus(1, (PBInt)ll_col, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.DataModified));
					}}
				// ll_ret takes the SetItemStatus result, so a failed status change skips
				// pfc_update and ends in rollback.
				ll_ret = this.ids_data.SetItemStatus(1, 0, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.DataModified));
				this.ids_data.Modify(@"DataWindow.Table.UpdateWhere=0");
				// The return value of overrideinsert is not used.
				overrideinsert();
			}
			if (ll_ret == 1) {
				// Save the rest of the modified columns
				ll_ret = this.ids_data.pfc_update(true, true);
			}
			// Only a result of exactly 1 commits. Any other value, including a pfc_update failure,
			// rolls back.
			if (ll_ret == 1) {
				this.ids_data.itr_object.of_commit();
			}
			else {
				this.ids_data.itr_object.of_rollback();
			}
			return (PBInt)ll_ret;
		}
		
		[PBFunction(@"overrideinsert", new string[] {}, PBModifier.None, PBFunctionType.User)]
		public virtual PBLong overrideinsert() {
			// The base version returns -1, and save ignores this value.
			return (PBLong)(-1);
		}
		
		[PBEvent(@"create")]
		public override void create() {
			base.create();
		}
		
		[PBEvent(@"destroy")]
		public override void destroy() {
			base.destroy();
		}
		public c__n_internaldataobj_detail_xtra() : base() { _init(); }
		
		/// <summary>
		/// An unbounded any array is unpacked into a new instance, or gives null when unpacking
		/// returns 0 or less. Any other value is cast directly.
		/// </summary>
		public static explicit operator c__n_internaldataobj_detail_xtra(PBAny v) {
			if (v.Value is PBUnboundedAnyArray arr) {
				var t = new c__n_internaldataobj_detail_xtra();
				if (t.FromUnboundedAnyArray(arr) > 0) { return t; }
				return null;
			}
			return (c__n_internaldataobj_detail_xtra) v.Value;
		}
	}

