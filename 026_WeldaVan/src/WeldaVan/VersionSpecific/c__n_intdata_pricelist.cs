/*
 * Loads price-list rows and computes a selling price from them. load passes six lookup values to a
 * retrieve helper on ids_data, turning a blank or null price-list code into "*". getsellingprice
 * reads the first row of this object: it starts from the base price and lets the next price or the
 * sale price replace it. Up to ten quantity tiers can then override that choice. The constructor
 * assigns the DataObject of ids_data after the base constructor runs.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using Sybase.PowerBuilder;

	[PBGroup("n_intdata_pricelist", PBGroupType.NonVisual, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_intdata_pricelist : c__n_internaldataobj_detail
	{
		#region Group Declarations: n_intdata_pricelist
		/// <summary>
		/// Returns -1 when there are no rows. The row number is held in retVal, which is 1 from
		/// then on.
		/// </summary>
		public virtual PBLong getsellingprice ( PBDate pricedate, PBLong quantity ) {
			PBLong retVal = default(PBLong);
			PBLong lPrice = default(PBLong);
			PBLong lSalePrice = default(PBLong);
			PBLong lNextPrice = default(PBLong);
			PBLong lReturnPrice = default(PBLong);
			PBLong lFQuantity = default(PBLong);
			PBLong lFQtyPrice = default(PBLong);
			PBLong lFQtySalePrice = default(PBLong);
			PBLong lFQtyNextPrice = default(PBLong);
			PBInt i = default(PBInt);
			PBDate dSaleFrom = default(PBDate);
			PBDate dSaleTo = default(PBDate);
			PBDate dNextFrom = default(PBDate);
			
			if( ((PBBool)(this.rowcount() > (PBLong)(new PBInt(0)))) ) {
				retVal = (PBLong)(new PBInt(1));
			} else {
				return (PBLong)(new PBInt(-1));
			}
			
			lPrice = PBSystemFunctions.Long(this.getitem(retVal, new PBString("pricelist_sellingprice")));
			
			lSalePrice = PBSystemFunctions.Long(this.getitem(retVal, new PBString("pricelist_saleprice")));
			
			lNextPrice = PBSystemFunctions.Long(this.getitem(retVal, new PBString("pricelist_nextprice")));
			
			dSaleFrom = PBSystemFunctions.Date(this.getitem(retVal, new PBString("pricelist_salefrom")));
			
			dSaleTo = PBSystemFunctions.Date(this.getitem(retVal, new PBString("pricelist_saleto")));
			
			dNextFrom = PBSystemFunctions.Date(this.getitem(retVal, new PBString("pricelist_nextpricestart")));
			
			lReturnPrice = lPrice;
			
			// A next-price or sale start date on or before 1970-01-01 counts as unset. These two
			// checks use today's date; the tier checks below use pricedate instead. Sale is tested
			// after next price, so sale wins when both apply.
			if( ((PBBool)((dNextFrom > PBSystemFunctions.Date(new PBString("1970-01-01"))) & PBSystemFunctions.Today() >= dNextFrom)) ) {
				lReturnPrice = lNextPrice;
			}
			
			if( ((PBBool)((dSaleFrom > PBSystemFunctions.Date(new PBString("1970-01-01"))) & PBSystemFunctions.Today() >= dSaleFrom & PBSystemFunctions.Today() <= dSaleTo)) ) {
				lReturnPrice = lSalePrice;
			}
			
			// Tier columns are named by suffix, e.g. "pricelist_quantity3". Every qualifying tier
			// overwrites the price, so the last one whose threshold is met wins. With thresholds
			// 10 and 50 and a quantity of 60, tier 2 applies.
			for( i = new PBInt(1); i <= new PBInt(10); i += (PBInt)(short)(1) ) {
				lFQuantity = PBSystemFunctions.Long(this.getitem(retVal, new PBString("pricelist_quantity") + PBSystemFunctions.String(i)));
				
				lFQtyPrice = PBSystemFunctions.Long(this.getitem(retVal, new PBString("pricelist_qtyprice") + PBSystemFunctions.String(i)));
				
				lFQtySalePrice = PBSystemFunctions.Long(this.getitem(retVal, new PBString("pricelist_qtysaleprice") + PBSystemFunctions.String(i)));
				
				lFQtyNextPrice = PBSystemFunctions.Long(this.getitem(retVal, new PBString("pricelist_qtynextprice") + PBSystemFunctions.String(i)));
				
				// A tier whose quantity and price are both 0 is skipped, as is one with a null
				// quantity.
				if( ((PBBool)(!(lFQuantity == (PBLong)(new PBInt(0)) & lFQtyPrice == (PBLong)(new PBInt(0))) & !PBSystemFunctions.IsNull(lFQuantity) & quantity >= lFQuantity)) ) {
					lReturnPrice = lFQtyPrice;
					
					if( ((PBBool)((dNextFrom > PBSystemFunctions.Date(new PBString("1970-01-01"))) & pricedate >= dNextFrom)) ) {
						lReturnPrice = lFQtyNextPrice;
					}
					
					if( ((PBBool)((dSaleFrom > PBSystemFunctions.Date(new PBString("1970-01-01"))) & pricedate >= dSaleFrom & pricedate <= dSaleTo)) ) {
						lReturnPrice = lFQtySalePrice;
					}
				}
				
			}
			
			return lReturnPrice;
		}

		public virtual PBLong load ( PBString operatingcompany, PBString pricelisttype, PBString sledgerid, PBString pricelistcode, PBString productcode, PBString currencycode ) {
			// Both an all-space code and a null code become "*".
			if( ((PBBool)((PBSystemFunctions.Trim(pricelistcode) == new PBString("")) | PBSystemFunctions.IsNull(pricelistcode))) ) {
				pricelistcode = new PBString("*");
			}
			
			// The six arguments are packed in this order into an array bounded 1 to 6. It is
			// converted to an unbounded any array before the helper call.
			return (PBLong)of_saferetrieve_1_1875022546_1583897533( this.ids_data, new PBBoundedStringArray( new PBArray.ArrayBounds( new int [] { 1, 6 }, false), new PBString[] { operatingcompany, pricelisttype, sledgerid, pricelistcode, productcode, currencycode }).ToUnbounded( typeof( PBAny) ) );

		}

		public override void create() {
			base.create();
		}
		
		public override void destroy() {
			base.destroy();
		}
		
		public override PBLong constructor() {
			/* Declarations */
			PBLong rtn = default(PBLong);
			
			base.constructor();
			
			// This runs after base.constructor(), so it sets the DataObject on the ids_data left
			// by the base.
			this.ids_data.DataObject = new PBString("d_detail_pricelist_offline");
			
			return new PBLong(0);
		}

		#endregion //Group Declarations: n_intdata_pricelist
		/// <summary>
		/// Copies args into a fresh unbounded any array, then calls the retrieve on the given data
		/// store. Its PBInt result comes back unchanged.
		/// </summary>
		public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args) {
			PBArray convert_array = new PBUnboundedAnyArray();
			convert_array.AssignFrom(args);
			PBInt retval = this__object.of_saferetrieve_1_1875022546(convert_array);
			return retval;
		}
		public c__n_intdata_pricelist() { _init(); }
		
		public static explicit operator c__n_intdata_pricelist(PBAny v) {
			// A value holding an unbounded any array becomes a new instance. That instance is
			// returned only if FromUnboundedAnyArray returns a positive result, otherwise null.
			// Any other value is cast directly, which throws InvalidCastException when its type
			// does not match.
			if(v.Value is PBUnboundedAnyArray) {
				PBUnboundedAnyArray pbArray = (PBUnboundedAnyArray)v.Value;
				c__n_intdata_pricelist result = new c__n_intdata_pricelist();
				if (result.FromUnboundedAnyArray(pbArray) > 0) {
					return result;
				} else {
					return null;
				}
			}
			else {
				return (c__n_intdata_pricelist)v.Value;
			}
		}
		
	}

