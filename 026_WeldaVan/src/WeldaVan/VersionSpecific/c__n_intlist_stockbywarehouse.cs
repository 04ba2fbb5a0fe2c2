/*
 * Exposes per-warehouse stock rows and formats their quantities through a product item object.
 * getitemquantity reads a raw number, or for column "1" physical stock less sales orders, and
 * hands it to the product object that getproditemobject returns. That object is kept in
 * in_proditem_offline, created on first use and reloaded only when the row's product code differs
 * from the one already loaded.
 */
using Sybase.PowerBuilder;

[PBGroup("n_intlist_stockbywarehouse", PBGroupType.PBOBJECT, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 usr 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
[PBFieldInfoCollection("is_maintablename", "quotelne", typeof(PBString))]
internal partial class c__n_intlist_stockbywarehouse:c__n_internaldataobj_list {
	[PBVariable(VariableTypeKind.Instance, "in_proditem_offline", null, "n_intlist_stockbywarehouse", null, null, PBModifier.PROTECTEDWRITE, "")]
	protected c__n_comdata_proditem in_proditem_offline;

	[PBFunction("getitemquantity", new string[] {"long", "string", "integer", "integer"}, PBModifier.PUBLIC, PBFunctionType.PBEVENT)]
	public virtual PBString getitemquantity (PBLong row, PBString column, PBInt formatstyle, PBInt roundingstyle) {
		PBLong	l_qty = PBLong.DefaultValue;
		PBString	ls_return;
		
		// Example: physicalstock 10 and salesorders 3 on the row give l_qty 7; any other column
		// name is read directly as a number.
		if (column == "1") {
			//--- Special case of physicalstock - salesorders
			l_qty = (PBLong)(this.getitemnumber(row, "stockbywarehouse_physicalstock") - this.getitemnumber(row, "stockbywarehouse_salesorders"));
		} else {
			l_qty = (PBLong)this.getitemnumber(row, column);
		}
		ls_return = this.getproditemobject(row).convertdatabasequantity(1, l_qty, formatstyle, roundingstyle);
		
		return ls_return;
	}

	[PBFunction("getproditemobject", new string[] {"long"}, PBModifier.PUBLIC, PBFunctionType.PBEVENT)]
	public virtual c__n_comdata_proditem getproditemobject (PBLong row) {
		PBString	ls_prodcode;
		PBString	ls_opco;
		
		ls_opco = this.getitem(row, "stockbywarehouse_opco");
		ls_prodcode = "";
		if (!PBSystemFunctions.IsValid(this.in_proditem_offline)) {
			// Created on first use from the object factory and kept for later calls.
			this.in_proditem_offline = this.getappobj().getobjectfactory().getproditem();
		}
		if (this.rowcount() > 0 & row <= this.rowcount()) {
			ls_prodcode = this.getitem(row, "quotelne_cn_ref");
			// An empty product object is always loaded; a loaded one is reused when its first row
			// already holds this product code, so repeated calls for the same product skip the
			// reload.
			if (this.in_proditem_offline.rowcount() < 1) {
				this.in_proditem_offline.load(ls_opco, ls_prodcode);
			} else {
				if (((c__n_comdata_proditem)this.in_proditem_offline).getitem(1, "proditem_prodref") != ls_prodcode) {
					this.in_proditem_offline.load(ls_opco, ls_prodcode);
				}
			}
		} else {
			// When there are no rows or row exceeds the row count, the object is loaded with an
			// empty product code.
			this.in_proditem_offline.load(ls_opco, "");
		}
		
		return this.in_proditem_offline;
	}

	[PBEvent("create")]
	public override void create () {
		base.create ();
	}

	[PBEvent("destroy")]
	public override void destroy () {
		base.destroy ();
	}

	[PBEvent("constructor")]
	[PBEventToken(PBEventTokens.PBEID_NAME_CONSTRUCTOR)]
	public override PBLong constructor () {
		PBLong		l_Rc = PBLong.DefaultValue;
		base.constructor ();
		//--- Needs to work outside the objects
		this.ids_data.DataObject = "d_list_stockbywarehouse_offline";
		
		//--- Drives the row indentification in the super functions
		
		is_maintablename = "stockbywarehouse";
		
		return 0;
	}

	public c__n_intlist_stockbywarehouse () {
		_init();
	}

	public static explicit operator c__n_intlist_stockbywarehouse(PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			var a = (PBUnboundedAnyArray)v.Value;
			var r = new c__n_intlist_stockbywarehouse ();
			if (r.FromUnboundedAnyArray(a) > 0) return r;
			else return null;
		} else {
			return (c__n_intlist_stockbywarehouse)v.Value;
		}
	}
}

