    /*
     * Loads the one-row problem_xtra record for a problem, keyed by probno, into the inherited
     * data store, and can insert such a record holding only its key. When retrieve finds no
     * problem_xtra row but the problem itself exists, load builds an unsaved placeholder row that
     * holds the key, so callers still get one row. overrideinsert later writes that key to
     * problem_xtra. Both methods use the data store's transaction and rerun each statement until
     * f_validateconnection accepts it.
     */
    using System;
    using Sybase.PowerBuilder;
    using System.Runtime.CompilerServices;
    using Sybase.PowerBuilder.DB;
    using Sybase.PowerBuilder.Win;
    using Sybase.PowerBuilder.WinWebDataWindowCommon;

    /// <summary>
    /// Registers is_maintablename as a PBString field. The constructor sets it to problem_xtra
    /// after base.constructor runs.
    /// </summary>
    [PBFieldInfoCollection(new object[] {
        "is_maintablename", "quote_xtra", typeof(PBString)
    })]
    internal class c__n_intdata_problem_xtra :c__n_internaldataobj_detail_xtra {
        // Returns what of_saferetrieve gives, except when that is 0 and the problem exists; then
        // it returns 1 for a placeholder row. Example: id 42 with no problem_xtra row and one
        // problem row gives count 1, a new row 1 with problem_xtra_probno 42, and result 1. If the
        // problem is also missing, 0 is returned and the store stays empty.
        [PBFunction("load", new string[] { "long" }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.User)]
        public override Sybase.PowerBuilder.PBLong load(Sybase.PowerBuilder.PBLong id)
        {
	        Sybase.PowerBuilder.PBLong local_loadLong = Sybase.PowerBuilder.PBLong.DefaultValue;
	        Sybase.PowerBuilder.PBInt local_count = Sybase.PowerBuilder.PBInt.DefaultValue;

	        // Old criteria are cleared first, so probno from an earlier load cannot narrow this
	        // retrieve.
	        this.clearselectcriteria();
	        this.addselectcriteria(new Sybase.PowerBuilder.PBString("probno"), Sybase.PowerBuilder.PBSystemFunctions.String(id), new Sybase.PowerBuilder.PBInt(1));
	        local_loadLong = (Sybase.PowerBuilder.PBLong) this.ids_data.of_saferetrieve();

	        // Only an empty result leads to the parent check. Negative or positive results are
	        // returned unchanged.
	        if ((local_loadLong == new Sybase.PowerBuilder.PBInt(0))) {
                // The count is rerun until f_validateconnection accepts the transaction, so
                // local_count holds the value from the last run.
                do {
			        Sybase.PowerBuilder.IPBValue[] local_outputs = new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue) (object) local_count };
			        Sybase.PowerBuilder.DB.DBStatement local_statement = new Sybase.PowerBuilder.DB.DBStatement(new Sybase.PowerBuilder.DB.DBStatement(new string[] { "select count (*) from dba.problem where probno = ", "    " }, new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue) (object) id }), new Sybase.PowerBuilder.DB.DBOutputVarInfo[] { new Sybase.PowerBuilder.DB.DBOutputVarInfo(false) });
			        PBSQL.Select((IntPtr) ((Sybase.PowerBuilder.PBSessionBase) PBSession.CurrentSession).RTThis, local_statement, new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue) (object) id }, local_outputs, new Sybase.PowerBuilder.PBDataType[] { Sybase.PowerBuilder.PBDataType.Int }, this.ids_data.itr_object);
			        // The select writes into local_outputs, so the count is read back from that
			        // array rather than from local_count.
			        local_count = (Sybase.PowerBuilder.PBInt) (object) local_outputs[0];
                }
                while (!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));

                if (local_count > new Sybase.PowerBuilder.PBInt(0)) {

			        // Because retrieve returned no rows, the row added by @new is row 1, which
			        // both the key assignment and the status change address.
			        this.@new();
			        ((PBExtObject) this.ids_data.Object)["problem_xtra_probno", new PBUInt(1), new PBUnboundedLongArray(new Sybase.PowerBuilder.PBLong[] { new Sybase.PowerBuilder.PBInt(1) })] = id;
			        // Column 0 marks the whole row NotModified, so setting the key above does not
			        // count as an edit.
			        this.ids_data.SetItemStatus(new Sybase.PowerBuilder.PBInt(1), new Sybase.PowerBuilder.PBInt(0), new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
			        local_loadLong = new Sybase.PowerBuilder.PBInt(1);
		        }
	        }
	        return local_loadLong;
        }

        // Inserts a problem_xtra row holding only the probno read from row 1. If the final attempt
        // leaves a nonzero SQLCode, it reports through dberror for row 1 and returns -1. Otherwise
        // it returns the SetItemStatus result for the key column.
        [PBFunction("overrideinsert", new string[0], Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.User)]
        public override Sybase.PowerBuilder.PBLong overrideinsert()
        {
	        Sybase.PowerBuilder.PBLong local_overrideinsertLong = Sybase.PowerBuilder.PBLong.DefaultValue;
	        Sybase.PowerBuilder.PBLong local_probno = Sybase.PowerBuilder.PBLong.DefaultValue;
	        Sybase.PowerBuilder.PBString local_key = Sybase.PowerBuilder.PBString.DefaultValue;
	        local_key = new Sybase.PowerBuilder.PBString("problem_xtra_probno");
	        local_probno = (Sybase.PowerBuilder.PBLong) this.ids_data.GetItemNumber(new Sybase.PowerBuilder.PBInt(1), local_key);
	        do {
		        Sybase.PowerBuilder.DB.DBStatement local_statement = new Sybase.PowerBuilder.DB.DBStatement(new string[] { "insert INTO \"dba\".\"problem_xtra\" (\"probno\")VALUES (", ")" }, new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue) (object) local_probno });
		        PBSQL.Insert((IntPtr) ((Sybase.PowerBuilder.PBSessionBase) PBSession.CurrentSession).RTThis, local_statement, new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue) (object) local_probno }, this.ids_data.itr_object);
	        } while(!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
	        // SQLCode is read after the loop, so it reflects only the last attempt.
	        local_overrideinsertLong = this.ids_data.itr_object.SQLCode;
	        if (local_overrideinsertLong != new Sybase.PowerBuilder.PBInt(0)) {
		        this.ids_data.dberror((int) this.ids_data.itr_object.SQLCode, this.ids_data.itr_object.SQLErrText, new Sybase.PowerBuilder.PBString(""), new PBDWBufferValue(PBDWBuffer.Primary), new Sybase.PowerBuilder.PBInt(1));
		        return new Sybase.PowerBuilder.PBInt(-1);
	        }
	        // Only the key column is marked NotModified, since the insert above already stored it.
	        // Other columns of row 1 keep their status.
	        local_overrideinsertLong = this.ids_data.SetItemStatus(new Sybase.PowerBuilder.PBInt(1), local_key, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
	        return local_overrideinsertLong;
        }

        [PBEvent("constructor"), PBEventToken(PBEventTokens.Constructor)]
        public override Sybase.PowerBuilder.PBLong constructor()
        {
            Sybase.PowerBuilder.PBLong local_constructorString = Sybase.PowerBuilder.PBLong.DefaultValue;
            base.constructor();
            this.is_maintablename = new Sybase.PowerBuilder.PBString("problem_xtra");
            return new Sybase.PowerBuilder.PBLong(0);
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
        public c__n_intdata_problem_xtra()
        {
            this._init();
        }

        // An unbounded any array is unpacked into a new instance, giving null when
        // FromUnboundedAnyArray returns 0 or less. Any other value is cast directly, which throws
        // InvalidCastException for an unrelated type.
        public static explicit operator c__n_intdata_problem_xtra(Sybase.PowerBuilder.PBAny v)
        {
	        if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
		        var d = (Sybase.PowerBuilder.PBUnboundedAnyArray) v.Value;
		        var typed_value = new c__n_intdata_problem_xtra();
		        return (typed_value.FromUnboundedAnyArray(d) > 0) ? typed_value : null;
	        }
	        return (c__n_intdata_problem_xtra) v.Value;
        }
    }

