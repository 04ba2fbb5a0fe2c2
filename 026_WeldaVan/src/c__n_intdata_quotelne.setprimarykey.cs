/*
 * Sets the primary-key line ID on a quote line held in the data store. It requires a current row
 * and a quote number in row 1, and sets a line position when the line number is blank. When state
 * is true it takes the next ID from the application's auto-increment object; otherwise it writes
 * null. The result goes into row 1's quotelne_lineid.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.WinWebDataWindowCommon;
using static Sybase.PowerBuilder.PBRTL;
using static Sybase.PowerBuilder.PBExtObjectExtensions;
using static Sybase.PowerBuilder.PBSystemFunctions;
	[PBGroupAttribute("n_intdata_quotelne","dotnetxmlapi","c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\intnlobj.pbl")]
	[PBFieldInfoCollectionAttribute("is_maintablename","quotelne",typeof(PBString))]
	internal partial class c__n_intdata_quotelne : c__n_internaldataobj_detail
{
	[PBVariableAttribute(PBModifier.Protected)]
	protected c__n_comdata_quote in_quotehdr; 
	[PBVariableAttribute(PBModifier.Protected)]
	protected c__n_comdata_proditem in_proditem_offline; 
	[PBVariableAttribute(PBModifier.Protected)]
	protected c__n_com_proditemquantity io_proditemquantity; 
	[PBVariableAttribute(PBModifier.Protected)]
	protected c__n_com_currencyvalue io_currencyvalue; 
	[PBVariableAttribute(PBModifier.Protected)]
	protected c__n_comdata_sledger io_sledger; 
	[PBVariableAttribute(PBModifier.Protected)]
	protected c__n_comdata_stockbywarehouse io_stockbywarehouse; 

	[PBFunctionAttribute("setprimarykey", new string[]{"boolean"}, PBModifier.Default,PBFunctionType.Event)]
	public override PBInt setprimarykey(PBBoolean state)
	{
		PBLong ll_row = default(PBLong);
		c__n_autoincrement ln_autoinc = null;
		PBLong ll_nextLineId = default(PBLong);
		PBString ls_temp = default(PBString);
		ll_row = ids_data.GetRow();
		// GetRow below 1 means there is no current row, so 0 is returned and nothing is written.
		if (PBCAST.CBOOL(ll_row < 1))
		{
			return 0;
		}
		ls_temp = this.getitem(1,"quotelne_quoteno");
		if (PBCAST.CBOOL(ls_temp == ""))
		{
			return -1;
		}
		Long( ls_temp);
		if (PBCAST.CBOOL(this.getitem(1,"quotelne_lineno") == ""))
		{
			this.setlineposition(0);
		}
		if (PBCAST.CBOOL(state))
		{
			ln_autoinc = this.getappobj().getautoincrement();
			// The counter key is the main table name plus ".LineID"; with is_maintablename
			// "quotelne" that gives "quotelne.LineID".
			ll_nextLineId = ln_autoinc.of_increment_2_1438818035<c__n_tr>(ref ids_data.itr_object, this.is_maintablename + new PBString(".LineID"));
		}
		else
		{
			ll_nextLineId.SetNull();
		}
		// The value is written before the check below, so a failed increment still leaves null in
		// the column.
		this.ids_data.Object["quotelne_lineid",new PBUInt((ushort)1),new PBUnboundedLongArray(new PBLong[]{1})]=ll_nextLineId;
		// A null ID is an error only when an ID was requested; with state false, null is the
		// intended value.
		if (PBCAST.CBOOL(IsNull(ll_nextLineId) && state))
		{
			return -1;
		}
		return 1;
	}

}

