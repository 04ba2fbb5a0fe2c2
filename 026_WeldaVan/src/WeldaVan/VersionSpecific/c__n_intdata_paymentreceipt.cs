/*
 * Detail data object for the paymentreceipt table. The constructor binds ids_data to
 * d_detail_paymentreceipt with paymentid as its key field. load retrieves a receipt by passing the
 * payment id as a long argument, through a helper that copies the arguments into an unbounded any
 * array. An explicit conversion rebuilds an instance from a PBAny.
 */
using Sybase.PowerBuilder;

	[PBGroupAttribute("n_intdata_paymentreceipt", (PBGroupType)2, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intdata_paymentreceipt : c__n_internaldataobj_detail {

		[PBFunctionAttribute("load", new string[] {"long"}, 0, (PBFunctionType)4)]
		public virtual PBLong load(PBLong paymentid) {
			// The payment id keeps its long type inside the one-element argument array; it is not
			// converted to a string.
			return (PBLong)this.of_saferetrieve_1_1875022546_1390584316(this.ids_data, new PBBoundedLongArray(new PBArray.ArrayBounds(new int[] {1,1}, false), new PBLong[] {paymentid}).ToUnbounded(typeof(PBAny)));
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
			this.ids_data.DataObject = ("d_detail_paymentreceipt");
			this.is_maintablename = ("paymentreceipt");
			this.is_primarykeyfield = ("paymentid");
			return new PBLong(0);
		}


		/// <summary>
		/// Copies the arguments into an unbounded any array and returns the result of
		/// of_saferetrieve_1_1875022546 on the given datastore.
		/// </summary>
		public PBInt of_saferetrieve_1_1875022546_1390584316(c__n_ds __objThis__, PBArray args) {
			PBArray _a = new PBUnboundedAnyArray();
			_a.AssignFrom(args);
			PBInt __ret__ = __objThis__.of_saferetrieve_1_1875022546(_a);
			return __ret__;
		}


		public c__n_intdata_paymentreceipt() {
			this._init();
		}


		/// <summary>
		/// Returns null when filling a new instance from an unbounded any array returns 0 or less;
		/// other values are cast directly.
		/// </summary>
		public static explicit operator c__n_intdata_paymentreceipt(PBAny v) {
			if (v.Value is PBUnboundedAnyArray ) {
				PBUnboundedAnyArray _v = (PBUnboundedAnyArray)(v.Value);
				c__n_intdata_paymentreceipt _c = new c__n_intdata_paymentreceipt();
				if (_c.FromUnboundedAnyArray(_v) > 0)
					return _c;
				else
					return null;
			}
			return (c__n_intdata_paymentreceipt) (v.Value);
		}
	}


