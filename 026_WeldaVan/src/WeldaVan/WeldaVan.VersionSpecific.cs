/*
 * Works out, saves and positions a single quote line held in row 1 of this object's data.
 * calculatediscount either hands off to database pricing or builds a percentage from an optional
 * "before" stored procedure, the discount matrix, the header's or sales ledger's overall discount
 * and an optional "after" procedure, then writes it to quotelne_discount. save stores the line,
 * refreshes and saves the quote header's totals, adds a quoteline_xtra row for new lines, and
 * commits or rolls back the shared transaction ids_data.itr_object. setlineposition moves the line
 * by taking a line number from the header for a target position.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;

	partial class c__n_intdata_quotelne : c__n_internaldataobj_detail
	{ 
		/// <summary>
		/// Returns the database-pricing result when that option is on, 0 when the line has no
		/// ls_cnref or the header has no operating company (nothing written), and 1 after
		/// quotelne_discount has been set.
		/// </summary>
		[global::Sybase.PowerBuilder.PBFunction("calculatediscount",new string[] { },global::Sybase.PowerBuilder.PBModifier.Public,global::Sybase.PowerBuilder.PBFunctionType.kUserFunction)]
		public virtual global::Sybase.PowerBuilder.PBInt calculatediscount()
		{
			global::Sybase.PowerBuilder.PBInt li_return;
			li_return = global::Sybase.PowerBuilder.PBInt.DefaultValue;
			c__n_comdata_proditem lnv_proditem;
			lnv_proditem = null;
			c__n_intdata_prodcatg luo_prodcateg;
			luo_prodcateg = null;
			c__n_intdata_discmatrix luo_discmatrix;
			luo_discmatrix = null;
			global::Sybase.PowerBuilder.PBDecimal lc_quantity;
			lc_quantity = new global::Sybase.PowerBuilder.PBDecimal(new decimal(0));
			global::Sybase.PowerBuilder.PBDecimal discount;
			discount = new global::Sybase.PowerBuilder.PBDecimal(new decimal(0));
			global::Sybase.PowerBuilder.PBDecimal lc_overalldiscount;
			lc_overalldiscount = new global::Sybase.PowerBuilder.PBDecimal(new decimal(0));
			global::Sybase.PowerBuilder.PBString ls_discountgroup;
			ls_discountgroup = global::Sybase.PowerBuilder.PBString.DefaultValue;
			global::Sybase.PowerBuilder.PBString ls_discmat;
			ls_discmat = global::Sybase.PowerBuilder.PBString.DefaultValue;
			global::Sybase.PowerBuilder.PBString ls_opcode;
			ls_opcode = global::Sybase.PowerBuilder.PBString.DefaultValue;
			global::Sybase.PowerBuilder.PBString ls_cnref;
			ls_cnref = global::Sybase.PowerBuilder.PBString.DefaultValue;
			global::Sybase.PowerBuilder.PBString ls_ledger;
			ls_ledger = global::Sybase.PowerBuilder.PBString.DefaultValue;
			global::Sybase.PowerBuilder.PBString ls_prodcateg;
			ls_prodcateg = global::Sybase.PowerBuilder.PBString.DefaultValue;
			global::Sybase.PowerBuilder.PBString ls_currency;
			ls_currency = global::Sybase.PowerBuilder.PBString.DefaultValue;
			global::Sybase.PowerBuilder.PBLong ll_quoteno;
			ll_quoteno = global::Sybase.PowerBuilder.PBLong.DefaultValue;
			global::Sybase.PowerBuilder.PBInt ii_compoundoveralldiscount;
			ii_compoundoveralldiscount = global::Sybase.PowerBuilder.PBInt.DefaultValue;
			global::Sybase.PowerBuilder.PBDecimal ldec_null;
			ldec_null = new global::Sybase.PowerBuilder.PBDecimal(new decimal(0));
			// With the system option set to "1", the whole calculation is delegated to
			// calculatepriceanddiscount(false, true) and its return value is passed straight back;
			// nothing below runs.
			if (getappobj().getsystemoption(new global::Sybase.PowerBuilder.PBString("use database pricing")) == new global::Sybase.PowerBuilder.PBString("1"))
			{
				return this.calculatepriceanddiscount(new global::Sybase.PowerBuilder.PBBoolean(false),new global::Sybase.PowerBuilder.PBBoolean(true));
			}
			// Called before io_sledger's rows are read further down; its return value is ignored.
			getsledgerobject();
			ls_opcode = getquoteheaderobject().getitem(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("quotehdr_opco_code"));
			ls_currency = getquoteheaderobject().getitem(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("quotehdr_fcurr"));
			ll_quoteno = (global::Sybase.PowerBuilder.PBLong)getquoteheaderobject().getitemnumber(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("quotehdr_quoteno"));
			ls_ledger = getquoteheaderobject().getitem(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("defaultledger"));
			ls_cnref = getitem(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("quotelne_cn_ref"));
			// Empty and null are both rejected, because either one would be sent to the stored
			// procedures and matrix queries below as a key.
			if (ls_cnref == new global::Sybase.PowerBuilder.PBString("") | global::Sybase.PowerBuilder.PBSystemFunctions.IsNull(ls_cnref) | ls_opcode == new global::Sybase.PowerBuilder.PBString("") | global::Sybase.PowerBuilder.PBSystemFunctions.IsNull(ls_opcode))
			{
				return new global::Sybase.PowerBuilder.PBInt(0);
			}
			lc_quantity.AssignFrom(global::Sybase.PowerBuilder.PBSystemFunctions.Dec(getitemquantity(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("quotelne_qty"),new global::Sybase.PowerBuilder.PBInt(2),new global::Sybase.PowerBuilder.PBInt(1))));
			// Null is a marker: if the "before" procedure leaves it null, the standard matrix path
			// runs; any non-null value it returns skips that path entirely.
			discount.SetNull();
			if (this.bespokefunctionexists(new global::Sybase.PowerBuilder.PBString("xp_getcustomdiscount_before_byprodref")))
			{
				// The select is repeated for as long as f_validateconnection reports the
				// transaction as not usable, so a dropped connection leads to a retry rather than
				// a missing value.
				do 
				{
					global::Sybase.PowerBuilder.IPBValue[] lpbv_before;
					lpbv_before = new global::Sybase.PowerBuilder.IPBValue[1];
					lpbv_before[0] = (global::Sybase.PowerBuilder.IPBValue)discount;
					PBSQL.Select(global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis,new DBStatement(new DBStatement(new string[] {
						"select top (1)discount  from \"DBA\".\"xp_getcustomdiscount_before_byprodref\" (",
						",",
						",",
						",",
						",",
						",",
						")   "}
					,new global::Sybase.PowerBuilder.IPBValue[] {
						(global::Sybase.PowerBuilder.IPBValue)ls_opcode, (global::Sybase.PowerBuilder.IPBValue)ls_cnref, (global::Sybase.PowerBuilder.IPBValue)ls_ledger, (global::Sybase.PowerBuilder.IPBValue)ls_currency, (global::Sybase.PowerBuilder.IPBValue)lc_quantity, (global::Sybase.PowerBuilder.IPBValue)ll_quoteno}
					)
					,new global::Sybase.PowerBuilder.DB.DBOutputVarInfo[] {
						new global::Sybase.PowerBuilder.DB.DBOutputVarInfo(false)}
					),new global::Sybase.PowerBuilder.IPBValue[] {
						(global::Sybase.PowerBuilder.IPBValue)ls_opcode, (global::Sybase.PowerBuilder.IPBValue)ls_cnref, (global::Sybase.PowerBuilder.IPBValue)ls_ledger, (global::Sybase.PowerBuilder.IPBValue)ls_currency, (global::Sybase.PowerBuilder.IPBValue)lc_quantity, (global::Sybase.PowerBuilder.IPBValue)ll_quoteno}
					,lpbv_before,new global::Sybase.PowerBuilder.PBDataType[] {
						PBDataType.Dec}
					,(global::Sybase.PowerBuilder.PBTransaction)this.ids_data.itr_object);
					// The procedure's single output column is copied back into discount.
					discount = (global::Sybase.PowerBuilder.PBDecimal)lpbv_before[0];
				}
				while (!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
				// Committed straight after the procedure call on the same transaction that save
				// later commits or rolls back.
				this.ids_data.itr_object.of_commit();
			}
			// A value from the "before" procedure is rounded to whole percent and goes straight to
			// the write at the end, e.g. 12.4 is stored as 12; neither the matrix nor the "after"
			// procedure is consulted.
			if (!global::Sybase.PowerBuilder.PBSystemFunctions.IsNull(discount))
			{
				discount.AssignFrom(global::Sybase.PowerBuilder.PBSystemFunctions.Round(discount.ToPBDecimal(-1),new global::Sybase.PowerBuilder.PBInt(0)));
			}
			else
			{
				// With ib_specialcategprice set, il_discountpercent is written as is and the
				// method returns 1, skipping the matrix, the overall discount and the "after"
				// procedure.
				if (ib_specialcategprice)
				{
					this.setitemnumber(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("quotelne_discount"),(global::Sybase.PowerBuilder.PBDouble)il_discountpercent);
					return new global::Sybase.PowerBuilder.PBInt(1);
				}
				// The compound flag chooses how the overall discount is applied: 0 adds it onto
				// the line discount, -1 takes it from the sales ledger and uses it only when the
				// line discount is zero.
				ii_compoundoveralldiscount = (global::Sybase.PowerBuilder.PBInt)getquoteheaderobject().getitemnumber(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("quotehdr_compoundoveralldiscount"));
				lc_overalldiscount.AssignFrom((global::Sybase.PowerBuilder.PBDecimal)getquoteheaderobject().getitemnumber(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("quotehdr_overalldiscountpercent")));
				lnv_proditem = getproditemobject();
				// With no product item row, ls_discmat keeps its default value and is passed to
				// the matrix load as it is.
				if (getproditemobject().rowcount() > new global::Sybase.PowerBuilder.PBLong(0))
				{
					ls_discmat = lnv_proditem.getitem(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("proditem_discmat"));
				}
				// An empty sales ledger leaves ls_discountgroup at its default value and keeps the
				// header's overall discount even when the flag is -1.
				if (io_sledger.rowcount() > new global::Sybase.PowerBuilder.PBLong(0))
				{
					ls_discountgroup = io_sledger.getitem(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("sledger_discountgroup"));
					if (ii_compoundoveralldiscount == new global::Sybase.PowerBuilder.PBInt(-1))
					{
						lc_overalldiscount.AssignFrom((global::Sybase.PowerBuilder.PBDecimal)io_sledger.getitemnumber(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("sledger_overalldiscount")));
					}
				}
				// The three existence flags are instance fields cached per ledger and
				// operating-company pair. The query runs again only when either value differs from
				// the last lookup, and it is not run at all when line discounts are not allowed.
				if ((ib_allowlinediscount && !(is_exists_disctypesledgerid == ls_ledger & is_exists_disctypeopco == ls_opcode)))
				{
					is_exists_disctypesledgerid = ls_ledger;
					is_exists_disctypeopco = ls_opcode;
					// All three start at 1 before the select overwrites each with the 0 or 1 the
					// query returns.
					ii_exists_disctypes = new global::Sybase.PowerBuilder.PBInt(1);
					ii_exists_disctypeg = new global::Sybase.PowerBuilder.PBInt(1);
					ii_exists_disctypea = new global::Sybase.PowerBuilder.PBInt(1);
					do 
					{
						global::Sybase.PowerBuilder.IPBValue[] lpbv_exists;
						lpbv_exists = new global::Sybase.PowerBuilder.IPBValue[3];
						lpbv_exists[0] = (global::Sybase.PowerBuilder.IPBValue)ii_exists_disctypes;
						lpbv_exists[1] = (global::Sybase.PowerBuilder.IPBValue)ii_exists_disctypeg;
						lpbv_exists[2] = (global::Sybase.PowerBuilder.IPBValue)ii_exists_disctypea;
						// Three EXISTS checks against discmatrix for the operating company: type S
						// rows for this ledger, type G rows for the ledger's discount group, and
						// type A rows for the operating company alone. Each check yields 1 or 0,
						// selected from sys.dummy.
						PBSQL.Select(global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis,new DBStatement(new DBStatement(new string[] {
							"select    if exists (select *from dba.discmatrix where opco = ",
							" and discountgroup = ",
							" and discounttype ='S')then 1 else 0 endif,   if exists (select *from dba.discmatrix where opco = ",
							" and discountgroup = ",
							" and discounttype ='G')then 1 else 0 endif,   if exists (select *from dba.discmatrix where opco = ",
							" and discounttype ='A')then 1 else 0 endif     from sys.dummy "}
						,new global::Sybase.PowerBuilder.IPBValue[] {
							(global::Sybase.PowerBuilder.IPBValue)ls_opcode, (global::Sybase.PowerBuilder.IPBValue)ls_ledger, (global::Sybase.PowerBuilder.IPBValue)ls_opcode, (global::Sybase.PowerBuilder.IPBValue)ls_discountgroup, (global::Sybase.PowerBuilder.IPBValue)ls_opcode}
						)
						,new global::Sybase.PowerBuilder.DB.DBOutputVarInfo[] {
							new global::Sybase.PowerBuilder.DB.DBOutputVarInfo(false),
							new global::Sybase.PowerBuilder.DB.DBOutputVarInfo(false),
							new global::Sybase.PowerBuilder.DB.DBOutputVarInfo(false)}
						),new global::Sybase.PowerBuilder.IPBValue[] {
							(global::Sybase.PowerBuilder.IPBValue)ls_opcode, (global::Sybase.PowerBuilder.IPBValue)ls_ledger, (global::Sybase.PowerBuilder.IPBValue)ls_opcode, (global::Sybase.PowerBuilder.IPBValue)ls_discountgroup, (global::Sybase.PowerBuilder.IPBValue)ls_opcode}
						,lpbv_exists,new global::Sybase.PowerBuilder.PBDataType[] {
							PBDataType.Int,
							PBDataType.Int,
							PBDataType.Int}
						,(global::Sybase.PowerBuilder.PBTransaction)this.ids_data.itr_object);
						ii_exists_disctypes = (global::Sybase.PowerBuilder.PBInt)lpbv_exists[0];
						ii_exists_disctypeg = (global::Sybase.PowerBuilder.PBInt)lpbv_exists[1];
						ii_exists_disctypea = (global::Sybase.PowerBuilder.PBInt)lpbv_exists[2];
					}
					while (!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
				}
				// discount is null here, so it is reset to 0 to act as the base that the matrix
				// result or the overall discount builds on.
				li_return = new global::Sybase.PowerBuilder.PBInt(0);
				discount.AssignFrom(new global::Sybase.PowerBuilder.PBDecimal(new decimal(0)));
				// The matrix is loaded only when line discounts are allowed and at least one
				// discount type exists, e.g. flags S=0, G=1, A=0 give 1 > 0. When they are not
				// allowed, the cached flags from an earlier lookup are still summed here, but the
				// ib_allowlinediscount check keeps this branch closed.
				if (ib_allowlinediscount & ii_exists_disctypes + ii_exists_disctypeg + ii_exists_disctypea > new global::Sybase.PowerBuilder.PBInt(0))
				{
					luo_discmatrix = (c__n_intdata_discmatrix)this.CreateInstance(typeof(c__n_intdata_discmatrix), new object[]{}
					);
					luo_discmatrix.setapplication(getappobj());
					luo_prodcateg = (c__n_intdata_prodcatg)this.CreateInstance(typeof(c__n_intdata_prodcatg), new object[]{}
					);
					luo_prodcateg.setapplication(getappobj());
					ls_prodcateg = lnv_proditem.getitem(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("proditem_prodcateg"));
					// The load is keyed on operating company, "%", ledger, discount group,
					// discount matrix code and product category. A positive return is needed
					// before the quantity-based discount is read.
					li_return = (global::Sybase.PowerBuilder.PBInt)luo_discmatrix.load(ls_opcode,new global::Sybase.PowerBuilder.PBString("%"),ls_ledger,ls_discountgroup,ls_discmat,ls_prodcateg);
					if (li_return > new global::Sybase.PowerBuilder.PBInt(0))
					{
						// The quantity is converted to a long before the matrix is asked for the
						// discount at that level.
						discount.AssignFrom((global::Sybase.PowerBuilder.PBDecimal)luo_discmatrix.getdiscount((global::Sybase.PowerBuilder.PBLong)lc_quantity));
					}
					// Compound mode 0 adds the overall discount scaled by 100, treating nulls as
					// 0: matrix 10 with overall 0.05 gives 10 + 5 = 15.
					if (ii_compoundoveralldiscount == new global::Sybase.PowerBuilder.PBInt(0))
					{
						if (global::Sybase.PowerBuilder.PBSystemFunctions.IsNull(discount))
						{
							discount.AssignFrom(new global::Sybase.PowerBuilder.PBDecimal(new decimal(0)));
						}
						if (global::Sybase.PowerBuilder.PBSystemFunctions.IsNull(lc_overalldiscount))
						{
							lc_overalldiscount.AssignFrom(new global::Sybase.PowerBuilder.PBDecimal(new decimal(0)));
						}
						discount.AssignFrom(discount + lc_overalldiscount * new global::Sybase.PowerBuilder.PBDecimal(new decimal(100)));
					}
				}
				else
				{
					// With no matrix rows to consult, mode 0 still applies the overall discount on
					// its own, but only when line discounts are allowed: starting from 0, an
					// overall of 0.05 gives 5.
					if (ib_allowlinediscount & ii_compoundoveralldiscount == new global::Sybase.PowerBuilder.PBInt(0))
					{
						if (global::Sybase.PowerBuilder.PBSystemFunctions.IsNull(discount))
						{
							discount.AssignFrom(new global::Sybase.PowerBuilder.PBDecimal(new decimal(0)));
						}
						if (global::Sybase.PowerBuilder.PBSystemFunctions.IsNull(lc_overalldiscount))
						{
							lc_overalldiscount.AssignFrom(new global::Sybase.PowerBuilder.PBDecimal(new decimal(0)));
						}
						discount.AssignFrom(discount + lc_overalldiscount * new global::Sybase.PowerBuilder.PBDecimal(new decimal(100)));
					}
				}
				if (ii_compoundoveralldiscount == new global::Sybase.PowerBuilder.PBInt(-1))
				{
					this.setitemnumber(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("quotelne_useoveralldiscount"),(global::Sybase.PowerBuilder.PBDouble)new global::Sybase.PowerBuilder.PBInt(0));
					if (lc_overalldiscount != new global::Sybase.PowerBuilder.PBDecimal(new decimal(0)) & discount == new global::Sybase.PowerBuilder.PBDecimal(new decimal(0)) & ib_allowoveralldiscount)
					{
						discount.AssignFrom(lc_overalldiscount * new global::Sybase.PowerBuilder.PBDecimal(new decimal(100)));
					}
				}
				// Null again acts as the "no override" marker for the "after" procedure.
				ldec_null.SetNull();
				if (this.bespokefunctionexists(new global::Sybase.PowerBuilder.PBString("xp_getcustomdiscount_after_byprodref")))
				{
					do 
					{
						global::Sybase.PowerBuilder.IPBValue[] lpbv_after;
						lpbv_after = new global::Sybase.PowerBuilder.IPBValue[1];
						lpbv_after[0] = (global::Sybase.PowerBuilder.IPBValue)ldec_null;
						// The "after" procedure receives the same six keys as the "before" one
						// plus the discount computed so far as a seventh argument, so it can
						// adjust that figure or replace it.
						PBSQL.Select(global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis,new DBStatement(new DBStatement(new string[] {
							"select top (1)discount  from \"DBA\".\"xp_getcustomdiscount_after_byprodref\" (",
							",",
							",",
							",",
							",",
							",",
							",",
							")   "}
						,new global::Sybase.PowerBuilder.IPBValue[] {
							(global::Sybase.PowerBuilder.IPBValue)ls_opcode, (global::Sybase.PowerBuilder.IPBValue)ls_cnref, (global::Sybase.PowerBuilder.IPBValue)ls_ledger, (global::Sybase.PowerBuilder.IPBValue)ls_currency, (global::Sybase.PowerBuilder.IPBValue)lc_quantity, (global::Sybase.PowerBuilder.IPBValue)ll_quoteno, (global::Sybase.PowerBuilder.IPBValue)discount}
						)
						,new global::Sybase.PowerBuilder.DB.DBOutputVarInfo[] {
							new global::Sybase.PowerBuilder.DB.DBOutputVarInfo(false)}
						),new global::Sybase.PowerBuilder.IPBValue[] {
							(global::Sybase.PowerBuilder.IPBValue)ls_opcode, (global::Sybase.PowerBuilder.IPBValue)ls_cnref, (global::Sybase.PowerBuilder.IPBValue)ls_ledger, (global::Sybase.PowerBuilder.IPBValue)ls_currency, (global::Sybase.PowerBuilder.IPBValue)lc_quantity, (global::Sybase.PowerBuilder.IPBValue)ll_quoteno, (global::Sybase.PowerBuilder.IPBValue)discount}
						,lpbv_after,new global::Sybase.PowerBuilder.PBDataType[] {
							PBDataType.Dec}
						,(global::Sybase.PowerBuilder.PBTransaction)this.ids_data.itr_object);
						ldec_null = (global::Sybase.PowerBuilder.PBDecimal)lpbv_after[0];
					}
					while (!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
					this.ids_data.itr_object.of_commit();
				}
				// A non-null result from the "after" procedure replaces the computed discount,
				// rounded to whole percent.
				if (!global::Sybase.PowerBuilder.PBSystemFunctions.IsNull(ldec_null))
				{
					discount.AssignFrom(ldec_null);
					discount.AssignFrom(global::Sybase.PowerBuilder.PBSystemFunctions.Round(ldec_null.ToPBDecimal(-1),new global::Sybase.PowerBuilder.PBInt(0)));
				}
			}
			// Guards every path that can leave discount null, for example a null matrix discount
			// when the compound flag is neither 0 nor -1; the stored value then becomes 0.
			if (global::Sybase.PowerBuilder.PBSystemFunctions.IsNull(discount))
			{
				discount.AssignFrom(new global::Sybase.PowerBuilder.PBDecimal(new decimal(0)));
			}
			// The result is written to row 1 as a double and the method reports 1, whichever path
			// set it.
			this.setitemnumber(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("quotelne_discount"),(global::Sybase.PowerBuilder.PBDouble)discount);
			return new global::Sybase.PowerBuilder.PBInt(1);
		}
		/// <summary>
		/// Returns the line save result, or the header save result when header totals are
		/// refreshed. The transaction is committed only when that value is 1 and rolled back
		/// otherwise.
		/// </summary>
		[global::Sybase.PowerBuilder.PBFunction("save",new string[] {
			"boolean"}
		,global::Sybase.PowerBuilder.PBModifier.Public,global::Sybase.PowerBuilder.PBFunctionType.kUserFunction)]
		public override global::Sybase.PowerBuilder.PBInt save(global::Sybase.PowerBuilder.PBBoolean autocommit)
		{
			global::Sybase.PowerBuilder.PBInt result;
			result = global::Sybase.PowerBuilder.PBInt.DefaultValue;
			global::Sybase.PowerBuilder.PBLong ll_insertlineid;
			ll_insertlineid = global::Sybase.PowerBuilder.PBLong.DefaultValue;
			global::Sybase.PowerBuilder.PBDWItemStatusValue ldws_rowstatus;
			ldws_rowstatus = new global::Sybase.PowerBuilder.PBDWItemStatusValue();
			// The row status is read before base.save, because the save can reset it, and it is
			// needed below to tell a newly inserted line apart from an edited one.
			ldws_rowstatus = this.ids_data.GetItemStatus(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBInt(0),new global::Sybase.PowerBuilder.PBDWBufferValue(global::Sybase.PowerBuilder.PBDWBuffer.Primary));
			// Passes false so that the commit or rollback is decided only at the end of this
			// method.
			result = base.save(new global::Sybase.PowerBuilder.PBBoolean(false));
			// After a successful line save, and unless ib_delaycalculateheadertotals is set, the
			// header totals are recalculated and the header is saved. The header save's return
			// value replaces result, so the calculatetotals return value plays no further part.
			if (result > new global::Sybase.PowerBuilder.PBInt(0) && !ib_delaycalculateheadertotals)
			{
				result = getquoteheaderobject().calculatetotals(new global::Sybase.PowerBuilder.PBLong(1));
				result = getquoteheaderobject().save(new global::Sybase.PowerBuilder.PBBoolean(false));
			}
			// A result of 0 still lets the extra row be inserted, although 0 leads to a rollback
			// below.
			if (result >= new global::Sybase.PowerBuilder.PBInt(0))
			{
				ll_insertlineid = global::Sybase.PowerBuilder.PBSystemFunctions.Long(getitem(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("quotelne_lineid")));
				// Only rows that were NewModified before saving get a quoteline_xtra row. ON
				// EXISTING SKIP leaves an existing row for that lineid untouched instead of
				// failing, and the insert's own outcome is not checked.
				if (ldws_rowstatus == new global::Sybase.PowerBuilder.PBDWItemStatusValue(global::Sybase.PowerBuilder.PBDWItemStatus.NewModified))
				{
					global::Sybase.PowerBuilder.DB.PBSQL.Insert(global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis,new DBStatement(new string[] {
						"insert into dba.quoteline_xtra (lineid)ON EXISTING SKIP VALUES (",
						")"}
					,new global::Sybase.PowerBuilder.IPBValue[] {
						(global::Sybase.PowerBuilder.IPBValue)ll_insertlineid}
					),new global::Sybase.PowerBuilder.IPBValue[] {
						(global::Sybase.PowerBuilder.IPBValue)ll_insertlineid}
					,(global::Sybase.PowerBuilder.PBTransaction)this.ids_data.itr_object);
				}
			}
			// The condition does not depend on the autocommit argument: a result of exactly 1
			// commits the line, the header and the extra row together.
			if ((result == new global::Sybase.PowerBuilder.PBInt(1) & new global::Sybase.PowerBuilder.PBBoolean(true) )) {
				this.ids_data.itr_object.of_commit();
			}
			else
			{
				// Any other result, 0 included, resets the primary key and rolls back everything
				// done on the shared transaction.
				this.setprimarykey(new global::Sybase.PowerBuilder.PBBoolean(false));
				this.ids_data.itr_object.of_rollback();
			}
			return result;
		}
		/// <summary>
		/// Always reports the data as valid.
		/// </summary>
		[global::Sybase.PowerBuilder.PBFunction("validatedata",new string[] { },global::Sybase.PowerBuilder.PBModifier.Public,global::Sybase.PowerBuilder.PBFunctionType.kUserFunction)]
		public override global::Sybase.PowerBuilder.PBInt validatedata()
		{
			return new global::Sybase.PowerBuilder.PBInt(1);
		}
		/// <summary>
		/// Returns 0 when the line is already at that non-zero position, -1 when the line has no
		/// quote number, and 1 after quotelne_lineno has been set.
		/// </summary>
		[global::Sybase.PowerBuilder.PBFunction("setlineposition",new string[] {
			"long"}
		,global::Sybase.PowerBuilder.PBModifier.Public,global::Sybase.PowerBuilder.PBFunctionType.kUserFunction)]
		public virtual global::Sybase.PowerBuilder.PBInt setlineposition(global::Sybase.PowerBuilder.PBLong insertposition)
		{
			global::Sybase.PowerBuilder.PBString ls_quoteno;
			ls_quoteno = global::Sybase.PowerBuilder.PBString.DefaultValue;
			global::Sybase.PowerBuilder.PBLong ll_currentposition;
			ll_currentposition = global::Sybase.PowerBuilder.PBLong.DefaultValue;
			global::Sybase.PowerBuilder.PBDecimal ldec_linenumber;
			ldec_linenumber = new global::Sybase.PowerBuilder.PBDecimal(new decimal(0));
			ll_currentposition = this.getlineposition();
			// Position 0 is never treated as "already there", so a line with no position is always
			// placed.
			if (ll_currentposition == insertposition & ll_currentposition != new global::Sybase.PowerBuilder.PBInt(0))
			{
				return new global::Sybase.PowerBuilder.PBInt(0);
			}
			ls_quoteno = getitem(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("quotelne_quoteno"));
			// Only an empty quote number is rejected here; the method stops before asking the
			// header for a line number.
			if (ls_quoteno == new global::Sybase.PowerBuilder.PBString(""))
			{
				return new global::Sybase.PowerBuilder.PBInt(-1);
			}
			// When moving the line further down, the target is shifted by one before the header is
			// asked for a line number, e.g. moving from position 2 to 5 asks for position 6.
			if (ll_currentposition < insertposition)
			{
				insertposition += new global::Sybase.PowerBuilder.PBInt(1);
			}
			// The header supplies the decimal line number for that position, and it is written to
			// this line's quotelne_lineno. The method changes only this row, not the other lines.
			ldec_linenumber.AssignFrom(getquoteheaderobject().getlineno(insertposition));
			setitemnumber(new global::Sybase.PowerBuilder.PBLong(1),new global::Sybase.PowerBuilder.PBString("quotelne_lineno"),(global::Sybase.PowerBuilder.PBDouble)ldec_linenumber);
			return new global::Sybase.PowerBuilder.PBInt(1);
		}
	}

