/*
 * Keeps the proditem_xtra row for one product and operating company. It reads the row through the
 * inherited select criteria and ids_data, and writes it with a direct SQL insert. load(string,
 * string) retrieves by prodref and opco_code. When that finds nothing but the product exists in
 * dba.proditem, load adds a blank row carrying both keys, so the caller still gets one row.
 * overrideinsert writes row 1's opco_code and prodref to proditem_xtra, and the constructor sets
 * is_maintablename, the prefix load uses to build column names.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;

// Definition of the PowerBuilder Global User Object for 
// "c__n_intdata_proditem_xtra"
// 
[PBGroupAttribute("n_intdata_proditem_xtra",PBGroupType.Userobject,"","c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl",null,"dotnetxmlapi")]
[PBFieldInfoCollectionAttribute(new object[] {"is_maintablename", "quote_xtra", typeof( PBString)})]
internal partial class c__n_intdata_proditem_xtra : c__n_internaldataobj_detail_xtra
{

	// Returns -1 for any id without running a query, so loading by a single numeric key is refused
	// here.
	[PBFunctionAttribute("load",new String[] { "long" },PBModifier.AccessPublic,PBFunctionType.Function)]
	public override PBLong load(PBLong id)
	{

		return (PBLong)new PBInt( -1 ); 
	}


	[PBFunctionAttribute("load",new String[] { "string","string" },PBModifier.AccessPublic,PBFunctionType.Function)]
	public virtual PBLong load(PBString operatingcompany , PBString productcode)
	{
		PBString ls_collumn = PBString.DefaultValue,
			ls_value = PBString.DefaultValue;

		PBLong ll_rows = PBLong.DefaultValue;

		PBInt li_exists = PBInt.DefaultValue;

		// Criteria left from an earlier call are cleared, so the two added below are the only
		// filters.
		clearselectcriteria( );
		
		 ls_collumn = new PBString( "prodref" ); 
			
		 ls_value = new PBString( "opco_code" ); 
		
		 // ls_collumn and ls_value hold the bare column names prodref and opco_code; they are
		 // reused below to build the prefixed names passed to setitem.
		 addselectcriteria(ls_collumn, PBSystemFunctions.String(productcode),new PBInt( 1 ) );
		
		 addselectcriteria(ls_value, PBSystemFunctions.String(operatingcompany),new PBInt( 1 ) );
		
		 // Any result other than 0 is returned as it stands.
		 ll_rows = (PBLong)ids_data.of_saferetrieve( ); 
		
		// With no xtra row found, dba.proditem is checked first, so a blank xtra row is only made
		// for a product that exists there.
		if( (bool)((ll_rows == (PBLong)new PBInt( 0 )))) { 
			// The count query is sent again for as long as f_validateconnection reports the
			// transaction's connection as not valid.
			do	{
				IntPtr session = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis;
				string[] sqlParts = new string[ 3 ];
				sqlParts[0] = "select count (*) from dba.proditem where prodref = ";
				sqlParts[1] = "    and opco_code = ";
				sqlParts[2] = "    ";
				IPBValue[] sqlValues = new IPBValue[ 2 ];
				sqlValues[0] = (IPBValue)productcode;
				sqlValues[1] = (IPBValue)operatingcompany;
				DBOutputVarInfo[] outputInfo = new DBOutputVarInfo[ 1 ];
				outputInfo[0] = new DBOutputVarInfo( false );
				IPBValue[] inputValues = new IPBValue[ 2 ];
				inputValues[0] = (IPBValue)productcode;
				inputValues[1] = (IPBValue)operatingcompany;
				IPBValue[] outputValues = new IPBValue[ 1 ];
				outputValues[0] = (IPBValue)li_exists;
				PBDataType[] outputTypes = new PBDataType[ 1 ];
				outputTypes[0] = PBDataType.Int;
				// The two values fill the gaps after "prodref =" and "opco_code =" in that order,
				// and the single count comes back in outputValues[0].
				PBSQL.Select( session, new DBStatement( new DBStatement( sqlParts , sqlValues ), outputInfo ), inputValues, outputValues, outputTypes, (PBTransaction)ids_data.itr_object);
				li_exists = (PBInt)outputValues[0];
			} while((bool)!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
			// Example: a count of 1 adds one row keyed by the inputs and turns the result from 0
			// into 1, while a count of 0 leaves the result at 0.
			if( (bool)(((PBLong)li_exists > (PBLong)new PBInt( 0 )))) { 
				@new( );
				
				// Each name is is_maintablename, an underscore and the bare name, giving
				// proditem_xtra_prodref and proditem_xtra_opco_code, the same columns
				// overrideinsert reads.
				setitem((PBLong)new PBInt( 1 ) ,is_maintablename + new PBString( "_" ) + ls_collumn,PBSystemFunctions.String(productcode) );
				setitem((PBLong)new PBInt( 1 ) ,is_maintablename + new PBString( "_" ) + ls_value,PBSystemFunctions.String(operatingcompany) );
				// Column 0 addresses the whole row, which is marked NotModified in the primary
				// buffer right after its keys are set.
				ids_data.SetItemStatus((PBLong)new PBInt( 1 ) ,new PBInt( 0 ),new PBDWBufferValue(PBDWBuffer.Primary) ,new PBDWItemStatusValue(PBDWItemStatus.NotModified) );
				ll_rows = (PBLong)new PBInt( 1 ); 
			}
		}
		return ll_rows; 
	}


	// Inserts only row 1's opco_code and prodref, retrying while the connection fails validation.
	// A nonzero SQLCode goes to dberror and -1 is returned. Otherwise both key columns are marked
	// NotModified and the last SetItemStatus result is returned.
	[PBFunctionAttribute("overrideinsert",new String[] { },PBModifier.AccessPublic,PBFunctionType.Function)]
	public override PBLong overrideinsert()
	{
		PBLong ll_ret = PBLong.DefaultValue;

		PBString ls_xtracol = PBString.DefaultValue,
			ls_refcol = PBString.DefaultValue,
			ls_newref = PBString.DefaultValue,
			ls_newopco = PBString.DefaultValue;

		 ls_xtracol = new PBString( "proditem_xtra_opco_code" ); 
			
		 ls_refcol = new PBString( "proditem_xtra_prodref" ); 
				
		 ls_newopco = ids_data.GetItemString((PBLong)new PBInt( 1 ) ,ls_xtracol) ;
			
		 ls_newref = ids_data.GetItemString((PBLong)new PBInt( 1 ) ,ls_refcol) ;
		do	{
			IntPtr session = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis;
			string[] sqlParts = new string[ 3 ];
			sqlParts[0] = "insert INTO \"dba\".\"proditem_xtra\" (\"opco_code\",\"prodref\")VALUES (";
			sqlParts[1] = ",";
			sqlParts[2] = ")";
			IPBValue[] sqlValues = new IPBValue[ 2 ];
			sqlValues[0] = (IPBValue)ls_newopco;
			sqlValues[1] = (IPBValue)ls_newref;
			PBSQL.Insert( session, new DBStatement( sqlParts , sqlValues ), new IPBValue[] { (IPBValue)ls_newopco , (IPBValue)ls_newref } , (PBTransaction)ids_data.itr_object);
		} while((bool)!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
		 // SQLCode is read after the loop, so it reflects the last insert attempt.
		 ll_ret = ids_data.itr_object.SQLCode; 
		
		if( (bool)((ll_ret != (PBLong)new PBInt( 0 )))) { 
			 ids_data.dberror(ids_data.itr_object.SQLCode ,ids_data.itr_object.SQLErrText ,new PBString( "" ) ,new PBDWBufferValue(PBDWBuffer.Primary) ,(PBLong)new PBInt( 1 ) ); 
			return (PBLong)new PBInt( -1 ); 
		}
		
		else{
			ll_ret = (PBLong)ids_data.SetItemStatus((PBLong)new PBInt( 1 ),ls_xtracol,new PBDWBufferValue(PBDWBuffer.Primary) ,new PBDWItemStatusValue(PBDWItemStatus.NotModified) );
			
			ll_ret = (PBLong)ids_data.SetItemStatus((PBLong)new PBInt( 1 ),ls_refcol,new PBDWBufferValue(PBDWBuffer.Primary) ,new PBDWItemStatusValue(PBDWItemStatus.NotModified) );
		}
		return ll_ret ; 
	}


	// PB Event constructor
	//
	[PBEventAttribute( "constructor"  )]
	[PBEventTokenAttribute(PBEventTokens.PBM_CONSTRUCTOR)]
	public override PBLong constructor()
	{
		PBLong ll_ret = PBLong.DefaultValue;


		base.constructor();
		
		// Set after base.constructor, replacing any value the base gave it; the column names in
		// load and overrideinsert match this prefix.
		is_maintablename = new PBString( "proditem_xtra" );
			
		return new PBLong( 0 ); 
	}


	[PBEventAttribute( "create"  )]
    public override void create()
	{
        base.create();
	}



	[PBEventAttribute( "destroy"  )]
    public override void destroy()
	{
        base.destroy();
	}



	// This constructor is used when constructing an instance to
	// be embedded in another instance.
	//
	public c__n_intdata_proditem_xtra() { _init(); }
	// An unbounded any array becomes a new instance filled from it, or null when
	// FromUnboundedAnyArray returns 0 or less; any other value is cast directly.
	public static explicit operator c__n_intdata_proditem_xtra( PBAny v )
	{
		if(v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arrayValue = (PBUnboundedAnyArray)v.Value;
			c__n_intdata_proditem_xtra instance = new c__n_intdata_proditem_xtra();
			return (instance.FromUnboundedAnyArray(arrayValue) <= 0) ? null : instance;
		}
		else
			return (c__n_intdata_proditem_xtra)v.Value;
	}

}
