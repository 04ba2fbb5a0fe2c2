/*
 * Works out the selling price of quote line row 1 and writes the price, sell decimals, price type
 * ("S" when a price source matched, "L" otherwise), the description and sometimes the cost back
 * into the line. When the "use database pricing" option is "1", all of this goes to
 * calculatepriceanddiscount instead. Otherwise a bespoke "before" database function is asked
 * first. If it gives no price, the price is built from the product item, then stock-by-warehouse
 * values, then the ledger price list or the product-category price list, and a bespoke "after"
 * function may override the result. Prices travel as an integer plus a decimals count, and some
 * existence checks are cached in instance fields keyed on opco and ledger.
 */
using System;

using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;

	internal partial class c__n_intdata_quotelne : c__n_internaldataobj_detail
	{
		[PBFunctionAttribute(
			"calculateprice",
			new string[] { },
			PBModifier.Public,
			PBFunctionType.Function)]
		public virtual PBInt calculateprice()
		{
			PBInt li_rtn = PBInt.DefaultValue;
			PBInt il_rtn = PBInt.DefaultValue;
			PBInt li_pcrtn = PBInt.DefaultValue;
			PBInt li_decs = PBInt.DefaultValue;
			// Prices and costs are held as an integer amount plus a separate decimals count and
			// only become decimal values when scaled by 10 to that power.
			PBLong ll_rtnprice = PBLong.DefaultValue;
			PBLong ll_rtndecs = PBLong.DefaultValue;
			PBLong ll_price2 = PBLong.DefaultValue;
			PBLong ll_dec2 = PBLong.DefaultValue;
			PBDecimal ldc_cost = new PBDecimal( 0 );
			PBBoolean lb_overridecost = new PBBoolean( false );
			c__n_comdata_sledger ln_sledger = null;
			c__n_intdata_pricelist ln_intd_pricelist = null;
			c__n_intdata_pcpricelist ln_intd_pcpricelist = null;
			c__n_comdata_proditem ln_proditem = null;
			PBBoolean lb_match = new PBBoolean( false );
			PBBoolean lb_setdesc = new PBBoolean( false );
			PBDecimal ldc_price = new PBDecimal( 0 );
			PBDecimal ldc_qty = new PBDecimal( 0 );
			PBString ls_value = PBString.DefaultValue;
			PBString ls_pricelist = PBString.DefaultValue;
			PBString ls_opco = PBString.DefaultValue;
			PBString ls_prodref = PBString.DefaultValue;
			PBString ls_ledgercurr = PBString.DefaultValue;
			PBString ls_ledger = PBString.DefaultValue;
			PBString ls_proddesc = PBString.DefaultValue;
			PBString ls_linedesc = PBString.DefaultValue;
			PBString ls_currcode = PBString.DefaultValue;
			PBString ls_prodcateg = PBString.DefaultValue;
			PBString ls_pricelisttype = PBString.DefaultValue;
			PBLong ll_quoteno = PBLong.DefaultValue;
			c__n_comdata_stockbywarehouse ln_stockbywh = null;
			PBLong ll_currprice = PBLong.DefaultValue;
			PBLong ll_currdecs = PBLong.DefaultValue;
			PBString ls_currdesc = PBString.DefaultValue;
			// Database pricing ends the method here, so none of the header reads or line writes
			// below happen on that path.
			if( (this.getappobj().getsystemoption( 
				new PBString( "use database pricing" ) ) 
				== 
				new PBString( "1" )))
			{
				return this.calculatepriceanddiscount( 
					new PBBoolean( true ),
					new PBBoolean( false ) );
			}
			ln_sledger = this.getsledgerobject();
			// All header values come from header row 1 and all line values from line row 1, so
			// this prices a single line at a time.
			ll_quoteno = (PBLong)this.getquoteheaderobject().getitemnumber( 
				(PBLong)( new PBInt( 1 ) ),
				new PBString( "quotehdr_quoteno" ) );
			ls_ledgercurr = this.getquoteheaderobject().getitem( 
				(PBLong)( new PBInt( 1 ) ),
				new PBString( "quotehdr_fcurr" ) );
			// A null currency is turned into an empty string before it is passed as a SQL argument
			// and into the price list loads.
			if( PBSystemFunctions.IsNull( 
				(PBAny)ls_ledgercurr ) )
			{
				ls_ledgercurr = new PBString( "" );
			}
			ls_opco = this.getquoteheaderobject().getitem( 
				(PBLong)( new PBInt( 1 ) ),
				new PBString( "quotehdr_opco_code" ) );
			ls_ledger = this.getquoteheaderobject().getitem( 
				(PBLong)( new PBInt( 1 ) ),
				new PBString( "defaultledger" ) );
			ldc_qty.AssignFrom( 
				PBSystemFunctions.Dec( 
				(PBAny)this.getitemquantity( 
						(PBLong)( new PBInt( 1 ) ),
						new PBString( "quotelne_qty" ),
						(PBInt)( new PBInt( 2 ) ),
						(PBInt)( new PBInt( 1 ) )) ) );
			ls_prodref = this.getitem( 
				(PBLong)( new PBInt( 1 ) ),
				new PBString( "quotelne_cn_ref" ) );
			// This header value only matters at the product-item step: unless it is -1, the
			// product's overall-discount flag is copied into the line.
			li_decs = (PBInt)this.getquoteheaderobject().getitemnumber( 
				(PBLong)( new PBInt( 1 ) ),
				new PBString( "quotehdr_compoundoveralldiscount" ) );
			// Reset on every call so a category price found for an earlier line cannot pick the
			// branch for this one.
			this.ib_specialcategprice = 
				new PBBoolean( false );
			// Without a product reference or an opco nothing is priced and nothing is written to
			// the line; the 0 return tells this case apart from the normal return of 1.
			if(( ls_prodref == new PBString( "" ) )
				|
				( PBSystemFunctions.IsNull( 
					(PBAny)ls_prodref))
				|
				( ls_opco == new PBString( "" ) )
				|
				( PBSystemFunctions.IsNull( 
					(PBAny)ls_opco )))
			{
				return new PBInt( 0 );
			}
			// Starting from null means that if the bespoke function is absent, or leaves the price
			// null, the test below falls through to the price-list path.
			ll_rtnprice.SetNull();
			if( this.bespokefunctionexists( 
				new PBString( "xp_getcustomprice_before_byprodref" ) ) )
			{
				// The select runs again for as long as f_validateconnection reports false for the
				// transaction, so a dropped connection is retried rather than giving up.
				do
				{
					IPBValue[] args_7 = new IPBValue[3];
					args_7[0] = ll_rtnprice;
					args_7[1] = ll_rtndecs;
					args_7[2] = ls_linedesc;
					
					// The hook gets opco, product ref, ledger, ledger currency, quantity and quote
					// number, and its first row supplies price, decimals and a line description.
					PBSQL.Select(
						PBSession.CurrentSession.RTThis,
						new DBStatement(new DBStatement( 
							(new string[] { 
								"select top (1)sellprice,selldecimals,linedesc  from \"DBA\".\"xp_getcustomprice_before_byprodref\" (",
								",",
								",",
								",",
								",",
								",",
								")   ",}),new IPBValue[] { ls_opco, ls_prodref, ls_ledger, ls_ledgercurr, ldc_qty, ll_quoteno } ),
							new DBOutputVarInfo[] {
								new DBOutputVarInfo( 
									false ),
								new DBOutputVarInfo( 
									false ),
								new DBOutputVarInfo( 
									false )} ),
						new IPBValue[] { ls_opco, ls_prodref, ls_ledger, ls_ledgercurr, ldc_qty, ll_quoteno },
						args_7,
						new PBDataType[] { PBDataType.PBLong, PBDataType.PBLong, PBDataType.PBString },
						this.ids_data.itr_object);
					
					ll_rtnprice = (PBLong)args_7[0];
					ll_rtndecs = (PBLong)args_7[1];
					ls_linedesc = (PBString)args_7[2];
				}
				while(!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
				// Commit after the hook call has returned.
				this.ids_data.itr_object.of_commit();
			}
			if( !PBSystemFunctions.IsNull( 
				(PBAny)ll_rtnprice ) )
			{
				lb_match = new PBBoolean( true );
				lb_setdesc = new PBBoolean( true );
				// The hook's integer price is scaled by its own decimals, e.g. 12345 with 2
				// decimals gives 12345 * (1 / 10^2) = 123.45. This path also marks the description
				// to be written.
				ldc_price.AssignFrom( 
					(PBDecimal)((PBDouble)ll_rtnprice
						*
						((PBDouble)( new PBInt( 1 ) )
						/
						PBSystemFunctions.Pow( 
							(PBDouble)( new PBInt( 10 ) ),
							(PBDouble)ll_rtndecs))) );
			}
			else
			{
				// Both price list helpers are created only on this path, so the IsValid check near
				// the end is false when the "before" hook supplied the price.
				ln_intd_pricelist = (c__n_intdata_pricelist)base.CreateInstance( typeof( c__n_intdata_pricelist ), new object[0] );
				ln_intd_pricelist.setapplication( this.getappobj() );
				ln_intd_pcpricelist = (c__n_intdata_pcpricelist)base.CreateInstance( typeof( c__n_intdata_pcpricelist ), new object[0] );
				ln_intd_pcpricelist.setapplication( this.getappobj() );
				// The two warehouse-column existence flags are cached for the last opco seen, so
				// the query runs only when the opco changes between calls.
				if( !( is_exists_stockbywarehouse_opco == ls_opco ) )
				{
					// Both flags are preset to 1 and then replaced by the query's outputs.
					this.ii_exists_stockbywarehouse_sellprice = 
						new PBInt( 1 );
					this.ii_exists_stockbywarehouse_costprice = 
						new PBInt( 1 );
					this.is_exists_stockbywarehouse_opco = 
						ls_opco;
					do
					{
						IPBValue[] args_8 = new IPBValue[2];
						args_8[0] = this.ii_exists_stockbywarehouse_sellprice;
						args_8[1] = this.ii_exists_stockbywarehouse_costprice;
						
						// Each column returns 1 if any stockbywarehouse row for the opco has a
						// non-null value in it, otherwise 0.
						PBSQL.Select(
							PBSession.CurrentSession.RTThis,
							new DBStatement(new DBStatement( 
								(new string[] { 
									"select if exists (select *from dba.stockbywarehouse where opco = ",
									" and sellprice is not null)then 1 else 0 endif,   if exists (select *from dba.stockbywarehouse where opco = ",
									" and costprice is not null)then 1 else 0 endif     from sys.dummy ",}),new IPBValue[] { ls_opco, ls_opco } ),
								new DBOutputVarInfo[] {
									new DBOutputVarInfo( 
										false ),
									new DBOutputVarInfo( 
										false )} ),
							new IPBValue[] { ls_opco, ls_opco },
							args_8,
							new PBDataType[] { PBDataType.PBInt, PBDataType.PBInt },
							this.ids_data.itr_object);
						
						this.ii_exists_stockbywarehouse_sellprice = (PBInt)args_8[0];
						this.ii_exists_stockbywarehouse_costprice = (PBInt)args_8[1];
					}
					while(!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
				}
				// With no product item row the price stays 0 and lb_match stays false, so the line
				// gets type "L" and il_rtn keeps its initial value.
				li_rtn = (PBInt)this.getproditemobject().rowcount();
				if( ((PBLong)( li_rtn )) > ((PBLong)( new PBInt( 0 ) )) )
				{
					ln_proditem = this.getproditemobject();
					// The product's default selling price for today is the starting price;
					// everything below may replace it.
					ldc_price.AssignFrom( 
						PBSystemFunctions.Dec( 
							(PBAny)ln_proditem.getdefaultsellingprice( 
								(PBLong)( new PBInt( 1 ) ),
								PBSystemFunctions.Today(),
								new PBString( "" ),
								(PBInt)( new PBInt( 2 ) ),
								(PBInt)( new PBInt( 1 ) ),
								new PBBoolean( false ) ) ) );
					// The product's sell decimals are used to scale a warehouse sell price and are
					// the fallback decimals when a price list gives none above zero.
					il_rtn = (PBInt)PBSystemFunctions.Long( 
						(PBAny)ln_proditem.getitem( 
							(PBLong)( new PBInt( 1 ) ),
							new PBString( "proditem_selldecimals" ) ) );
					// The three discount flags come from the product first; a matching price list
					// or category price replaces them further down.
					this.ib_allowlinediscount = 
						ln_proditem.getitem( 
						(PBLong)( new PBInt( 1 ) ),
						new PBString( "proditem_allowlinediscount" ) ) == new PBString( "1" );
					this.ib_allowoveralldiscount = 
						ln_proditem.getitem( 
						(PBLong)( new PBInt( 1 ) ),
						new PBString( "proditem_allowoveralldiscount" ) ) == new PBString( "1" );
					this.ib_allowsettlementdiscont = 
						ln_proditem.getitem( 
						(PBLong)( new PBInt( 1 ) ),
						new PBString( "proditem_allowsettlementdiscount" ) ) == new PBString( "1" );
					// The header value read earlier decides whether the line's overall-discount
					// flag follows the product; the settlement flag below is always copied.
					if( li_decs != new PBInt( -1 ) )
					{
						ls_value = 
							ln_proditem.getitem( 
							(PBLong)( new PBInt( 1 ) ),
							new PBString( "proditem_allowoveralldiscount" ) );
						this.setitem( 
							(PBLong)( new PBInt( 1 ) ),
							new PBString( "quotelne_useoveralldiscount" ),
							ls_value );
					}
					ls_value = 
						ln_proditem.getitem( 
						(PBLong)( new PBInt( 1 ) ),
						new PBString( "proditem_allowsettlementdiscount" ) );
					this.setitem( 
						(PBLong)( new PBInt( 1 ) ),
						new PBString( "quotelne_usesettlementdiscount" ),
						ls_value );
					ln_proditem.getitem( 
						(PBLong)( new PBInt( 1 ) ),
						new PBString( "proditem_discmat" ) );
					ls_proddesc = 
						ln_proditem.getitem( 
						(PBLong)( new PBInt( 1 ) ),
						new PBString( "proditem_proddesc" ) );
					ll_dec2 = (PBLong)ln_proditem.getitemnumber( 
						(PBLong)( new PBInt( 1 ) ),
						new PBString( "proditem_costdecimals" ) );
					ll_price2 = (PBLong)ln_proditem.getitemnumber( 
						(PBLong)( new PBInt( 1 ) ),
						new PBString( "proditem_prodcost" ) );
					// Base cost is the product cost scaled by cost decimals, e.g. 875 with 2 cost
					// decimals gives 8.75.
					ldc_cost.AssignFrom( 
						(PBDecimal)((PBDouble)ll_price2
							*
							((PBDouble)( new PBInt( 1 ) )
							/
							PBSystemFunctions.Pow( 
								(PBDouble)( new PBInt( 10 ) ),
								(PBDouble)ll_dec2))) );
					// The warehouse row is only read when the cached flags show that at least one
					// of its price columns has data for this opco.
					if( ( ((PBLong)( this.ii_exists_stockbywarehouse_sellprice )) + ((PBLong)( this.ii_exists_stockbywarehouse_costprice ))) > ((PBLong)( new PBInt( 0 ) )) )
					{
						ln_stockbywh = this.getstockbywarehouseobject();
						if( ((PBLong)( ln_stockbywh.rowcount() ))
							>
							((PBLong)( new PBInt( 0 ) )) )
						{
							ll_price2 = 
								(PBLong)ln_stockbywh.getitemnumber( 
								(PBLong)( new PBInt( 1 ) ),
								new PBString( "stockbywarehouse_sellprice" ) );
							// A zero or null warehouse sell price leaves the product price in
							// place. A non-zero one is scaled by the product sell decimals, e.g.
							// 4500 with il_rtn 2 gives 45.00.
							if( ll_price2 != ((PBLong)( new PBInt( 0 ) ))
								&
								!PBSystemFunctions.IsNull( 
									(PBAny)ll_price2))
							{
								ldc_price.AssignFrom( 
									(PBDecimal)((PBDouble)ll_price2
										*
										((PBDouble)( new PBInt( 1 ) )
										/
										PBSystemFunctions.Pow( 
											(PBDouble)( new PBInt( 10 ) ),
											(PBDouble)il_rtn))) );
							}
							ll_price2 = 
								(PBLong)ln_stockbywh.getitemnumber( 
								(PBLong)( new PBInt( 1 ) ),
								new PBString( "stockbywarehouse_costprice" ) );
							// The warehouse cost, when non-zero and not null, is scaled by the
							// product cost decimals and is the only thing that sets
							// lb_overridecost.
							if( ll_price2 != ((PBLong)( new PBInt( 0 ) ))
								&
								!PBSystemFunctions.IsNull( 
									(PBAny)ll_price2))
							{
								ldc_cost.AssignFrom( 
									(PBDecimal)((PBDouble)ll_price2
										*
										((PBDouble)( new PBInt( 1 ) )
										/
										PBSystemFunctions.Pow( 
											(PBDouble)( new PBInt( 10 ) ),
											(PBDouble)ll_dec2))) );
								// Only this flag causes the cost fields to be written to the line
								// at the end.
								lb_overridecost = 
									new PBBoolean( true );
							}
						}
					}
					// The customer's price list code comes from sales ledger row 1, or stays empty
					// when there is no ledger row.
					ls_pricelist = new PBString( "" );
					if( ((PBLong)( ln_sledger.rowcount() ))
						>
						((PBLong)( new PBInt( 0 ) )) )
					{
						ls_pricelist = 
							ln_sledger.getitem( 
							(PBLong)( new PBInt( 1 ) ),
							new PBString( "sledger_pricelist" ) );
					}
					// The existence of category sell prices is cached per ledger and opco pair,
					// and it is looked up again whenever either one changes.
					if( !(this.is_exists_sptypesledgerid 
						== 
						ls_ledger
						&
						this.is_exists_sptypeopco
						== 
						ls_opco ) )
					{
						this.is_exists_sptypesledgerid = 
							ls_ledger;
						this.is_exists_sptypeopco = 
							ls_opco;
						this.ii_exists_cptypes = 
							new PBInt( 1 );
						do
						{
							IPBValue[] args_9 = new IPBValue[1];
							args_9[0] = this.ii_exists_cptypes;
							
							// The ledger code is matched against the pricegroup column, and only
							// pricetype 'S' rows count.
							PBSQL.Select(
								PBSession.CurrentSession.RTThis,
								new DBStatement(new DBStatement( 
									(new string[] { 
										"select    if exists (select *from dba.prodcatgpricelist where opco = ",
										" and pricegroup = ",
										" and pricetype ='S')then 1 else 0 endif     from sys.dummy ",}),new IPBValue[] { ls_opco, ls_ledger } ),
									new DBOutputVarInfo[] {
										new DBOutputVarInfo( 
											false )} ),
								new IPBValue[] { ls_opco, ls_ledger },
								args_9,
								new PBDataType[] { PBDataType.PBInt },
								this.ids_data.itr_object);
							
							this.ii_exists_cptypes = (PBInt)args_9[0];
						}
						while(!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
					}
					if( PBSystemFunctions.IsNull( 
						(PBAny)ls_ledgercurr ))
					{
						ls_ledgercurr = new PBString( "" );
					}
					li_rtn = new PBInt( 0 );
					ls_pricelisttype = new PBString( "" );
					ls_currcode = ls_ledgercurr;
					// A positive return is taken to mean the ledger price list holds a row for
					// this product. In that case its currency and price list type replace the
					// ledger currency and the empty type.
					li_rtn = (PBInt)ln_intd_pricelist.load(
						ls_opco,
						new PBString( "%" ),
						ls_ledger,
						ls_pricelist,
						ls_prodref,
						ls_currcode );
					if( ((PBLong)( li_rtn )) > ((PBLong)( new PBInt( 0 ) )) )
					{
						ls_currcode = 
							ln_intd_pricelist.getitem( 
							(PBLong)( new PBInt( 1 ) ),
							new PBString( "pricelist_currencycode" ) );
						ls_pricelisttype = 
							ln_intd_pricelist.getitem( 
							(PBLong)( new PBInt( 1 ) ),
							new PBString( "pricelist_pricelisttype" ) );
					}
					// The category price list is only tried when category sell prices exist for
					// this ledger and the ledger price list type is not "S".
					if( ( ((PBLong)( this.ii_exists_cptypes )) > ((PBLong)( new PBInt( 0 ) )) )
						&&
						( ls_pricelisttype != new PBString( "S" ) ) )
					{
						ls_prodcateg = 
							ln_proditem.getitem( 
							(PBLong)( new PBInt( 1 ) ),
							new PBString( "proditem_prodcateg" ) );
						li_pcrtn = (PBInt)ln_intd_pcpricelist.load( 
							ls_opco,
							new PBString( "S" ),
							ls_ledger,
							ls_prodref,
							ls_prodcateg,
							new PBString( "%" ),
							(PBLong)ldc_qty );
						if( ((PBLong)( li_pcrtn )) > ((PBLong)( new PBInt( 0 ) )) )
						{
							this.ib_specialcategprice = 
								new PBBoolean( true );
							ls_currcode = 
								ln_intd_pricelist.getitem( 
								(PBLong)( new PBInt( 1 ) ),
								new PBString( "ProdCatgPricelist_currencycode" ) );
						}
						// The category result stands in for the price list result only when the
						// ledger price list found nothing, so either source can open the branch
						// below.
						if( li_rtn == new PBInt( 0 ) )
						{
							li_rtn = li_pcrtn;
						}
					}
					if( ((PBLong)( li_rtn )) > ((PBLong)( new PBInt( 0 ) )) )
					{
						// When the category load succeeded it wins over a ledger price list, even
						// if that list also matched.
						if( this.ib_specialcategprice )
						{
							ll_price2 = 
								PBSystemFunctions.Long( 
									(PBAny)ln_intd_pcpricelist.getitem( 
									(PBLong)( new PBInt( 1 ) ),
									new PBString( "ProdCatgPricelist_selldecimals" ) ) );
							// Decimals come from the list row when greater than zero, otherwise
							// from the product, e.g. a list value of 0 with product decimals 2
							// gives 2.
							if( ll_price2 > ((PBLong)( new PBInt( 0 ) )) )
							{
								ll_rtndecs = ll_price2;
							}
							else
							{
								ll_rtndecs = (PBLong)il_rtn;
							}
							// A category price always allows line and settlement discount and
							// blocks overall discount, and the line flags are set to match ("0"
							// overall, "1" settlement).
							this.ib_allowlinediscount = 
								new PBBoolean( true );
							this.ib_allowoveralldiscount = 
								new PBBoolean( false );
							this.ib_allowsettlementdiscont = 
								new PBBoolean( true );
							ls_value = new PBString( "0" );
							this.setitem( 
								(PBLong)( new PBInt( 1 ) ),
								new PBString( "quotelne_useoveralldiscount" ),
								ls_value );
							ls_value = 
								new PBString( "1" );
							this.setitem( 
								(PBLong)( new PBInt( 1 ) ),
								new PBString( "quotelne_usesettlementdiscount" ),
								ls_value );
							// The currency starts as the ledger currency, and getsellingprice
							// fills the integer price, the discount percent field and the currency
							// through its ref arguments.
							ls_currcode = ls_ledgercurr;
							ln_intd_pcpricelist.getsellingprice( 
								ref ll_rtnprice,
								ref il_discountpercent,
								PBSystemFunctions.Today(),
								(PBLong)ldc_qty,
								ref ls_currcode );
						}
						else
						{
							ll_price2 = 
								PBSystemFunctions.Long( 
									(PBAny)ln_intd_pricelist.getitem( 
									(PBLong)( new PBInt( 1 ) ),
									new PBString( "pricelist_selldecimals" ) ) );
							if( ll_price2 > ((PBLong)( new PBInt( 0 ) )) )
							{
								ll_rtndecs = ll_price2;
							}
							else
							{
								ll_rtndecs = (PBLong)il_rtn;
							}
							// For a ledger price list, the discount flags and the line's overall
							// and settlement flags are taken from the price list row.
							this.ib_allowlinediscount = 
								ln_intd_pricelist.getitem( 
								(PBLong)( new PBInt( 1 ) ),
								new PBString( "pricelist_allowlinediscount" ) ) == new PBString( "1" );
							this.ib_allowoveralldiscount = 
								ln_intd_pricelist.getitem( 
								(PBLong)( new PBInt( 1 ) ),
								new PBString( "pricelist_allowoveralldiscount" ) ) == new PBString( "1" );
							this.ib_allowsettlementdiscont = 
								ln_intd_pricelist.getitem( 
								(PBLong)( new PBInt( 1 ) ),
								new PBString( "pricelist_allowsettlementdiscount" ) ) == new PBString( "1" );
							ls_value = 
								ln_intd_pricelist.getitem( 
								(PBLong)( new PBInt( 1 ) ),
								new PBString( "pricelist_allowoveralldiscount" ) );
							this.setitem( 
								(PBLong)( new PBInt( 1 ) ),
								new PBString( "quotelne_useoveralldiscount" ),
								ls_value );
							ls_value = 
								ln_intd_pricelist.getitem( 
								(PBLong)( new PBInt( 1 ) ),
								new PBString( "pricelist_allowsettlementdiscount" ) );
							this.setitem( 
								(PBLong)( new PBInt( 1 ) ),
								new PBString( "quotelne_usesettlementdiscount" ),
								ls_value );
							ls_linedesc = 
								this.getitem( 
									(PBLong)( new PBInt( 1 ) ),
									new PBString( "quotelne_desc" ) );
							// The line description is replaced by the price list description only
							// while it still equals the product description, so a description
							// changed by the user is kept.
							if( ls_linedesc == ls_proddesc )
							{
								ls_value = 
									ln_intd_pricelist.getitem( 
									(PBLong)( new PBInt( 1 ) ),
									new PBString( "pricelist_pricelistdesc" ) );
								this.setitem( 
									(PBLong)( new PBInt( 1 ) ),
									new PBString( "quotelne_desc" ),
									ls_value );
							}
							// The price list returns an integer price for today and the quantity,
							// which is then scaled by the decimals chosen above.
							ll_rtnprice = 
								ln_intd_pricelist.getsellingprice( 
								PBSystemFunctions.Today(),
								(PBLong)ldc_qty );
						}
						ldc_price.AssignFrom( 
							(PBDecimal)((PBDouble)ll_rtnprice
								*
								((PBDouble)( new PBInt( 1 ) )
								/
								PBSystemFunctions.Pow( 
									(PBDouble)( new PBInt( 10 ) ),
									(PBDouble)ll_rtndecs))) );
						// A match from either price list gives the line the "S" price type and the
						// price list currency.
						lb_match = new PBBoolean( true );
					}
				}
				// The "after" hook runs only on this path, never when the "before" hook already
				// supplied a price.
				ll_currprice.SetNull();
				if( this.bespokefunctionexists( 
					new PBString( "xp_getcustomprice_after_byprodref" ) ) )
				{
					do
					{
						IPBValue[] args_10 = new IPBValue[3];
						args_10[0] = ll_currprice;
						args_10[1] = ll_currdecs;
						args_10[2] = ls_currdesc;
						
						// The "after" hook also gets the price, decimals and description worked
						// out so far, so it can adjust or replace them.
						PBSQL.Select(
							PBSession.CurrentSession.RTThis,
							new DBStatement(new DBStatement( 
								(new string[] { 
									"select top (1)sellprice,selldecimals,linedesc  from \"DBA\".\"xp_getcustomprice_after_byprodref\" (",
									",",
									",",
									",",
									",",
									",",
									",",
									",",
									",",
									")   ",}),new IPBValue[] { ls_opco, ls_prodref, ls_ledger, ls_ledgercurr, ldc_qty, ll_quoteno, ll_rtnprice, ll_rtndecs, ls_linedesc } ),
								new DBOutputVarInfo[] {
									new DBOutputVarInfo( 
										false ),
									new DBOutputVarInfo( 
										false ),
									new DBOutputVarInfo( 
										false )} ),
							new IPBValue[] { ls_opco, ls_prodref, ls_ledger, ls_ledgercurr, ldc_qty, ll_quoteno, ll_rtnprice, ll_rtndecs, ls_linedesc },
							args_10,
							new PBDataType[] { PBDataType.PBLong, PBDataType.PBLong, PBDataType.PBString },
							this.ids_data.itr_object);
						
						ll_currprice = (PBLong)args_10[0];
						ll_currdecs = (PBLong)args_10[1];
						ls_currdesc = (PBString)args_10[2];
					}
					while(!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
					this.ids_data.itr_object.of_commit();
				}
				// A non-null price from the "after" hook replaces price, decimals and description
				// and counts as a match, even when no price list matched.
				if( !PBSystemFunctions.IsNull( 
					(PBAny)ll_currprice ) )
				{
					lb_setdesc = new PBBoolean( true );
					ll_rtnprice = ll_currprice;
					ll_rtndecs = ll_currdecs;
					ls_linedesc = ls_currdesc;
					lb_match = new PBBoolean( true );
					ldc_price.AssignFrom( 
						(PBDecimal)((PBDouble)ll_rtnprice
							*
							((PBDouble)( new PBInt( 1 ) )
							/
							PBSystemFunctions.Pow( 
								(PBDouble)( new PBInt( 10 ) ),
								(PBDouble)ll_rtndecs))) );
				}
			}
			// The description is written here only when a bespoke hook supplied it; price list
			// descriptions are set elsewhere.
			if( lb_setdesc )
			{
				this.setitem( 
					(PBLong)( new PBInt( 1 ) ),
					new PBString( "quotelne_desc" ),
					ls_linedesc );
			}
			if( lb_match )
			{
				// This repeats the description swap so that, when the ledger price list has a row,
				// a description set by a hook that still equals the product description gives way
				// to the price list description.
				if( PBSystemFunctions.IsValid( 
					(PBPowerObject)ln_intd_pricelist ) )
				{
					if( ((PBLong)( ln_intd_pricelist.rowcount() ))
						>
						((PBLong)( new PBInt( 0 ) )) )
					{
						ls_linedesc = 
							this.getitem( 
							(PBLong)( new PBInt( 1 ) ),
							new PBString( "quotelne_desc" ) );
						if( ls_linedesc == ls_proddesc )
						{
							ls_value = 
								ln_intd_pricelist.getitem( 
								(PBLong)( new PBInt( 1 ) ),
								new PBString( "pricelist_pricelistdesc" ) );
							this.setitem( 
								(PBLong)( new PBInt( 1 ) ),
								new PBString( "quotelne_desc" ),
								ls_value );
						}
					}
				}
				// A matched price is stored with the decimals chosen above, the currency found
				// during the lookup and sell price type "S".
				this.setitemnumber( 
					(PBLong)( new PBInt( 1 ) ),
					new PBString( "quotelne_selldecimals" ),
					(PBDouble)ll_rtndecs);
				this.setitemcurrency( 
					(PBLong)( new PBInt( 1 ) ),
					new PBString( "quotelne_price" ),
					PBSystemFunctions.String( 
						(PBAny)ldc_price ),
						ls_currcode,
						(PBInt)( new PBInt( 2 ) ),
						(PBInt)( new PBInt( 1 ) ));
				this.setitem( 
					(PBLong)( new PBInt( 1 ) ),
					new PBString( "quotelne_sellpricetype" ),
					new PBString( "S" ) );
			}
			else
			{
				// With no match the line keeps the product or warehouse price, the product sell
				// decimals, an empty currency and type "L".
				this.setitemnumber( 
					(PBLong)( new PBInt( 1 ) ),
					new PBString( "quotelne_selldecimals" ),
					(PBDouble)il_rtn);
				this.setitemcurrency( 
					(PBLong)( new PBInt( 1 ) ),
					new PBString( "quotelne_price" ),
					PBSystemFunctions.String( 
						(PBAny)ldc_price ),
						new PBString( "" ),
						(PBInt)( new PBInt( 2 ) ),
						(PBInt)( new PBInt( 1 ) ));
				this.setitem( 
					(PBLong)( new PBInt( 1 ) ),
					new PBString( "quotelne_sellpricetype" ),
					new PBString( "L" ) );
			}
			// The cost is written to the line only when a warehouse cost replaced the product
			// cost; otherwise the line's cost fields are left untouched.
			if( lb_overridecost )
			{
				this.setitemnumber( 
					(PBLong)( new PBInt( 1 ) ),
					new PBString( "quotelne_costdecimals" ),
					(PBDouble)ll_dec2);
				this.setitemcurrency( 
					(PBLong)( new PBInt( 1 ) ),
					new PBString( "quotelne_costprice" ),
					PBSystemFunctions.String( 
						(PBAny)ldc_cost ),
						new PBString( "" ),
						(PBInt)( new PBInt( 2 ) ),
						(PBInt)( new PBInt( 1 ) ));
			}
			// 1 is returned whenever pricing was attempted, whether or not a price source matched.
			return new PBInt( 1 );
		}
	}

