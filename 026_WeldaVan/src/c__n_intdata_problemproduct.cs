    /*
     * Retrieves the rows for one problem id into the inherited data store through the DataWindow
     * d_detail_problemproduct, with probno as primary key field. The constructor sets the table
     * name, key field and DataObject. load turns the id into a one-string argument list and hands
     * it to of_saferetrieve_1_1875022546_1583897533, which forwards it to the data store.
     * setprimarykey changes nothing and reports 1.
     */
    using System;
    using Sybase.PowerBuilder;

    internal class c__n_intdata_problemproduct :c__n_internaldataobj_detail
    {
        /// <summary>
        /// Example: problemid 42 becomes the bounded string array {"42"} with bounds 1 to 1, then
        /// an unbounded any array. The PBInt result is widened to PBLong.
        /// </summary>
        [PBFunction("load", new string[] { "long" }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.User)]
        public virtual Sybase.PowerBuilder.PBLong load(Sybase.PowerBuilder.PBLong problemid)
        {
            return ((Sybase.PowerBuilder.PBLong) this.of_saferetrieve_1_1875022546_1583897533((c__n_ds_internalobj) base.ids_data, new Sybase.PowerBuilder.PBBoundedStringArray(new Sybase.PowerBuilder.PBArray.ArrayBounds(new int[] { 1, 1 }, false), new Sybase.PowerBuilder.PBString[] { Sybase.PowerBuilder.PBSystemFunctions.String(problemid) }).ToUnbounded(typeof(Sybase.PowerBuilder.PBAny))));
        }

        /// <summary>
        /// Returns 1 for either state without touching any column.
        /// </summary>
        [PBFunction("setprimarykey", new string[] { "boolean" }, Sybase.PowerBuilder.PBModifier.Protected, Sybase.PowerBuilder.PBFunctionType.User)]
        public override Sybase.PowerBuilder.PBInt setprimarykey(Sybase.PowerBuilder.PBBoolean state)
        {
            return new Sybase.PowerBuilder.PBInt(1);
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
            this.is_maintablename = new Sybase.PowerBuilder.PBString("problemproduct");
            this.is_primarykeyfield = new Sybase.PowerBuilder.PBString("probno");
            // The DataObject name is built from is_maintablename, so that field must be set first.
            // Here it gives d_detail_problemproduct.
            this.ids_data.DataObject = new Sybase.PowerBuilder.PBString("d_detail_") + this.is_maintablename;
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
        public c__n_intdata_problemproduct()
        {
            this._init();
        }

        /// <summary>
        /// Same rule as the other conversions: an array is unpacked, or null on failure, and
        /// anything else is cast directly.
        /// </summary>
        public static explicit operator c__n_intdata_problemproduct(Sybase.PowerBuilder.PBAny v)
        {
	        if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
		        Sybase.PowerBuilder.PBUnboundedAnyArray a = (Sybase.PowerBuilder.PBUnboundedAnyArray) v.Value;
		        var typed_value = new c__n_intdata_problemproduct();
		        return (typed_value.FromUnboundedAnyArray(a) > 0) ? typed_value : null;
	        }
	        return (c__n_intdata_problemproduct) v.Value;
        }
    }

