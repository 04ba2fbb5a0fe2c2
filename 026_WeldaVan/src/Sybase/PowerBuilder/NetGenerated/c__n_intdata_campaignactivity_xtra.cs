	/*
	 * Loads and inserts the campaignactivity_xtra row that extends one campaign activity, keyed by
	 * campaignactivityid. load retrieves through the select criteria on ids_data. If the retrieve
	 * is empty but the activity exists in dba.campaignactivity, load fabricates a row carrying
	 * just the key and marks it unmodified, so the caller sees one row. overrideinsert then stores
	 * that key with a direct insert and resets the key column's status. Each database call loops
	 * until f_validateconnection accepts the connection.
	 */
	using System;
	using System.Runtime.CompilerServices;
	using System.Windows.Forms;
	using Sybase.PowerBuilder;
	using Sybase.PowerBuilder.Win;
	using Sybase.PowerBuilder.Interop;
	using Sybase.PowerBuilder.WinWebDataWindowCommon;
	
	[PBFieldInfoCollection(new object[] {"is_maintablename", "quote_xtra", typeof (Sybase.PowerBuilder.PBString)}), PBGroup("n_intdata_campaignactivity_xtra", PBGroupType.DATAOBJECT, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intdata_campaignactivity_xtra : c__n_internaldataobj_detail_xtra
	{
		[PBFunction("load", new string[] {"long"}, PBModifier.PUBLIC, PBFunctionType.USEREVENT)]
		public override Sybase.PowerBuilder.PBLong load(Sybase.PowerBuilder.PBLong id)
		{
			Sybase.PowerBuilder.PBString l_keyname;
			l_keyname = Sybase.PowerBuilder.PBString.DefaultValue;
			Sybase.PowerBuilder.PBLong l_rowcount;
			l_rowcount = Sybase.PowerBuilder.PBLong.DefaultValue;
			Sybase.PowerBuilder.PBInt l_exists;
			l_exists = Sybase.PowerBuilder.PBInt.DefaultValue;
			// Criteria left over from a previous load are removed before the new filter is added.
			this.clearselectcriteria();
			l_keyname = new Sybase.PowerBuilder.PBString("campaignactivityid");
			// The id is converted to a string, so 1005 becomes "1005".
			this.addselectcriteria(l_keyname, Sybase.PowerBuilder.PBSystemFunctions.String(id), new Sybase.PowerBuilder.PBInt(1));
			l_rowcount = this.ids_data.of_saferetrieve();
			// Only a zero count triggers the existence check; other counts are returned as
			// retrieved.
			if ((bool)(l_rowcount == new Sybase.PowerBuilder.PBInt(0)))
			{
				// The count is re-run while the connection check fails, so only the last attempt's
				// value is kept.
				do
				{
					Sybase.PowerBuilder.IPBValue[] l_outputs;
					// The output slot starts with l_exists; Select fills the slot, and the value
					// is copied back from index 0.
					l_outputs = new Sybase.PowerBuilder.IPBValue[] {l_exists};
					Sybase.PowerBuilder.DB.DBStatement l_statement;
					l_statement = new Sybase.PowerBuilder.DB.DBStatement(
						new Sybase.PowerBuilder.DB.DBStatement(
							new string[] {"select count (*) from dba.campaignactivity where campaignactivityid = ", "    "},
							new Sybase.PowerBuilder.IPBValue[] {id}),
						new Sybase.PowerBuilder.DB.DBOutputVarInfo[] {new Sybase.PowerBuilder.DB.DBOutputVarInfo(false)});
					Sybase.PowerBuilder.DB.PBSQL.Select(
						((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis,
						l_statement,
						new Sybase.PowerBuilder.IPBValue[] {id},
						l_outputs,
						new PBDataType[] {PBDataType.INTEGER},
						this.ids_data.itr_object);
					l_exists = (Sybase.PowerBuilder.PBInt)l_outputs[0];
				}
				while (!(bool)c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
				// The activity exists without an extra row, so a row is built in memory and
				// reported as loaded.
				if ((bool)(l_exists > new Sybase.PowerBuilder.PBInt(0)))
				{
					this.@new();
					// The column name is the table name, "_" and the key, so
					// campaignactivity_xtra_campaignactivityid, matching the column overrideinsert
					// reads.
					this.setitem(new Sybase.PowerBuilder.PBInt(1), this.is_maintablename + new Sybase.PowerBuilder.PBString("_") + l_keyname, Sybase.PowerBuilder.PBSystemFunctions.String(id));
					// Column 0 targets the whole row, so the row's status is reset after setitem
					// marked it changed.
					this.ids_data.SetItemStatus(new Sybase.PowerBuilder.PBInt(1), new Sybase.PowerBuilder.PBInt(0), new Sybase.PowerBuilder.PBDWBufferValue(PBDWBuffer.PBED_PRIMARY), new Sybase.PowerBuilder.PBDWItemStatusValue(PBDWItemStatus.NOTMODIFIED));
					// Count 1 is returned although the row exists only in memory.
					l_rowcount = new Sybase.PowerBuilder.PBInt(1);
				}
			}
			return l_rowcount;
		}
		
		[PBFunction("overrideinsert", new string[] {}, PBModifier.PUBLIC, PBFunctionType.USEREVENT)]
		public override Sybase.PowerBuilder.PBLong overrideinsert()
		{
			Sybase.PowerBuilder.PBLong l_success;
			l_success = Sybase.PowerBuilder.PBLong.DefaultValue;
			Sybase.PowerBuilder.PBLong l_pk;
			l_pk = Sybase.PowerBuilder.PBLong.DefaultValue;
			Sybase.PowerBuilder.PBString l_keyname;
			l_keyname = Sybase.PowerBuilder.PBString.DefaultValue;
			l_keyname = new Sybase.PowerBuilder.PBString("campaignactivity_xtra_campaignactivityid");
			// Reads the key from row 1, which load or the caller must have filled.
			l_pk = this.ids_data.GetItemNumber(new Sybase.PowerBuilder.PBInt(1), l_keyname);
			// The insert is retried while f_validateconnection returns false; SQLCode is checked
			// only after the loop.
			do
			{
				Sybase.PowerBuilder.DB.PBSQL.Insert(
					((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis,
					new Sybase.PowerBuilder.DB.DBStatement(
						new string[] {"insert INTO \"dba\".\"campaignactivity_xtra\" (\"campaignactivityid\")VALUES (", ")"},
						new Sybase.PowerBuilder.IPBValue[] {l_pk}),
					new Sybase.PowerBuilder.IPBValue[] {l_pk},
					this.ids_data.itr_object);
			}
			while (!(bool)c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
			l_success = this.ids_data.itr_object.SQLCode;
			// A nonzero SQLCode is passed to dberror for row 1 of the primary buffer, and -1 is
			// returned.
			if ((bool)(l_success != new Sybase.PowerBuilder.PBInt(0)))
			{
				this.ids_data.dberror(this.ids_data.itr_object.SQLCode, this.ids_data.itr_object.SQLErrText, new Sybase.PowerBuilder.PBString(""), new Sybase.PowerBuilder.PBDWBufferValue(PBDWBuffer.PBED_PRIMARY), new Sybase.PowerBuilder.PBInt(1));
				return new Sybase.PowerBuilder.PBInt(- 1);
			}
			else
			{
				// Success returns the result of SetItemStatus on the key column.
				l_success = this.ids_data.SetItemStatus(new Sybase.PowerBuilder.PBInt(1), l_keyname, new Sybase.PowerBuilder.PBDWBufferValue(PBDWBuffer.PBED_PRIMARY), new Sybase.PowerBuilder.PBDWItemStatusValue(PBDWItemStatus.NOTMODIFIED));
				return l_success;
			}
		}
		
		[PBEventToken(PBEventTokens.CREATE)]
		[PBEvent("constructor")]
		public override Sybase.PowerBuilder.PBLong constructor()
		{
			base.constructor();
			// load prefixes its key with this table name to reach
			// campaignactivity_xtra_campaignactivityid.
			this.is_maintablename = new Sybase.PowerBuilder.PBString("campaignactivity_xtra");
			return new Sybase.PowerBuilder.PBInt(0);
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
		
		public c__n_intdata_campaignactivity_xtra()
		{
			this._init();
		}
		
		// An unbounded any array yields a new instance filled by FromUnboundedAnyArray, or null
		// when that returns zero or less. Other values are cast directly and throw
		// InvalidCastException on a type mismatch.
		public static explicit operator c__n_intdata_campaignactivity_xtra(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray)
			{
				PBUnboundedAnyArray args;
				args = (PBUnboundedAnyArray)v.Value;
				c__n_intdata_campaignactivity_xtra data;
				data = new c__n_intdata_campaignactivity_xtra();
				if (data.FromUnboundedAnyArray(args) > 0)
				{
					return data;
				}
				else
				{
					return null;
				}
			}
			else
			{
				return (c__n_intdata_campaignactivity_xtra)v.Value;
			}
		}
	}

