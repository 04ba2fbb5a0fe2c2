    /*
     * Loads the prodcatg_xtra record for one operating company and category code, and can insert
     * such a record holding only its two key columns. When retrieve finds nothing but dba.proditem
     * has matching rows, load builds an unsaved placeholder row with both keys so callers still
     * get one row. overrideinsert later writes those keys. Column names are formed from
     * is_maintablename, which the constructor sets to prodcatg_xtra, so the names load writes
     * match the ones overrideinsert reads. Each statement reruns until f_validateconnection
     * accepts the data store's transaction.
     */
    using System;
    using Sybase.PowerBuilder;
    using System.Runtime.CompilerServices;
    using Sybase.PowerBuilder.DB;
    using Sybase.PowerBuilder.Win;
    using Sybase.PowerBuilder.WinWebDataWindowCommon;



    internal class c__n_intdata_prodcatg_xtra :c__n_internaldataobj_detail_xtra {
        /// <summary>
        /// The single-id overload always returns -1 here. Loading goes through the two-string
        /// overload.
        /// </summary>
        [PBFunction("load", new string[] { "long" }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.User)]
        public override Sybase.PowerBuilder.PBLong load(Sybase.PowerBuilder.PBLong id)
        {
            return new Sybase.PowerBuilder.PBInt(-1);
        }

        /// <summary>
        /// Returns what of_saferetrieve gives, or 1 when that is 0 and proditem has matching rows.
        /// Example: OC1 and CAT9 with no prodcatg_xtra row but three proditem rows give count 3, a
        /// placeholder with prodcateg CAT9 and opco_code OC1, and result 1. A count of 0 leaves the
        /// store empty and returns 0.
        /// </summary>
        [PBFunction("load", new string[] { "string", "string" }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.User)]
        public virtual Sybase.PowerBuilder.PBLong load(Sybase.PowerBuilder.PBString operatingcompany, Sybase.PowerBuilder.PBString categorycode)
        {
	        Sybase.PowerBuilder.PBString local_sk2 = Sybase.PowerBuilder.PBString.DefaultValue;
	        Sybase.PowerBuilder.PBString local_sk1 = Sybase.PowerBuilder.PBString.DefaultValue;
	        Sybase.PowerBuilder.PBLong local_loadLong = Sybase.PowerBuilder.PBLong.DefaultValue;
	        Sybase.PowerBuilder.PBInt local_count = Sybase.PowerBuilder.PBInt.DefaultValue;
	        // Clearing first keeps criteria from an earlier load out of this retrieve.
	        this.clearselectcriteria();
	        local_sk1 = new Sybase.PowerBuilder.PBString("prodcateg");
	        local_sk2 = new Sybase.PowerBuilder.PBString("opco_code");
	        // The criteria use the column names held in local_sk1 and local_sk2, and the setitem
	        // calls below reuse the same names.
	        this.addselectcriteria(local_sk1, Sybase.PowerBuilder.PBSystemFunctions.String(categorycode), new Sybase.PowerBuilder.PBInt(1));
	        this.addselectcriteria(local_sk2, Sybase.PowerBuilder.PBSystemFunctions.String(operatingcompany), new Sybase.PowerBuilder.PBInt(1));
	        local_loadLong = (Sybase.PowerBuilder.PBLong) this.ids_data.of_saferetrieve();
	        if ((local_loadLong == new Sybase.PowerBuilder.PBInt(0))) {
                do {
				  Sybase.PowerBuilder.IPBValue[] local_outputs = new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue) (object) local_count };
				  // Bound values follow the placeholder order in the text: categorycode for
				  // prodref, then operatingcompany for opco_code.
				  Sybase.PowerBuilder.DB.DBStatement local_statement = new Sybase.PowerBuilder.DB.DBStatement(new Sybase.PowerBuilder.DB.DBStatement(new string[] { "select count (*) from dba.proditem where prodref = ", "    and opco_code = ", "    " }, new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue) (object) categorycode, (Sybase.PowerBuilder.IPBValue) (object) operatingcompany }), new Sybase.PowerBuilder.DB.DBOutputVarInfo[] { new Sybase.PowerBuilder.DB.DBOutputVarInfo(false) });
				  PBSQL.Select((IntPtr) ((Sybase.PowerBuilder.PBSessionBase) PBSession.CurrentSession).RTThis, local_statement, new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue) (object) categorycode, (Sybase.PowerBuilder.IPBValue) (object) operatingcompany }, local_outputs, new Sybase.PowerBuilder.PBDataType[] { Sybase.PowerBuilder.PBDataType.Int }, this.ids_data.itr_object);
				  // The count is read from local_outputs after each run, so the last run's value
				  // survives the loop.
				  local_count = (Sybase.PowerBuilder.PBInt) (object) local_outputs[0];
                }
                while (!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));

			    if (local_count > new Sybase.PowerBuilder.PBInt(0)) {
				    this.@new();
				    // The column name is is_maintablename, an underscore and the key, here
				    // prodcatg_xtra_prodcateg. It must stay equal to local_pk in overrideinsert,
				    // as the next name must match local_ok.
				    this.setitem(new Sybase.PowerBuilder.PBInt(1), this.is_maintablename + new Sybase.PowerBuilder.PBString("_") + local_sk1, Sybase.PowerBuilder.PBSystemFunctions.String(categorycode));
				    this.setitem(new Sybase.PowerBuilder.PBInt(1), this.is_maintablename + new Sybase.PowerBuilder.PBString("_") + local_sk2, Sybase.PowerBuilder.PBSystemFunctions.String(operatingcompany));
				    // Column 0 marks the whole new row NotModified, so setting the two keys does
				    // not count as an edit.
				    this.ids_data.SetItemStatus(new Sybase.PowerBuilder.PBInt(1), new Sybase.PowerBuilder.PBInt(0), new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
				    local_loadLong = new Sybase.PowerBuilder.PBInt(1);
			    }
		    }
		    return local_loadLong;
        }

	    /// <summary>
	    /// Inserts opco_code and prodcateg read from row 1. If the final attempt leaves a nonzero
	    /// SQLCode, it reports through dberror for row 1 and returns -1.
	    /// </summary>
	    [PBFunction("overrideinsert", new string[0], Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.User)]
	    public override Sybase.PowerBuilder.PBLong overrideinsert()
	    {
		    Sybase.PowerBuilder.PBLong local_overrideinsertLong = Sybase.PowerBuilder.PBLong.DefaultValue;
		    Sybase.PowerBuilder.PBString local_ok = Sybase.PowerBuilder.PBString.DefaultValue;
		    Sybase.PowerBuilder.PBString local_pk = Sybase.PowerBuilder.PBString.DefaultValue;
		    Sybase.PowerBuilder.PBString local_oc = Sybase.PowerBuilder.PBString.DefaultValue;
		    Sybase.PowerBuilder.PBString local_pc = Sybase.PowerBuilder.PBString.DefaultValue;
		    local_ok = new Sybase.PowerBuilder.PBString("prodcatg_xtra_opco_code");
		    local_pk = new Sybase.PowerBuilder.PBString("prodcatg_xtra_prodcateg");
		    local_oc = this.ids_data.GetItemString(new Sybase.PowerBuilder.PBInt(1), local_ok);
		    local_pc = this.ids_data.GetItemString(new Sybase.PowerBuilder.PBInt(1), local_pk);
		    do {
		        // Values bind in column order: opco_code first, then prodcateg.
		        Sybase.PowerBuilder.DB.DBStatement local_statement = new Sybase.PowerBuilder.DB.DBStatement(new string[] { "insert INTO \"dba\".\"prodcatg_xtra\" (\"opco_code\",\"prodcateg\")VALUES (", ",", ")" }, new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue) (object) local_oc, (Sybase.PowerBuilder.IPBValue) (object) local_pc });
		        PBSQL.Insert((IntPtr) ((Sybase.PowerBuilder.PBSessionBase) PBSession.CurrentSession).RTThis, local_statement, new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue) (object) local_oc, (Sybase.PowerBuilder.IPBValue) (object) local_pc }, this.ids_data.itr_object);
		    } while(!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
		    // SQLCode is read after the loop, so it reflects only the last attempt.
		    local_overrideinsertLong = this.ids_data.itr_object.SQLCode;
		    if (local_overrideinsertLong != new Sybase.PowerBuilder.PBInt(0)) {
			    this.ids_data.dberror((int) this.ids_data.itr_object.SQLCode, this.ids_data.itr_object.SQLErrText, new Sybase.PowerBuilder.PBString(""), new PBDWBufferValue(PBDWBuffer.Primary), new Sybase.PowerBuilder.PBInt(1));
			    return new Sybase.PowerBuilder.PBInt(-1);
		    }
		    // Both key columns are marked NotModified because the insert already stored them. The
		    // method returns the second SetItemStatus result, since the first is overwritten.
		    local_overrideinsertLong = this.ids_data.SetItemStatus(new Sybase.PowerBuilder.PBInt(1), local_ok, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
		    local_overrideinsertLong = this.ids_data.SetItemStatus(new Sybase.PowerBuilder.PBInt(1), local_pk, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
		    return local_overrideinsertLong;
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
		    this.is_maintablename = new Sybase.PowerBuilder.PBString("prodcatg_xtra");
		    return new Sybase.PowerBuilder.PBLong(0);
	    }
	    public c__n_intdata_prodcatg_xtra()
	    {
            this._init();
	    }

        /// <summary>
        /// An unbounded any array is unpacked into a new instance, or null when
        /// FromUnboundedAnyArray returns 0 or less. Any other value is cast directly.
        /// </summary>
        public static explicit operator c__n_intdata_prodcatg_xtra(Sybase.PowerBuilder.PBAny v)
        {
	        if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
		        Sybase.PowerBuilder.PBUnboundedAnyArray a = (Sybase.PowerBuilder.PBUnboundedAnyArray) v.Value;
		        var typed_value = new c__n_intdata_prodcatg_xtra();
		        return (typed_value.FromUnboundedAnyArray(a) > 0) ? typed_value : null;
	        }
	        return (c__n_intdata_prodcatg_xtra) v.Value;
        }
    }

