/*
 * Manages the extension row of a sales ledger, keyed by operating company and ledger ID, in the
 * table whose name the constructor stores in is_maintablename. The single-ID load always returns
 * -1, so records are read through the two-key load, which retrieves by select criteria. When no
 * extension row exists but the main ledger row does, that load adds a placeholder row holding just
 * the keys. overrideinsert writes the two key columns with its own SQL insert and then marks them
 * unmodified.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;

[PBFieldInfoCollection(new object[] {
	"is_maintablename",
	"quote_xtra",
	typeof(PBString)
})]
[PBGroup("n_intdata_sledger_xtra", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 xyz 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_sledger_xtra : c__n_internaldataobj_detail_xtra {

	[PBFunction("load", new string[] {
		"long"
	}, PBModifier.None, PBFunctionType.Function)]
	public override PBLong load(PBLong id) {
		// Always -1, because a single ID cannot identify an extension row keyed by two values.
		return -1;
	}

	[PBFunction("load", new string[] {
		"string",
		"string"
	}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBLong load(PBString operatingcompany, PBString sledgercode) {
		PBString ls_opco = PBString.DefaultValue;
		PBString ls_sledgerid = PBString.DefaultValue;
		PBLong returnvalue = PBLong.DefaultValue;
		PBInt ll_count = PBInt.DefaultValue;
		// Criteria are cleared first so that each retrieve filters only on the two keys added
		// below.
		clearselectcriteria();
		ls_sledgerid = "sledgerid";
		ls_opco = "opco";
		addselectcriteria( ls_sledgerid, PBSystemFunctions.String( sledgercode ), 1 );
		addselectcriteria( ls_opco, PBSystemFunctions.String( operatingcompany ), 1 );
		returnvalue = (PBLong) ids_data.of_saferetrieve();
		// Only an empty retrieve triggers the count check; an error code or a found row is
		// returned unchanged.
		if((bool) (returnvalue == 0)) {
			IPBValue[] countoutput;
			do {
				countoutput = new IPBValue[] { ll_count };
				PBSQL.Select( ((PBSessionBase) Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis,
					new DBStatement( new DBStatement( new string[] { "select count (*) from dba.sledger where sledgerid = ", "    and opco = ", "    " }, new IPBValue[] { sledgercode, operatingcompany } ), new DBOutputVarInfo[] { new DBOutputVarInfo(false) } ),
					new IPBValue[] { sledgercode, operatingcompany }, countoutput,
					new PBDataType[] { PBDataType.Int }, ids_data.itr_object );
				ll_count = (PBInt) countoutput[0];
			} while((bool) (!c__f_validateconnection.f_validateconnection( ids_data.itr_object ) ));
			// For example, with no extension row but one matching sledger row, the count is 1, so
			// a row holding both keys is added and 1 is returned.
			if((bool) (ll_count > 0)) {
				@new();
				setitem( 1, is_maintablename + "_" + ls_sledgerid, PBSystemFunctions.String( sledgercode ) );
				setitem( 1, is_maintablename + "_" + ls_opco, PBSystemFunctions.String( operatingcompany ) );
				// Resetting the status after the key setitem calls keeps those key values from
				// counting as edits of the row.
				ids_data.SetItemStatus( 1, 0, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified) );
				returnvalue = 1;
			}
		}
		return returnvalue;
	}

	[PBFunction("overrideinsert", new string[] {
}, PBModifier.None, PBFunctionType.Function)]
	public override PBLong overrideinsert() {
		PBLong returnvalue = PBLong.DefaultValue;
		PBString ls_opco = PBString.DefaultValue;
		PBString ls_sledgerid = PBString.DefaultValue;
		PBString ls_opcovalue = PBString.DefaultValue;
		PBString ls_sledgeridvalue = PBString.DefaultValue;
		ls_opco = "sledger_xtra_opco";
		ls_sledgerid = "sledger_xtra_sledgerid";
		ls_opcovalue = ids_data.GetItemString( 1, ls_opco );
		ls_sledgeridvalue = ids_data.GetItemString( 1, ls_sledgerid );
		// The insert is retried until f_validateconnection accepts the transaction.
		do {
			PBSQL.Insert( ((PBSessionBase) Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis,
				new DBStatement( new string[] { "insert INTO \"dba\".\"sledger_xtra\" (\"opco\",\"sledgerid\")VALUES (", ",", ")" }, new IPBValue[] { ls_opcovalue, ls_sledgeridvalue } ),
				new IPBValue[] { ls_opcovalue, ls_sledgeridvalue }, ids_data.itr_object );
		} while((bool) (!c__f_validateconnection.f_validateconnection( ids_data.itr_object ) ));
		returnvalue = ids_data.itr_object.SQLCode;
		// A SQLCode other than 0 is reported through dberror for row 1 of the primary buffer and
		// gives -1.
		if((bool) ! ( returnvalue == 0 ) ) {
			ids_data.dberror( ids_data.itr_object.SQLCode, ids_data.itr_object.SQLErrText, "", new PBDWBufferValue(PBDWBuffer.Primary), 1 );
			return -1;
		}
		// The key columns are marked unmodified once written, so they are not sent again as
		// changed values; the method returns the result of the second SetItemStatus.
		returnvalue = (PBLong) ids_data.SetItemStatus( 1, ls_opco, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified) );
		returnvalue = (PBLong) ids_data.SetItemStatus( 1, ls_sledgerid, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified) );
		return returnvalue;
	}

	[PBEvent("constructor")]
	[PBEventToken(PBEventTokens.pbm_constructor)]
	public override PBLong constructor() {
		base.constructor();
		// load builds its column names from this value plus "_" plus the key, for example
		// sledger_xtra_opco, the same names overrideinsert reads.
		is_maintablename = "sledger_xtra";
		return new PBLong(0);
	}

	[PBEvent("create" )]
	public override void create() {
		base.create();
	}

	[PBEvent("destroy" )]
	public override void destroy() {
		base.destroy();
	}

	public c__n_intdata_sledger_xtra() {
	  _init();
	}

	// An unbounded any array is loaded into a new instance, giving null when FromUnboundedAnyArray
	// returns zero or less; any other value is cast directly.
	public static explicit operator c__n_intdata_sledger_xtra(PBAny v) {
	  if (v.Value is PBUnboundedAnyArray) {
	    PBUnboundedAnyArray va = (PBUnboundedAnyArray) v.Value;
	    c__n_intdata_sledger_xtra val = new c__n_intdata_sledger_xtra();
	    if(val.FromUnboundedAnyArray(va) > 0)
	      return val;
	    else
	      return null;
	  }
	  else
	    return (c__n_intdata_sledger_xtra) v.Value;
	}

}
