/*
 * Loads and inserts the extra row tied to a quote line id, using the ids_data store. load
 * retrieves by lineid. If nothing is found but the count query finds the id in dba.quotelne, it
 * builds one in-memory row marked unmodified. overrideinsert writes that row's lineid with a
 * direct SQL insert. Both SQL statements are repeated until f_validateconnection accepts the
 * store's transaction. The constructor sets the main table name, and an explicit conversion
 * rebuilds an instance from a PBAny.
 */
using System;
using System.ComponentModel;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.WinWebDataWindowCommon;
using Sybase.PowerBuilder.DB;

	[PBFieldInfoCollectionAttribute(new Object[] {"is_maintablename", "quote_xtra", typeof(Sybase.PowerBuilder.PBString)}),
	PBGroupAttribute("n_intdata_quoteline_xtra", PBGroupType.Non_Visual_Object, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", null,
		"dotnetxmlapi")]
	internal class c__n_intdata_quoteline_xtra : c__n_internaldataobj_detail_xtra {
		#region " Functions " 
		[PBFunctionAttribute("load", new string[] {"long"}, PBModifier.Public, PBFunctionType.Function)]
		public override PBLong load(PBLong id) {
			PBLong ll_retval = PBValue.Declare<PBLong>(PBLong.DefaultValue);
			PBInt li_count = PBValue.Declare<PBInt>(PBInt.DefaultValue);
			
			// Criteria are cleared first so that lineid is the only filter for this retrieve.
			this.clearselectcriteria();
			this.addselectcriteria((PBString)"lineid", PBSystemFunctions.String(id), (PBInt)1);
			ll_retval = this.ids_data.of_saferetrieve();
			// Only a zero result, meaning no extra row exists yet, leads to the existence check;
			// any other retrieve result is returned as is.
			if (ll_retval == (PBInt)0) {
				do {
					IPBValue[] IntoArray = new IPBValue[1];
					IntoArray[0] = li_count;
					Sybase.PowerBuilder.DB.DBStatement sqlstmt = new Sybase.PowerBuilder.DB.DBStatement(new string[]{"select count (*) from dba.quotelne where lineid = ", "    "},
							new IPBValue[]{id});
					Sybase.PowerBuilder.DB.DBStatement sqlstmtOut1 = new Sybase.PowerBuilder.DB.DBStatement(sqlstmt, new Sybase.PowerBuilder.DB.DBOutputVarInfo[]{new Sybase.PowerBuilder.DB.DBOutputVarInfo(false)});
					PBSQL.Select(
						((PBSessionBase)PBSession.CurrentSession).RTThis,
						sqlstmtOut1,
						new IPBValue[]{id},
						IntoArray,
						new PBDataType[]{PBDataType.Int},
						this.ids_data.itr_object);
					li_count = (PBInt)IntoArray[0];
				} while (!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
				// For example, id 57 with one matching line gives li_count 1, and a blank row is
				// created; a count of 0 leaves ll_retval at 0.
				if (li_count > (PBInt)0) {
					this.@new();
					PBExtObject lo_object = this.ids_data.Object;
					lo_object[(PBString)"quoteline_xtra_lineid", new PBUInt(1), new PBUnboundedLongArray(new PBLong[]{(PBLong)1})] = (PBAny)id;
					// Status column 0 applies the status to the whole row, so the new blank row is
					// treated as unchanged rather than as a pending insert.
					this.ids_data.SetItemStatus((PBLong)1, (PBInt)0, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
					ll_retval = (PBInt)1;
				}
			}
			return ll_retval;
		}

		[PBFunctionAttribute("overrideinsert", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
		public override PBLong overrideinsert() {
			PBLong ll_lineid = PBValue.Declare<PBLong>(PBLong.DefaultValue);
			PBLong ll_retval = PBValue.Declare<PBLong>(PBLong.DefaultValue);
			PBString ls_column = PBValue.Declare<PBString>(PBString.DefaultValue);
			
			ls_column = "quoteline_xtra_lineid";
			// Row 1 is assumed to hold the key set in load.
			ll_lineid = this.ids_data.GetItemNumber((PBInt)1, ls_column);
			do {
				Sybase.PowerBuilder.DB.DBStatement sqlstmt = new Sybase.PowerBuilder.DB.DBStatement(new string[]{"insert INTO \"dba\".\"quoteline_xtra\" (\"lineid\")VALUES (", ")"},
						new IPBValue[]{ll_lineid});
				PBSQL.Insert(
					((PBSessionBase)PBSession.CurrentSession).RTThis,
					sqlstmt,
					new IPBValue[]{ll_lineid},
					this.ids_data.itr_object);
			} while (!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
			// SQLCode is read only after the retry loop ends, so it reflects the last insert
			// attempt.
			ll_retval = this.ids_data.itr_object.SQLCode;
			if (ll_retval != (PBInt)0) {
				// Errors are reported through the store's dberror on row 1 of the primary buffer
				// before returning -1.
				this.ids_data.dberror(this.ids_data.itr_object.SQLCode, this.ids_data.itr_object.SQLErrText, (PBString)"", new PBDWBufferValue(PBDWBuffer.Primary), (PBLong)1);
				return (PBLong)(-1);
			}
			// Success returns SetItemStatus's own result, so the lineid column is no longer
			// flagged as changed.
			ll_retval = this.ids_data.SetItemStatus((PBLong)1, ls_column, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
			return ll_retval;
		}
		#endregion

		#region " Events " 
		[PBEventAttribute("constructor"), PBEventToken(PBEventTokens.PBM_CONSTRUCTOR)]
		public override PBLong constructor() {
			base.constructor();
			// Set after the base constructor runs, so this table name replaces any value the base
			// sets.
			this.is_maintablename = (PBString)"quoteline_xtra";
			return (PBLong)0;
		}

		[PBEventAttribute("create")]
		public override void create() {
			base.create();
		}

		[PBEventAttribute("destroy")]
		public override void destroy() {
			base.destroy();
		}
		#endregion

		#region " Constructor " 
		public c__n_intdata_quoteline_xtra() {
			this._init();
		}
		#endregion

		#region " DataConverter " 
		public static explicit operator c__n_intdata_quoteline_xtra(PBAny v) {
			if (v.Value is PBUnboundedAnyArray) {
				PBUnboundedAnyArray pba = (PBUnboundedAnyArray)v.Value;
				c__n_intdata_quoteline_xtra ret = new c__n_intdata_quoteline_xtra();
				// An array that FromUnboundedAnyArray cannot load, shown by a result of 0 or less,
				// yields null instead of a partly filled object.
				return ret.FromUnboundedAnyArray(pba) > 0 ? ret : null;
			} else {
				return (c__n_intdata_quoteline_xtra)v.Value;
			}
		}
		#endregion

	}

