/*
 * Loads and inserts the single company_xtra detail row keyed by a company number, working through
 * the inherited ids_data store and its transaction. load retrieves by compno, and when nothing
 * comes back but the company itself exists, it creates an unsaved row holding just the key, so
 * callers get 1 instead of 0. overrideinsert then writes that key-only row with direct SQL rather
 * than the data store's own update. Both SQL statements are reissued until f_validateconnection
 * accepts the transaction. The constructor sets is_maintablename, and an explicit conversion
 * rebuilds instances from a PBAny.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.WinWebDataWindowCommon;

	#pragma warning disable CS1591
	
	[PBGroup("n_intdata_company_xtra", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 xyz 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
	[PBFieldInfoCollection("is_maintablename", "company_xtra", typeof(PBString))]
	partial class c__n_intdata_company_xtra : c__n_internaldataobj_detail_xtra
	{
	   [PBFunction("load", new [] {"long"})]
	   public override PBLong load(PBLong id) {
	      var result = PBLong.DefaultValue;
	      var ll_count = PBInt.DefaultValue;
	      this.clearselectcriteria();
	      // Criteria are cleared first so a repeated load does not add compno on top of the
	      // previous call's criteria.
	      this.addselectcriteria(new PBString("compno"), PBSystemFunctions.String(id), new PBInt(1));
	      result = (PBLong)this.ids_data.of_saferetrieve();
	      // Zero rows can mean the xtra row was never created; the company count tells that apart
	      // from an unknown company number.
	      if (result == new PBInt(0))
	      {
	         do
	         {
	            // select count (*)  into :ll_count  from company  where compno = :id  using SQLCA;
	            var XmlapiParm1 = new IPBValue[1]{ll_count};
	            var XmlapiSQLStmt2 = new DBStatement(new string[]{"select count (*) from dba.company where compno = ", "    "}, new IPBValue[]{id});
	            var XmlapiSQLStmt = new DBStatement(XmlapiSQLStmt2, new DBOutputVarInfo[]{new DBOutputVarInfo(false)});
	            var XmlapiQueryValues1 = new IPBValue[1]{id};
	            var XmlapiQueryValues = XmlapiQueryValues1;
	            var XmlapiParm = XmlapiParm1;
	            var XmlapiOutTypes = new PBDataType[]{PBDataType.PBInt};
	            // The count comes back through XmlapiParm1, which is why ll_count is read from the
	            // array afterwards.
	            PBSQL.Select(PBSession.CurrentSession.RTThis, XmlapiSQLStmt, XmlapiQueryValues, XmlapiParm, XmlapiOutTypes, this.ids_data.itr_object);
	            ll_count = (PBInt)XmlapiParm1[0];
	         } while (!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
	         // With id 42, no xtra row and one company row, the count is 1, so a key-only row is
	         // created and load returns 1; with a count of 0, load keeps returning 0.
	         if (ll_count > new PBInt(0))
	         {
	            this.@new();
	            ((PBExtObject)this.ids_data.Object)[new PBString("company_xtra_compno"), new PBUInt(1), new PBUnboundedLongArray(new PBLong[]{new PBInt(1)})] = id;
	            // Column 0 applies the NotModified status to the whole new row in the primary
	            // buffer.
	            this.ids_data.SetItemStatus(new PBInt(1), new PBInt(0), new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
	            result = new PBInt(1);
	         }
	      }
	      return result;
	   }
	   
	   [PBFunction("overrideinsert")]
	   public override PBLong overrideinsert() {
	      var result = PBLong.DefaultValue;
	      var ll_id = PBLong.DefaultValue;
	      var ls_column = PBString.DefaultValue;
	      ls_column = new PBString("company_xtra_compno");
	      // The key is read from row 1, which load's new row or a retrieve supplies.
	      ll_id = (PBLong)this.ids_data.GetItemNumber(new PBInt(1), ls_column);
	      do
	      {
	         // insert INTO "dba"."company_xtra" ("compno")VALUES (:ll_id) USING SQLCA;
	         var XmlapiSQLStmt2 = new DBStatement(new string[]{"insert INTO \"dba\".\"company_xtra\" (\"compno\")VALUES (", ")"}, new IPBValue[]{ll_id});
	         var XmlapiQueryValues1 = new IPBValue[1]{ll_id};
	         var XmlapiQueryValues = XmlapiQueryValues1;
	         PBSQL.Insert(PBSession.CurrentSession.RTThis, XmlapiSQLStmt2, XmlapiQueryValues, this.ids_data.itr_object);
	      } while (!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
	      // Success is judged only by the transaction's SQLCode after the last attempt; any
	      // nonzero value goes through dberror and returns -1.
	      result = this.ids_data.itr_object.SQLCode;
	      if (result != new PBInt(0))
	      {
	         this.ids_data.dberror((PBLong)this.ids_data.itr_object.SQLCode, (PBString)this.ids_data.itr_object.SQLErrText, new PBString(""), new PBDWBufferValue(PBDWBuffer.Primary), new PBInt(1));
	         return new PBInt(-1);
	      }
	      
	      // The return value is whatever SetItemStatus returns for clearing the key column's
	      // status.
	      result = (PBLong)this.ids_data.SetItemStatus(new PBInt(1), ls_column, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
	      return result;
	   }
	   
	      [PBEvent("constructor")]
	      [PBEventToken(PBEventTokens.Constructor)]
	      public override PBLong constructor() {
	         base.constructor();
	         this.is_maintablename = new PBString("company_xtra");
	         return new PBLong(0);
	      }
	   
	      [PBEvent("create")]
	      public override void create() {
	         base.create();
	      }
	   
	      [PBEvent("destroy")]
	      public override void destroy() {
	         base.destroy();
	      }
	   
	   public c__n_intdata_company_xtra() {
	      _init();
	   }
	   
	    public static explicit operator c__n_intdata_company_xtra(PBAny v)
	    {
	        // An array payload builds a fresh instance and gives null when FromUnboundedAnyArray
	        // returns zero or less; any other value is cast directly.
	        if (v.Value is PBUnboundedAnyArray arr)
	        {
	        var _new = new c__n_intdata_company_xtra();
	        return _new.FromUnboundedAnyArray(arr) > 0 ? _new : null;
	        }
	        return (c__n_intdata_company_xtra)v.Value;
	    }
	}
	#pragma warning restore CS1591

