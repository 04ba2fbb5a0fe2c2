/*
 * Configures a list data object for the addphone table. Its constructor event records the main
 * table name and derives the DataObject name from it, and every other behaviour comes from
 * c__n_internaldataobj_list.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
	[PBGroup("n_intlist_addphone", PBGroupType.CLASS_C_sp, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_intlist_addphone : c__n_internaldataobj_list
	{
		[PBEvent("create")]
		public override void create()
		{
			base.create();
		}

		[PBEvent("destroy")]
		public override void destroy()
		{
			base.destroy();
		}

		[PBEventToken(PBEventTokens.PBX_CTOR)]
		[PBEvent("constructor")]
		public override PBLong constructor()
		{
			PBLong ll_null = PBLong.DefaultValue;
			base.constructor();
			is_maintablename = new PBString("addphone");
			// Must follow the is_maintablename assignment, since the name is built from it:
			// "d_list_" + "addphone" gives "d_list_addphone".
			this.ids_data.DataObject = (PBString)"d_list_"+this.is_maintablename;
			return new PBLong(0);
		}
		public c__n_intlist_addphone()
		{
			this._init();
		}
		/// <summary>
		/// Array payloads fill a new instance or yield null; any other value is cast directly.
		/// </summary>
		public static explicit operator c__n_intlist_addphone(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray)
			{
				PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value;
				c__n_intlist_addphone n = new c__n_intlist_addphone();
				if(n.FromUnboundedAnyArray(a)>0)
					return n;
				else
					return null;
			}
			return (c__n_intlist_addphone)v.Value;
		}
	}

