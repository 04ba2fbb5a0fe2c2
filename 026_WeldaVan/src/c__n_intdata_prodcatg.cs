    /*
     * Retrieves prodcatg rows for an operating company and a category code into the inherited data
     * store through the DataWindow d_detail_prodcatg_offline. The constructor sets the table name,
     * an empty primary key field and the DataObject. load passes its two strings on through
     * of_saferetrieve_1_1875022546_1583897533 to the data store. setprimarykey changes nothing and
     * reports 1.
     */
    using Sybase.PowerBuilder;

    internal class c__n_intdata_prodcatg :c__n_internaldataobj_detail
    {
        /// <summary>
        /// Returns 1 for either state, so this class does no key handling of its own.
        /// </summary>
        [PBFunction("setprimarykey", new string[] { "boolean" }, Sybase.PowerBuilder.PBModifier.Protected, Sybase.PowerBuilder.PBFunctionType.User)]
        public override Sybase.PowerBuilder.PBInt setprimarykey(Sybase.PowerBuilder.PBBoolean state)
        {
            return new Sybase.PowerBuilder.PBInt(1);
        }
        /// <summary>
        /// Argument order matters: operatingcompany is passed first and categorycode second.
        /// Example: OC1 and CAT9 give the array {"OC1", "CAT9"} with bounds 1 to 2. The PBInt
        /// result is widened to PBLong.
        /// </summary>
        [PBFunction("load", new string[] { "string", "string" }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.User)]
        public virtual Sybase.PowerBuilder.PBLong load(Sybase.PowerBuilder.PBString operatingcompany, Sybase.PowerBuilder.PBString categorycode)
        {
            return ((Sybase.PowerBuilder.PBLong) this.of_saferetrieve_1_1875022546_1583897533((c__n_ds_internalobj) base.ids_data, new Sybase.PowerBuilder.PBBoundedStringArray(new Sybase.PowerBuilder.PBArray.ArrayBounds(new int[] { 1, 2 }, false), new Sybase.PowerBuilder.PBString[] { operatingcompany, categorycode }).ToUnbounded(typeof(Sybase.PowerBuilder.PBAny))));
        }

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

        [PBEvent("constructor"), PBEventToken(PBEventTokens.Constructor)]
        public override Sybase.PowerBuilder.PBLong constructor()
        {
            Sybase.PowerBuilder.PBLong local_constructorString = Sybase.PowerBuilder.PBLong.DefaultValue;
            base.constructor();
            this.is_maintablename = new Sybase.PowerBuilder.PBString("prodcatg");
            this.is_primarykeyfield = new Sybase.PowerBuilder.PBString("");
            // The name joins d_detail_, is_maintablename and the _offline suffix, giving
            // d_detail_prodcatg_offline, so is_maintablename must be set first.
            this.ids_data.DataObject = new Sybase.PowerBuilder.PBString("d_detail_") + this.is_maintablename + new Sybase.PowerBuilder.PBString("_offline");
            return new Sybase.PowerBuilder.PBLong(0);
        }

        /// <summary>
        /// Copies args into a new unbounded any array, calls of_saferetrieve_1_1875022546 on
        /// this__object, and returns its result unchanged.
        /// </summary>
        public Sybase.PowerBuilder.PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, Sybase.PowerBuilder.PBArray args)
        {
            Sybase.PowerBuilder.PBArray a = new Sybase.PowerBuilder.PBUnboundedAnyArray();
            a.AssignFrom(args);
            Sybase.PowerBuilder.PBInt num = this__object.of_saferetrieve_1_1875022546(a);
            return num;
        }
        public c__n_intdata_prodcatg()
        {
            this._init();
        }

        /// <summary>
        /// An unbounded any array is unpacked into a new instance, or null when
        /// FromUnboundedAnyArray returns 0 or less. Any other value is cast directly.
        /// </summary>
        public static explicit operator c__n_intdata_prodcatg(Sybase.PowerBuilder.PBAny v)
        {
	        if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
		        Sybase.PowerBuilder.PBUnboundedAnyArray a = (Sybase.PowerBuilder.PBUnboundedAnyArray) v.Value;
		        var typed_value = new c__n_intdata_prodcatg();
		        return (typed_value.FromUnboundedAnyArray(a) > 0) ? typed_value : null;
	        }
	        return (c__n_intdata_prodcatg) v.Value;
        }
    }

