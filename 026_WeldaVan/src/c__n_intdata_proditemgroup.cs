/*
 * Gives access to the proditemgroup detail table. The constructor names the table and points
 * ids_data at the data object d_detail_proditemgroup. load then retrieves by group code and
 * operating company through the of_saferetrieve wrapper, and setprimarykey assigns nothing and
 * returns 1 for either state.
 */
using System;
using Sybase.PowerBuilder;

// Definition of the PowerBuilder Global User Object for 
// "c__n_intdata_proditemgroup"
// 
[PBGroupAttribute("n_intdata_proditemgroup",PBGroupType.Userobject,"","c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl",null,"dotnetxmlapi")]
internal partial class c__n_intdata_proditemgroup : c__n_internaldataobj_detail
{

	[PBFunctionAttribute("setprimarykey",new String[] { "boolean" },PBModifier.AccessPrivate,PBFunctionType.Function)]
	public override PBInt setprimarykey(PBBoolean state)
	{

		return new PBInt( 1 );
	}


	[PBFunctionAttribute("load",new String[] { "string","string" },PBModifier.AccessPublic,PBFunctionType.Function)]
	public virtual PBLong load(PBString groupcode , PBString opcocode)
	{
		// Both codes go into a string array with bounds 1 to 2, groupcode first and opcocode
		// second, converted to an unbounded any array as the retrieval arguments for ids_data.
		return (PBLong)of_saferetrieve_1_1875022546_1583897533(ids_data, (PBUnboundedAnyArray)(new PBBoundedStringArray( new PBArray.ArrayBounds( new int[] { 1 , 2 } , false ) , new PBString[] { PBSystemFunctions.String( groupcode ) , PBSystemFunctions.String( opcocode ) } )).ToUnbounded(typeof(PBAny)) );
	}


	// PB Event create
	//
	[PBEventAttribute( "create"  )]
    public override void create()
	{
        base.create();
	}


	// PB Event destroy
	//
	[PBEventAttribute( "destroy"  )]
    public override void destroy()
	{
        base.destroy();
	}


	[PBEventTokenAttribute(PBEventTokens.PBM_CONSTRUCTOR)]
	[PBEventAttribute( "constructor"  )]
	public override PBLong constructor()
	{
		PBLong ll_ret = PBLong.DefaultValue;

		base.constructor();
		
		// The table name is set before DataObject because the data object name is built from it as
		// d_detail_proditemgroup.
		is_maintablename = new PBString( "proditemgroup" );
		ids_data.DataObject=new PBString( "d_detail_" ) + is_maintablename;
		
		return new PBLong( 0 );
	}


	// PBNI Method of_saferetrieve_1_1875022546_1583897533
	public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
	{
		// The arguments are copied into a new unbounded any array before the call, and the result
		// of of_saferetrieve_1_1875022546 on the given object is returned unchanged.
		PBArray argsCopy = new PBUnboundedAnyArray();
		argsCopy.AssignFrom( args );
		PBInt result = this__object.of_saferetrieve_1_1875022546( argsCopy );
		return result;
	}



	// This constructor is used when constructing an instance to
	// be embedded in another instance.
	//
	public c__n_intdata_proditemgroup() { _init(); }
	/// <summary>
	/// An unbounded any array becomes a new instance filled from it, or null when
	/// FromUnboundedAnyArray returns 0 or less; any other value is cast directly.
	/// </summary>
	public static explicit operator c__n_intdata_proditemgroup( PBAny v )
	{
		if(v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arrayValue = (PBUnboundedAnyArray)v.Value;
			c__n_intdata_proditemgroup instance = new c__n_intdata_proditemgroup();
			return (instance.FromUnboundedAnyArray(arrayValue) <= 0) ? null : instance;
		}
		else
			return (c__n_intdata_proditemgroup)v.Value;
	}

}
