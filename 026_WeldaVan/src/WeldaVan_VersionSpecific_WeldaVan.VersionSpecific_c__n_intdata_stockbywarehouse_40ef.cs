/*
 * Wraps a stock-by-warehouse detail data store. It retrieves rows for an operating company,
 * product and warehouse, and reads and writes quantities by converting between stored numbers and
 * formatted strings through a product item object. That product item object is kept in an instance
 * field and reloaded only when the stock reference in row 1 changes, so quantity calls on any row
 * reuse it. Saves go through the base save with autocommit off, and the constructor binds the data
 * store to its data object and main table name.
 */
using Sybase.PowerBuilder;
[PBFieldInfoCollectionAttribute(new object[] { "is_maintablename", "quotelne", typeof(PBString) })]
[PBGroupAttribute("n_intdata_stockbywarehouse", PBGroupType.OBJECT, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_intdata_stockbywarehouse : c__n_internaldataobj_detail
{
    
    // Cached product item used for quantity conversion. getproditemobject creates it and reloads
    // it when row 1's stock reference differs from its loaded product reference.
    [PBVariableAttribute(VariableTypeKind.INSTANCE, "in_proditem_offline", null, "n_intdata_stockbywarehouse", null, null, PBModifier.PRIVATE, "")]
    protected c__n_comdata_proditem in_proditem_offline;
    
    [PBFunctionAttribute("save", new string[] { "boolean" }, PBModifier.PUBLIC, PBFunctionType.INSTANCE)]
    public override PBInt save(PBBoolean autocommit)
    {
        PBInt returnValue = PBInt.DefaultValue;
        // The caller's autocommit flag is ignored, and the base save always receives false.
        returnValue = base.save(new PBBoolean(false));
        return returnValue;
    }
    
    [PBFunctionAttribute("getitemquantity", new string[] { "long", "string", "integer", "integer" }, PBModifier.PUBLIC, PBFunctionType.INSTANCE)]
    public new virtual PBString getitemquantity(PBLong row, PBString column, PBInt formatstyle, PBInt roundingstyle)
    {
        PBLong lQuantity = PBLong.DefaultValue;
        PBString returnValue = PBString.DefaultValue;
        // Column "1" is a computed pseudo-column rather than a field: available stock is physical
        // stock minus sales orders on the same row, so 50 physical and 20 on sales orders gives
        // 30.
        if ((bool)(column == new PBString("1")))
        {
            lQuantity = (PBLong)(this.getitemnumber(row, new PBString("stockbywarehouse_physicalstock")) - this.getitemnumber(row, new PBString("stockbywarehouse_salesorders")));
        }
        else
        {
            lQuantity = (PBLong)this.getitemnumber(row, column);
        }
        // The conversion uses row 1 of the product item object, and that product item is picked
        // from row 1 of this data store, whichever row is being read.
        returnValue = this.getproditemobject().convertdatabasequantity((PBLong)new PBInt(1), lQuantity, formatstyle, roundingstyle);
        return returnValue;
    }
    
    [PBFunctionAttribute("setitemquantity", new string[] { "long", "string", "string", "integer", "integer" }, PBModifier.PUBLIC, PBFunctionType.INSTANCE)]
    public new virtual PBLong setitemquantity(PBLong row, PBString column, PBString formattedquantity, PBInt formatstyle, PBInt roundingstyle)
    {
        PBLong lDbQuantity = PBLong.DefaultValue;
        PBString uomref = PBString.DefaultValue;
        // This reverses getitemquantity: the formatted string is turned into a database quantity
        // through the same product item, written to the given column and returned.
        lDbQuantity = this.getproditemobject().convertformattedquantity((PBLong)new PBInt(1), formattedquantity, formatstyle, roundingstyle);
        this.setitemnumber(row, column, (PBDouble)lDbQuantity);
        return lDbQuantity;
    }
    
    [PBFunctionAttribute("load", new string[] { "string", "string", "string" }, PBModifier.PUBLIC, PBFunctionType.INSTANCE)]
    public new virtual PBLong load(PBString operatingcompany, PBString proditem, PBString warehouse)
    {
        // The three keys are packed into a string array bounded 1 to 3 and widened to an unbounded
        // any array, in the order operating company, product, warehouse.
        return (PBLong)of_saferetrieve_1_1875022546_1583897533(this.ids_data, (PBUnboundedAnyArray)(PBArray)(new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] { 1, 3 }, false), new PBString[] { operatingcompany, proditem, warehouse })).ToUnbounded(typeof(PBAny)));
    }
    
    [PBFunctionAttribute("getproditemobject", new string[] {  }, PBModifier.PROTECTED, PBFunctionType.INSTANCE)]
    public new virtual c__n_comdata_proditem getproditemobject()
    {
        PBString replacestockref = PBString.DefaultValue;
        PBString opco = PBString.DefaultValue;
        // The operating company for the product item load comes from row 1.
        opco = this.getitem((PBLong)new PBInt(1), new PBString("stockbywarehouse_opco"));
        replacestockref = new PBString("");
        // The product item is created through the application's object factory on first use, or
        // whenever the held object is no longer valid.
        if ((bool)!PBSystemFunctions.IsValid((PBPowerObject)this.in_proditem_offline))
        {
            this.in_proditem_offline = this.getappobj().getobjectfactory().getproditem();
        }
        // When rows exist, the product item is reloaded only if it is empty or holds a different
        // product reference; otherwise the loaded one is reused.
        if ((bool)(this.rowcount() > (PBLong)new PBInt(0)))
        {
            replacestockref = this.getitem((PBLong)new PBInt(1), new PBString("stockbywarehouse_stockref"));
            if ((bool)(this.in_proditem_offline.rowcount() < (PBLong)new PBInt(1)))
            {
                this.in_proditem_offline.load(opco, replacestockref);
            }
            else if ((bool)(this.in_proditem_offline.getitem((PBLong)new PBInt(1), new PBString("proditem_prodref")) != replacestockref))
            {
                this.in_proditem_offline.load(opco, replacestockref);
            }
        }
        else
        {
            // When there are no rows, the product item is loaded with an empty product reference.
            this.in_proditem_offline.load(opco, new PBString(""));
        }
        return this.in_proditem_offline;
    }
    
    [PBEventAttribute("create")]
    public override void create()
    {
        base.create();
    }
    
    [PBEventAttribute("destroy")]
    public override void destroy()
    {
        base.destroy();
    }
    
    [PBEventAttribute("constructor")]
    [PBEventTokenAttribute((PBEventTokens)(PBEventTokens.CREATE | PBEventTokens.SETDATAOBJECT))]
    public override PBLong constructor()
    {
        PBLong returnValue = PBLong.DefaultValue;
        base.constructor();
        // This binds ids_data to the offline stock detail layout and sets stockbywarehouse as the
        // main table name after the base constructor has run.
        this.ids_data.DataObject = new PBString("d_detail_stockbywarehouse_offline");
        this.is_maintablename = new PBString("stockbywarehouse");
        return new PBLong(0);
    }
    
    // Copies the arguments into a fresh unbounded any array, forwards it to the data store's safe
    // retrieve, and returns that result unchanged.
    public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
    {
        PBArray frefs = new PBUnboundedAnyArray();
        frefs.AssignFrom(args);
        PBInt returnValue = this__object.of_saferetrieve_1_1875022546(frefs);
        return returnValue;
    }
    public c__n_intdata_stockbywarehouse() : 
            base()
    {
        this._init();
    }
    // An unbounded any array is unpacked into a new instance, which is returned only when
    // FromUnboundedAnyArray gives a value above zero and is null otherwise; any other value is
    // cast directly.
    public static explicit operator c__n_intdata_stockbywarehouse(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray unb = (PBUnboundedAnyArray)(PBArray)v.Value;
            c__n_intdata_stockbywarehouse ret = new c__n_intdata_stockbywarehouse();
            if (ret.FromUnboundedAnyArray(unb) > 0)
            {
                return ret;
            }
            return null;
        }
        else
        {
            return (c__n_intdata_stockbywarehouse)v.Value;
        }
    }
}
