/*
 * Wraps one sales ledger record held in the inherited datastore ids_data, which the constructor
 * binds to the d_detail_sledger_offline data object. load retrieves the record by operating
 * company and ledger ID through a generated helper. createfrommodelaccount reuses load to read a
 * model account and turns that row into an unsaved copy with a blank ID.
 * createfrommodelfordivision picks the model from the division's country and VAT data, calls
 * createfrommodelaccount, then fills in the name and address. save gives any row whose ID is still
 * blank a formatted number from an auto-increment counter before handing over to the base save.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;

[PBGroup("n_intdata_sledger", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 xyz 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_sledger : c__n_internaldataobj_detail {


	[PBFunction("load", new string[] {
		"string",
		"string"
	}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBLong load(PBString operatingcompany, PBString salesledgerid) {
		// The two keys are packed into a string array bounded 1 to 2 and converted to an unbounded
		// any array to match the retrieve arguments; the retrieve result comes back widened to a
		// long.
		return (PBLong) of_saferetrieve_1_1875022546_1583897533( ids_data , (PBUnboundedAnyArray) new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] { 1, 2 }, false), new[] { operatingcompany, salesledgerid }).ToUnbounded(typeof(PBAny)) );
	}

	[PBFunction("createfrommodelaccount", new string[] {
		"string",
		"string"
	}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBInt createfrommodelaccount(PBString operatingcompany, PBString modelaccountid) {
		PBInt returnvalue = PBInt.DefaultValue;
		// Only a load result of 1 goes on to turn the model row into a new record; any other
		// result is returned with the row left as retrieved.
		returnvalue = (PBInt) load( operatingcompany, modelaccountid );
		if((bool) (returnvalue == 1)) {
			// Marking the retrieved row New means that, once the setitem calls below modify it,
			// the copy is written as an insert rather than as an update of the model account.
			ids_data.SetItemStatus( 1, 0, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.New) );
			// The blank ID is what save tests to decide that a new ledger number must be
			// generated.
			setitem( 1, "sledger_sledgerid", "" );
			setitem( 1, "sledger_modelaccountused", modelaccountid );
			setitem( 1, "sledger_tempaccount", "1" );
			setitem( 1, "sledger_ismodelaccount", "0" );
		}
		return returnvalue;
	}

	[PBFunction("save", new string[] {
		"boolean"
	}, PBModifier.None, PBFunctionType.Function)]
	public override PBInt save(PBBoolean autocommit) {
		PBLong ll_sledgerid = PBLong.DefaultValue;
		PBString salesledgerid = PBString.DefaultValue;
		PBString ls_format = PBString.DefaultValue;
		// A blank ID marks a record created from a model; rows loaded with an existing ID keep it
		// and skip numbering.
		if((bool) (getitem( 1, "sledger_sledgerid" ) == "")) {
			ls_format = getappobj().getsystemoption( new PBString("internal sales ledger ID format") );
			ll_sledgerid = getappobj().getautoincrement().of_increment_2_1438818035<c__n_tr>(ref io_transactionobject, new PBString("Sledger.sledgerid") );
			// A null number stops the save with -1 before any column is changed.
			if((bool) (PBSystemFunctions.IsNull( ll_sledgerid ))) {
				getappobj().geterror().throwerror( new PBString("Sales Order"), new PBString("An error occurred while trying to get a unique internal sales ledger number."), new PBAny(new PBIconValue(PBIcon.Exclamation)) );
				return new PBInt(-1);
			}
			// The number is formatted with the format string from the system option, so the stored
			// ID's shape depends on that setting.
			salesledgerid = PBSystemFunctions.String( ll_sledgerid, ls_format );
			setitem( 1, "sledger_sledgerid", salesledgerid );
			setitem( 1, "sledger_tempaccount", "1" );
		}
		return base.save( autocommit );
	}

	[PBFunction("createfrommodelfordivision", new string[] {
		"string",
		"long",
		"string",
		"string"
	}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBInt createfrommodelfordivision(PBString operatingcompany, PBLong divno, PBString vatcode, PBString model) {
		PBString ls_modelaccount = PBString.DefaultValue;
		c__n_comdata_division division = null;
		c__n_comdata_address address = null;
		PBString regmodel = PBString.DefaultValue;
		PBString vatmodel = PBString.DefaultValue;
		PBString countryname = PBString.DefaultValue;
		PBString ls_country = PBString.DefaultValue;
		// The division and its address must each load with a result of 1, otherwise -1 is returned
		// before any query runs.
		division = getappobj().getobjectfactory().getdivision();
		if((bool) (division.load( divno ) != 1)) {
			return new PBInt(-1);
		}
		address = getappobj().getobjectfactory().getaddress();
		if((bool) (address.load( PBSystemFunctions.Long( division.getitem( 1, "division_addrno" ) ) ) != 1)) {
			return new PBInt(-1);
		}
		// The address's country name is the value matched against country.country to find the VAT
		// country row for this operating company.
		ls_country = address.getitem( 1, "address_country" );
		IPBValue[] modeloutput;
		// The select is repeated until f_validateconnection accepts the transaction, and each pass
		// rebuilds the output array from the current variables.
		do {
			modeloutput = new IPBValue[] { regmodel, vatmodel, countryname };
			PBSQL.Select( ((PBSessionBase) Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis,
				new DBStatement( new DBStatement( new string[] { "select modelaccount,ecregmodelaccount,vatcountry.countrycode  from dba.vatcountry,dba.country where vatcountry.isocountry = country.countrycode and country.country = ", " and vatcountry.opco = ", "    " }, new IPBValue[] { ls_country, operatingcompany } ), new DBOutputVarInfo[] { new DBOutputVarInfo(false), new DBOutputVarInfo(false), new DBOutputVarInfo(false) } ),
				new IPBValue[] { ls_country, operatingcompany }, modeloutput,
				new PBDataType[] { PBDataType.String, PBDataType.String, PBDataType.String }, ids_data.itr_object );
			regmodel = (PBString) modeloutput[0];
			vatmodel = (PBString) modeloutput[1];
			countryname = (PBString) modeloutput[2];
		} while((bool) (!c__f_validateconnection.f_validateconnection( ids_data.itr_object ) ));
		// An explicit model always wins; otherwise the VAT model is used only when both vatcode
		// and the VAT model are non-empty, so vatcode "X" with an empty VAT model falls back to
		// the EC registration model.
		if((bool) (model == "")) {
			if((bool) (vatcode != "" & vatmodel != "")) {
				ls_modelaccount = vatmodel;
			}
			else {
				ls_modelaccount = regmodel;
			}
		}
		else {
			ls_modelaccount = model;
		}
		// -2 signals that no model account could be chosen, separate from the -1 load failures
		// above.
		if((bool) (ls_modelaccount == "")) {
			return new PBInt(-2);
		}
		// If the model does not load as exactly one row, its result is returned and no row changes.
		PBInt li_modelresult = createfrommodelaccount( operatingcompany, ls_modelaccount );
		if((bool) (li_modelresult != 1)) {
			return li_modelresult;
		}
		PBString divname = division.getitem( 1, "division_divname" );
		// A division with a blank name takes the name of its contact, built as forename, a space
		// and surname.
		if((bool) (divname == "")) {
			IPBValue[] nameoutput;
			do {
				nameoutput = new IPBValue[] { divname };
				PBSQL.Select( ((PBSessionBase) Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis,
					new DBStatement( new DBStatement( new string[] { "select string (forename,' ',surname) from dba.contact where contact.divno = ", "    " }, new IPBValue[] { divno } ), new DBOutputVarInfo[] { new DBOutputVarInfo(false) } ),
					new IPBValue[] { divno }, nameoutput,
					new PBDataType[] { PBDataType.String }, ids_data.itr_object );
				divname = (PBString) nameoutput[0];
			} while((bool) (!c__f_validateconnection.f_validateconnection( ids_data.itr_object ) ));
		}
		// These values overwrite the name and address copied from the model with the division's
		// own, and the country code comes from the VAT country row.
		setitem( 1, "sledger_name", divname );
		setitem( 1, "sledger_address1", address.getitem( 1, "address_address1" ) );
		setitem( 1, "sledger_address2", address.getitem( 1, "address_address2" ) );
		setitem( 1, "sledger_address3", address.getitem( 1, "address_address3" ) );
		setitem( 1, "sledger_address4", address.getitem( 1, "address_address4" ) );
		setitem( 1, "sledger_postcode", address.getitem( 1, "address_postcode" ) );
		setitem( 1, "sledger_country", address.getitem( 1, "address_country" ) );
		setitem( 1, "sledger_countrycode", countryname );
		setitem( 1, "sledger_vatregcode", vatcode );
		return new PBInt(1);
	}

	[PBEvent("create" )]
	public override void create() {
		base.create();
	}

	[PBEvent("destroy" )]
	public override void destroy() {
		base.destroy();
	}

	[PBEvent("constructor")]
	[PBEventToken(PBEventTokens.pbm_constructor)]
	public override PBLong constructor() {
		base.constructor();
		// Column names used elsewhere in this class, such as sledger_sledgerid, come from this
		// data object.
		ids_data.DataObject = new PBString("d_detail_sledger_offline");
		return new PBLong(0);
	}

	/// <summary>
	/// Copies the argument array into a fresh unbounded any array before calling the datastore's
	/// retrieve.
	/// </summary>
	public PBInt of_saferetrieve_1_1875022546_1583897533( c__n_ds this__object, PBArray args ) { PBArray arguments = new PBUnboundedAnyArray(); arguments.AssignFrom(args); PBInt rtn = this__object.of_saferetrieve_1_1875022546(arguments); return rtn; }

	public c__n_intdata_sledger() {
	  _init();
	}

	/// <summary>
	/// An unbounded any array is loaded into a new instance, giving null when FromUnboundedAnyArray
	/// returns zero or less; any other value is cast directly.
	/// </summary>
	public static explicit operator c__n_intdata_sledger(PBAny v) {
	  if (v.Value is PBUnboundedAnyArray) {
	    PBUnboundedAnyArray va = (PBUnboundedAnyArray) v.Value;
	    c__n_intdata_sledger val = new c__n_intdata_sledger();
		if(val.FromUnboundedAnyArray(va) > 0)
	      return val;
	    else
	      return null;
	  }
	  else
	    return (c__n_intdata_sledger) v.Value;
	}

}
