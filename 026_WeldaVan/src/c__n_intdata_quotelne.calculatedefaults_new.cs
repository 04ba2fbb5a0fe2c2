using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.DB;
using System;
using System.Windows.Forms;

partial class c__n_intdata_quotelne : c__n_internaldataobj_detail
{
	#region Events
	#endregion

	#region Functions
	[PBFunctionAttribute("bespokefunctionexists", new string[]{"string"}, PBModifier.Public, PBFunctionType.UserFunction)]
	public virtual PBBoolean bespokefunctionexists ( PBString functionname )
	{
		// The flags are fetched only once per instance; an empty string means not yet loaded, so
		// later calls reuse the cached flags without another database round trip.
		if ( is_bespokefunctionsexist == "" ) {
			// The select is repeated until f_validateconnection accepts the transaction, so a
			// dropped connection leads to a retry rather than an empty flag string.
			do {
				IPBValue[] parmList = new IPBValue[]{(IPBValue)(is_bespokefunctionsexist)}; PBSQL.Select ( ((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement("select dba.detail_pricingfunctions () from sys.dummy ", null), new DBOutputVarInfo[]{new DBOutputVarInfo(false)}), null, parmList, new PBDataType[]{PBDataType.String}, ids_data.itr_object ); is_bespokefunctionsexist = (PBString)parmList[0]; 			} while ( ! c__f_validateconnection.f_validateconnection ( ids_data.itr_object ) );
		};
		switch ( functionname.Value ) {
			case "xp_getcustomprice_before_byprodref":
				// Each routine is one character position in the returned string, "1" meaning
				// installed; if the string is shorter than the position, Mid gives an empty string
				// and the answer is false.
				return PBSystemFunctions.Mid( is_bespokefunctionsexist, new PBInt(1), new PBInt(1) ) == "1";
			case "xp_getcustomprice_after_byprodref":
				return PBSystemFunctions.Mid( is_bespokefunctionsexist, new PBInt(2), new PBInt(1) ) == "1";
			case "xp_getcustomdiscount_before_byprodref":
				return PBSystemFunctions.Mid( is_bespokefunctionsexist, new PBInt(3), new PBInt(1) ) == "1";
			case "xp_getcustomdiscount_after_byprodref":
				return PBSystemFunctions.Mid( is_bespokefunctionsexist, new PBInt(4), new PBInt(1) ) == "1";
		};//End switch

		// Any routine name not listed above is reported as absent.
		return new PBBoolean(false);
	}

	#region 'setquoteheaderobject' overloads
	[PBFunctionAttribute("setquoteheaderobject", new string[]{"ref n_comdata_quote"}, PBModifier.Public, PBFunctionType.UserFunction)]
	public virtual PBInt setquoteheaderobject_1_1765467635<T0>( ref T0 quotehdr ) where T0 : c__n_comdata_quote
	{
		// Later reads of the header through getquoteheaderobject depend on this reference, so it
		// has to be set before calculatedefaults_new runs.
		in_quotehdr = (c__n_comdata_quote)(object)quotehdr;

		return new PBInt(1);
	}
	#endregion

	#region 'calculatepriceanddiscount' overloads
	[PBFunctionAttribute("calculatepriceanddiscount", new string[]{}, PBModifier.Public, PBFunctionType.UserFunction)]
	public virtual PBInt calculatepriceanddiscount ( )
	{
		// The no-argument form passes true for both flags.
		return this.calculatepriceanddiscount ( new PBBoolean(true), new PBBoolean(true) );
	}
	#endregion

	#region 'calculatedefaults_new' overloads
	[PBFunctionAttribute("calculatedefaults_new", new string[]{}, PBModifier.Public, PBFunctionType.UserFunction)]
	public virtual PBInt calculatedefaults_new ( )
	{
		PBLong ll_qno = new PBLong();
		PBString ls_cnc = new PBString();
		PBLong ll_rtn = new PBLong();
		PBString ls_desc = new PBString();
		PBString ls_string = new PBString();
		PBString ls_purchase_curr = new PBString();
		c__n_ds lds_itemdetails = null;
		PBInt li_overalldiscountinstruction = new PBInt();
		PBDecimal ld_settlementdiscount = new PBDecimal(0);
		PBString ls_opco_code = new PBString();

		/////////////////////////////////////////////////////////////////
		// Settle the Quotation Line so that it has the correct set of //
		// Default values from Quote Header etc.                       //
		/////////////////////////////////////////////////////////////////

		// Initialize the Retrieve Variables
		ll_qno = (PBLong)(getitemnumber( new PBInt(1), "quotelne_quoteno" ));
		// The quote number and this reference are the two retrieval arguments for
		// d_sp_calculatedefaults; an empty or null reference means a freeform line with no
		// product.
		ls_cnc = (PBString)(getitem( new PBInt(1), "quotelne_cn_ref" ));

		// DO we want to settle based upon the overall discount percent or 
		// the overall discount calculated from the compound?
		li_overalldiscountinstruction = (PBInt)(getquoteheaderobject().getitemnumber( new PBInt(1), "quotehdr_compoundoveralldiscount" ));
		// The header stores the percentage as a fraction; it is multiplied by 100 when copied to
		// the line, so 0.025 becomes a line discount of 2.5.
		ld_settlementdiscount.AssignFrom((PBDecimal)(getquoteheaderobject().getitemnumber( new PBInt(1), "quotehdr_overalldiscountpercent" )));

		// We want to settle an opco level and we first need to set the field
		ls_opco_code = (PBString)(getquoteheaderobject().getitem( new PBInt(1), "quotehdr_opco_code" ));
		// The opco code is written onto the line before the retrieve.
		this.setitem( new PBInt(1), "quotelne_opco_code", ls_opco_code );

		// Now we get the datastore to settle itself
		lds_itemdetails = (c__n_ds)(base.CreateInstance(typeof(c__n_ds), new object[]{}));
		// This datastore is created on every call, and the product details below are read from its
		// first row only.
		lds_itemdetails.DataObject = "d_sp_calculatedefaults";

		// And set the transaction object to be correct
		lds_itemdetails.of_settransobject( this.io_transactionobject );

		// Now retrieve the datastore (which will run the script)
		ll_rtn = (PBLong)(lds_itemdetails.Retrieve( ll_qno, ls_cnc ));

		// Check the return code
		if ( ll_rtn < new PBLong(1) ) {
			// After Quote Creation & Product Lookup problems, we just want
			// the program to quit - if the return code is less than zero 
			// then return it here. The calling code will deal with it.

			// Return the Retrieve's return code
			return (PBInt)(ll_rtn);
		};

		// Now copy over the data from the returned dataobject
		// Lets make sure that we have a line position number
		// first ...
		if ( ( getitem( new PBInt(1), "quotelne_lineno" ) == "" ) | ( getitem( new PBInt(1), "quotelne_lineno" ) == "0" ) ) {
			// A blank or "0" line number means the line has no position yet, so one is assigned
			// before any values are copied.
			this.setlineposition( new PBInt(0) );
		};

		// Decide if we're settling off product details or not
		if ( PBSystemFunctions.Trim(ls_cnc) == "" | PBSystemFunctions.IsNull(ls_cnc) ) {
			// No Item (Product) so we need to set everything freeform for the line

			// First, we reset the "whole lot" 
			this.setitem( new PBInt(1), "quotelne_desc", "" );
			// The freeform defaults are written first; the copy from the retrieved row further
			// down runs in both cases, so any column that row supplies replaces these values.
			this.setitem( new PBInt(1), "quotelne_qtlnmemo", "" );
			this.setitem( new PBInt(1), "quotelne_qtytype", "D" );
			this.setitem( new PBInt(1), "quotelne_qtydecimal", "0" );
			this.setitem( new PBInt(1), "quotelne_qtyfactor", "0" );
			this.setitem( new PBInt(1), "quotelne_allowsplit", "0" );
			this.setitem( new PBInt(1), "quotelne_stocked", "0" );
			this.setitem( new PBInt(1), "quotelne_pack", "0" );
			this.setitem( new PBInt(1), "quotelne_costdecimals", "2" );
			this.setitem( new PBInt(1), "quotelne_selldecimals", "2" );
			this.setitem( new PBInt(1), "quotelne_price", "0" );
			this.setitem( new PBInt(1), "quotelne_costprice", "0" );

			// Instruction from Quote Header;
			// 1 = Apply to total
			// 0 = Apply to each product 
			// -1 = Do not apply to either
			// and Default Always to line
			switch ( li_overalldiscountinstruction.Value ) {
				// The quote header discount instruction: 1 applies to the total, 0 applies to each
				// product, -1 applies to neither.
				case 1:
					this.ib_allowoveralldiscount = new PBBoolean(true);
					this.setitem( new PBInt(1), "quotelne_useoveralldiscount", "1" );
					this.setitemnumber( new PBInt(1), "quotelne_discount", new PBInt(0) );
					break;
				case 0:
					this.ib_allowoveralldiscount = new PBBoolean(false);
					this.setitem( new PBInt(1), "quotelne_useoveralldiscount", "0" );
					// With per-product application the header percentage becomes the line
					// discount, and the overall discount is switched off for the line.
					this.setitemnumber( new PBInt(1), "quotelne_discount", ( ld_settlementdiscount * new PBDecimal(100) ) );
					break;
				case -1:
					this.ib_allowoveralldiscount = new PBBoolean(true);
					this.setitem( new PBInt(1), "quotelne_useoveralldiscount", "0" );
					this.setitemnumber( new PBInt(1), "quotelne_discount", new PBInt(0) );
					break;
				default:
					// An unknown instruction is reported, and the line then falls back to no
					// overall discount and a zero line discount.
					getappobj().geterror().throwerror( "CalculateDefaults Error", ("Unknown value for sledger.compoundoveralldiscount") );

					// Default out
					this.ib_allowoveralldiscount = new PBBoolean(false);
					this.setitem( new PBInt(1), "quotelne_useoveralldiscount", "0" );
					this.setitemnumber( new PBInt(1), "quotelne_discount", new PBInt(0) );
					break;
			};//End switch

			// Always default to Settlement Discount
			this.setitem( new PBInt(1), "quotelne_usesettlementdiscount", "1" );

			// No Warehouse Code
			ls_string = "";
			this.setitem( new PBInt(1), "quotelne_warehousecode", ls_string );
		};

		// Now take the Item Master Details and place into theLine
		ls_string = lds_itemdetails.GetItemString( new PBInt(1), "proddesc" );
		// From here the line takes its values from row 1 of the retrieved defaults, whether or not
		// a product reference was given.
		this.setitem( new PBInt(1), "quotelne_Desc", ls_string );
		ls_string = lds_itemdetails.GetItemString( new PBInt(1), "extendeddesc" );
		this.setitem( new PBInt(1), "quotelne_qtlnmemo", ls_string );
		// Numeric columns are turned into strings, because setitem is called with string values.
		ls_string = PBSystemFunctions.String( (PBAny)(lds_itemdetails.GetItemNumber( new PBInt(1), "allowsplit" )) );
		this.setitem( new PBInt(1), "quotelne_allowsplit", ls_string );
		ls_string = lds_itemdetails.GetItemString( new PBInt(1), "qtytype" );
		this.setitem( new PBInt(1), "quotelne_qtytype", ls_string );
		ls_string = PBSystemFunctions.String( (PBAny)(lds_itemdetails.GetItemNumber( new PBInt(1), "qtydecimal" )) );
		this.setitem( new PBInt(1), "quotelne_qtydecimal", ls_string );
		ls_string = PBSystemFunctions.String( (PBAny)(lds_itemdetails.GetItemNumber( new PBInt(1), "qtyfactor" )) );
		this.setitem( new PBInt(1), "quotelne_qtyfactor", ls_string );
		ls_string = PBSystemFunctions.String( (PBAny)(lds_itemdetails.GetItemNumber( new PBInt(1), "stocked" )) );
		this.setitem( new PBInt(1), "quotelne_stocked", ls_string );
		ls_string = lds_itemdetails.GetItemString( new PBInt(1), "pack" );
		this.setitem( new PBInt(1), "quotelne_pack", ls_string );
		ls_string = PBSystemFunctions.String( (PBAny)(lds_itemdetails.GetItemNumber( new PBInt(1), "selldecimals" )) );
		this.setitem( new PBInt(1), "quotelne_selldecimals", ls_string );
		ls_string = PBSystemFunctions.String( (PBAny)(lds_itemdetails.GetItemNumber( new PBInt(1), "costdecimals" )) );
		this.setitem( new PBInt(1), "quotelne_costdecimals", ls_string );
		ls_string = lds_itemdetails.GetItemString( new PBInt(1), "unitdescription" );
		this.setitem( new PBInt(1), "quotelne_unitdescription", ls_string );
		ls_string = PBSystemFunctions.String( (PBAny)(lds_itemdetails.GetItemNumber( new PBInt(1), "price" )) );
		// The price and cost are set with an empty currency, while the purchase cost below is set
		// in the product's purchase currency.
		this.setitemcurrency( new PBInt(1), "quotelne_price", ls_string, new PBString(""), new PBInt(0), new PBInt(1) );
		ls_string = PBSystemFunctions.String( (PBAny)(lds_itemdetails.GetItemNumber( new PBInt(1), "cost" )) );
		this.setitemcurrency( new PBInt(1), "quotelne_costprice", ls_string, new PBString(""), new PBInt(0), new PBInt(1) );

		// Copy the Purchase details
		ls_purchase_curr = lds_itemdetails.GetItemString( new PBInt(1), "purchasecurrency" );
		// The purchase currency must be read before the purchase cost, which is converted using
		// it.
		this.setitem( new PBInt(1), "quotelne_purchasecurrency", ls_purchase_curr );
		ls_string = PBSystemFunctions.String( (PBAny)(lds_itemdetails.GetItemNumber( new PBInt(1), "purchasecostdecimals" )) );
		this.setitem( new PBInt(1), "quotelne_purchasecostdecimals", ls_string );
		ls_string = PBSystemFunctions.String( (PBAny)(lds_itemdetails.GetItemNumber( new PBInt(1), "purchasecost" )) );
		this.setitemcurrency( new PBInt(1), "quotelne_purchasecost", ls_string, ls_purchase_curr, new PBInt(0), new PBInt(1) );

		// Now Fetch The Spendmenu "spendmenu.allow_discount_amount" 
		// Normally we would get this from the Item but we've already
		// detatched the data

		ib_allowlinediscount = (lds_itemdetails.GetItemNumber( new PBInt(1), "allowlinediscount" ) == new PBInt(1));

		// Decide on which discount to apply
		switch ( li_overalldiscountinstruction.Value ) {
			case 1:
				// Both the Product Allow Overall Discount AND
				// the Quote Header Instruction is to apply to 
				// overall
				ls_string = PBSystemFunctions.String( (PBAny)(lds_itemdetails.GetItemNumber( new PBInt(1), "allowoveralldiscount" )) );
				// Under instruction 1 the line only takes the overall discount when the product
				// allows it, so this case is the one that depends on the product flag.
				this.ib_allowoveralldiscount = ls_string == "1";
				this.setitem( new PBInt(1), "quotelne_useoveralldiscount", ls_string );
				this.setitemnumber( new PBInt(1), "quotelne_discount", new PBInt(0) );
				break;
			case 0:
				this.ib_allowoveralldiscount = new PBBoolean(false);
				this.setitem( new PBInt(1), "quotelne_useoveralldiscount", "0" );
				this.setitemnumber( new PBInt(1), "quotelne_discount", ( ld_settlementdiscount * new PBDecimal(100) ) );
				break;
			case -1:
				this.ib_allowoveralldiscount = new PBBoolean(true);
				this.setitem( new PBInt(1), "quotelne_useoveralldiscount", "0" );
				this.setitemnumber( new PBInt(1), "quotelne_discount", new PBInt(0) );
				break;
			default:
				// An unknown instruction is reported here as well, and the line falls back to the
				// same defaults as in the freeform case.
				getappobj().geterror().throwerror( "CalculateDefaults Error", ("Unknown value for sledger.compoundoveralldiscount") );

				// Default out
				this.ib_allowoveralldiscount = new PBBoolean(false);
				this.setitem( new PBInt(1), "quotelne_useoveralldiscount", "0" );
				this.setitemnumber( new PBInt(1), "quotelne_discount", new PBInt(0) );
				break;
		};//End switch

		// Now Fetch from the return 
		ls_string = PBSystemFunctions.String( (PBAny)(lds_itemdetails.GetItemNumber( new PBInt(1), "allowsettlementdiscount" )) );
		// This replaces the "always settlement discount" default set for freeform lines with the
		// product's own setting.
		this.ib_allowsettlementdiscont = ls_string == "1";
		this.setitem( new PBInt(1), "quotelne_usesettlementdiscount", ls_string );

		// Now Settle some new Logic - add the default warehouse into the quote line
		// This Warehouse is defaulting from the Product record.
		ls_string = lds_itemdetails.GetItemString( new PBInt(1), "defaultwarehouse" );
		// The product's default warehouse replaces the empty warehouse set for freeform lines.
		this.setitem( new PBInt(1), "quotelne_warehousecode", ls_string );

		// Finally Set the VAT Flag
		this.calculatevatpercentage( new PBBoolean(true) );

		// 1 means success; a retrieve result below 1 is returned earlier, before any product
		// values are applied.
		return new PBInt(1);
	}
	#endregion

	#endregion
}
