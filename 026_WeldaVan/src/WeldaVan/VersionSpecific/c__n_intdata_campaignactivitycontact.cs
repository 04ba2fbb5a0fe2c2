/*
 * Retrieves a campaign activity contact row through ids_data, which the constructor binds to
 * d_detail_campaignactivitycontact with campaignactivitycontact as main table. Unlike single-id
 * loaders, load takes two ids and passes both as string retrieve arguments through the wrapper
 * helper. The class defines no save of its own, so saving uses the inherited behaviour.
 */
using System;
using Sybase.PowerBuilder;

	[PBGroup(@"n_intdata_campaignactivitycontact", PBGroupType.FormTabUserType, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, @"dotnetxmlapi")]
	internal partial class c__n_intdata_campaignactivitycontact : c__n_internaldataobj_detail {
		[PBFunction(@"load", new string[] {@"long", @"long"}, PBModifier.None, PBFunctionType.User)]
		public virtual PBLong load(PBLong campaignactivityid, PBLong contactid) {
			var data = this.ids_data;
			// Bounds 1..2 keep the argument order. For example, load(7, 31) retrieves with {"7",
			// "31"}.
			var bounds = new PBArray.ArrayBounds(new [] {1, 2}, false);
			var retrieveArgs = new PBBoundedStringArray(bounds, new [] {PBSystemFunctions.String(campaignactivityid), PBSystemFunctions.String(contactid)}).ToUnbounded(typeof(PBAny));
			return (PBLong)of_saferetrieve_1_1875022546_1583897533(data, (PBUnboundedAnyArray)retrieveArgs);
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
			this.ids_data.DataObject = "d_detail_campaignactivitycontact";
			this.is_maintablename = "campaignactivitycontact";
			// No single primary key field is named for this table.
			this.is_primarykeyfield = "";
			return (PBLong)0;
		}
		
		/// <summary>
		/// Copies args into an unbounded any array and returns the result of
		/// of_saferetrieve_1_1875022546.
		/// </summary>
		public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args) {
			PBArray anyArgs = new PBUnboundedAnyArray();
			anyArgs.AssignFrom(args);
			var ret = this__object.of_saferetrieve_1_1875022546(anyArgs);
			return ret;
		}
		
		public c__n_intdata_campaignactivitycontact() : base() { _init(); }
		
		/// <summary>
		/// An unbounded any array is unpacked into a new instance, or gives null when unpacking
		/// returns 0 or less. Other values are cast directly.
		/// </summary>
		public static explicit operator c__n_intdata_campaignactivitycontact(PBAny v) {
			if (v.Value is PBUnboundedAnyArray arr) {
				var t = new c__n_intdata_campaignactivitycontact();
				if (t.FromUnboundedAnyArray(arr) > 0) { return t; }
				return null;
			}
			return (c__n_intdata_campaignactivitycontact) v.Value;
		}
	}

