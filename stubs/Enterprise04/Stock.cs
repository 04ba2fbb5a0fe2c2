// Stand-in for Exchequer's COM toolkit (Enterprise04): stock records (stock.json) with their sales bands, quantity
// breaks, locations, bill of materials, notes, serial/batch numbers and alternative (supplier) codes.
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;

namespace Enterprise04
{
    public class IStock : Record
    {
        public string stCode { get; set; } = "";
        /// <summary>Description lines stDesc(1) to stDesc(6).</summary>
        public string[] stDesc { get { return desc; } set { desc = Record.Lines(value, 7); } }
        string[] desc = Record.Lines(null, 7);
        public string stAltCode { get; set; } = "";
        public string stBarCode { get; set; } = "";
        public string stParentCode { get; set; } = "";
        public TStockType stType { get; set; } = TStockType.stTypeProduct;
        public int stFolioNum { get; set; }
        public double stCostPrice { get; set; }
        public int stCostPriceCur { get; set; }
        public int stPricingMethod { get; set; }
        public double stSalesUnits { get; set; } = 1;
        public double stPurchUnits { get; set; } = 1;
        public string stUnitOfSale { get; set; } = "";
        public string stUnitOfPurch { get; set; } = "";
        public string stUnitOfStock { get; set; } = "";
        public bool stShowQtyAsPacks { get; set; }
        public string stAnalysisCode { get; set; } = "";
        public int stBalSheetGL { get; set; }
        public int stCOSGL { get; set; }
        public int stPandLGL { get; set; }
        public int stSalesGL { get; set; }
        public int stWIPGL { get; set; }
        public int stPurchaseReturnGL { get; set; }
        public int stSalesReturnGL { get; set; }
        public int stWOPIssuedWIPGL { get; set; }
        public bool stBelowMinLevel { get; set; }
        public string stBinLocation { get; set; } = "";
        public string stCostCentre { get; set; } = "";
        public string stDepartment { get; set; } = "";
        public string stLocation { get; set; } = "";
        public int stDefaultLineType { get; set; }
        public string stImageFile { get; set; } = "";
        public string stInclusiveVATCode { get; set; } = "";
        public string stVATCode { get; set; } = "S";
        public int stManufacturerWarrantyLength { get; set; }
        public int stManufacturerWarrantyUnits { get; set; }
        public int stSalesWarrantyLength { get; set; }
        public int stSalesWarrantyUnits { get; set; }
        public string stOperator { get; set; } = "";
        public double stQtyMax { get; set; }
        public double stQtyMin { get; set; }
        public double stQtyInStock { get; set; }
        public double stQtyAllocated { get; set; }
        public double stQtyOnOrder { get; set; }
        [JsonIgnore] public double stQtyFree { get { return stQtyInStock - stQtyAllocated; } }
        public double stRestockCharge { get; set; }
        public int stRestockFlag { get; set; }
        public bool stShowKitOnPurchase { get; set; }
        public bool stShowKitOnSales { get; set; }
        public string stSupplier { get; set; } = "";
        public bool stSuppTemp { get; set; }
        public bool stUseForEbus { get; set; }
        public bool stUseKitPrice { get; set; }
        public string stUserField1 { get; set; } = "";
        public string stUserField2 { get; set; } = "";
        public string stUserField3 { get; set; } = "";
        public string stUserField4 { get; set; } = "";
        public bool stUsesBins { get; set; }
        public TStockValuationMethod stValuationMethod { get; set; }
        public int stWOPAssemblyDays { get; set; }
        public int stWOPAssemblyHours { get; set; }
        public int stWOPAssemblyMins { get; set; }
        public bool stWOPAutoCalcTime { get; set; }
        public double stWOPMinEconBuild { get; set; }
        public int stWOPRoLeadTime { get; set; }
        public bool stWebPrevCatalog { get; set; }
        public IStockReorder stReorder { get; set; } = new IStockReorder();
        public IStockIntrastat stIntrastat { get; set; } = new IStockIntrastat();
        /// <summary>Sales bands A to H.</summary>
        public Dictionary<string, IStockSalesBand> SalesBands { get; set; } = new Dictionary<string, IStockSalesBand>(StringComparer.OrdinalIgnoreCase);
        public List<IQuantityBreak2> QtyBreaks { get; set; } = new List<IQuantityBreak2>();
        public List<IStockLocation2> Locations { get; set; } = new List<IStockLocation2>();
        public List<IStockBOMComponent> Components { get; set; } = new List<IStockBOMComponent>();
        public List<INotes> Notes { get; set; } = new List<INotes>();
        public List<ISerialBatch3> SerialBatches { get; set; } = new List<ISerialBatch3>();
        public List<IAltStockCode2> AltCodes { get; set; } = new List<IAltStockCode2>();

        // The older spellings of the same fields.
        [JsonIgnore] public int PricingMethod { get { return stPricingMethod; } set { stPricingMethod = value; } }
        [JsonIgnore] public double SellUnits { get { return stSalesUnits; } set { stSalesUnits = value; } }
        [JsonIgnore] public double PurchUnits { get { return stPurchUnits; } set { stPurchUnits = value; } }
        [JsonIgnore] public string UnitOfSale { get { return stUnitOfSale; } set { stUnitOfSale = value; } }
        [JsonIgnore] public string UnitOfPurch { get { return stUnitOfPurch; } set { stUnitOfPurch = value; } }
        [JsonIgnore] public bool ShowQuantityAsPacks { get { return stShowQtyAsPacks; } set { stShowQtyAsPacks = value; } }

        protected internal override string KeyOf(int index) { return index == 1 ? stDesc[1] : stCode; }

        IStock Own { get { return mode == 0 && current != null ? (IStock)current : this; } }

        public IStock7 Add() { return NewRecord<IStock7>(); }
        public IStock7 Update() { return EditCurrent<IStock7>(); }

        protected override int Validate()
        {
            if (string.IsNullOrWhiteSpace(stCode)) return Fail(30001, "Invalid stock code");
            return 0;
        }

        public IStockSalesBand stSalesBands(object band)
        {
            string b = Convert.ToString(band).Trim();
            if (b.Length > 0 && char.IsDigit(b[0])) b = ((char)('A' + int.Parse(b) - 1)).ToString();
            IStockSalesBand s;
            if (!SalesBands.TryGetValue(b, out s)) { s = new IStockSalesBand(); SalesBands[b] = s; }
            return s;
        }

        [JsonIgnore] public IQuantityBreak2 stQtyBreaks { get { return Child("stQtyBreaks", () => ChildRecord.Over<IQuantityBreak2>(Own.QtyBreaks, this)); } }
        [JsonIgnore] public IStockLocation2 stLocationList { get { return Child("stLocationList", () => ChildRecord.Over<IStockLocation2>(Own.Locations, this)); } }
        [JsonIgnore] public INotes stNotes { get { return Child("stNotes", () => ChildRecord.Over<INotes>(Own.Notes, this)); } }
        [JsonIgnore] public ISerialBatch3 stSerialBatch { get { return Child("stSerialBatch", () => ChildRecord.Over<ISerialBatch3>(Own.SerialBatches, this)); } }
        [JsonIgnore] public IAltStockCode2 stAltStockCode { get { return Child("stAltStockCode", () => ChildRecord.Over<IAltStockCode2>(Own.AltCodes, this)); } }
        [JsonIgnore] public IStockBOMList stBillOfMaterials { get { return new IStockBOMList(this, Own.Components); } }
    }

    public class IStock2 : IStock { }
    public class IStock5 : IStock2 { }
    public class IStock7 : IStock5 { }

    public class IStockSalesBand
    {
        public double stPrice { get; set; }
        public int stCurrency { get; set; }
    }

    public class IStockReorder
    {
        public double stReorderPrice { get; set; }
        public int stReorderCur { get; set; }
    }

    public class IStockIntrastat
    {
        public double stSSDSalesUnitWeight { get; set; }
    }

    public class IStockLocation : ChildRecord
    {
        public string slLocationCode { get; set; } = "";
        public double slQtyInStock { get; set; }
        public double slQtyAllocated { get; set; }
        public double slQtyOnOrder { get; set; }
        public string slCostCentre { get; set; } = "";
        public string slDepartment { get; set; } = "";
        protected internal override string KeyOf(int index) { return slLocationCode; }
    }

    public class IStockLocation2 : IStockLocation { }

    public class IStockBOMComponent
    {
        public string StockCode { get; set; } = "";
        public double Quantity { get; set; } = 1;
        [JsonIgnore] internal Toolkit toolkit;
        [JsonIgnore] public string bmStockCode { get { return StockCode; } }
        [JsonIgnore] public double bmQuantityUsed { get { return Quantity; } }
    }

    /// <summary>A bill of materials: blComponent(1 .. blComponentCount).</summary>
    public class IStockBOMList
    {
        readonly IStock owner;
        readonly List<IStockBOMComponent> components;
        internal IStockBOMList(IStock owner, List<IStockBOMComponent> components) { this.owner = owner; this.components = components; }
        public int blComponentCount { get { return components.Count; } }
        public IStockBOMComponent blComponent(int index)
        {
            var c = components[index - 1];
            c.toolkit = owner.toolkit;
            return c;
        }
    }

    public class INotes : ChildRecord
    {
        public int ntLineNo { get; set; }
        public string ntText { get; set; } = "";
        public TNotesType ntType { get; set; }
        protected internal override string KeyOf(int index) { return ((int)ntType).ToString() + ntLineNo.ToString("D6"); }
        public INotes Add() { var n = NewRecord<INotes>(); n.persist = persist; n.ntLineNo = rows.Count + 1; return n; }
    }

    /// <summary>A serial or batch number of a stock item, with the documents that brought it in and sold it.</summary>
    public class ISerialBatch : ChildRecord
    {
        public string snSerialNo { get; set; } = "";
        public string snBatchNo { get; set; } = "";
        public int snType { get; set; }
        public string snUseByDate { get; set; } = "";
        public bool snSold { get; set; }
        public double snBatchQuantity { get; set; }
        public double snBatchQuantitySold { get; set; }
        public string snBinCode { get; set; } = "";
        public string snInDocRef { get; set; } = "";
        public int snInDocLine { get; set; }
        public string snInOrderRef { get; set; } = "";
        public int snInOrderLine { get; set; }
        public string snOutDocRef { get; set; } = "";
        public int snOutDocLine { get; set; }
        public string snOutOrderRef { get; set; } = "";
        public int snOutOrderLine { get; set; }
        protected internal override string KeyOf(int index) { return snSerialNo + snBatchNo; }
    }

    public class ISerialBatch3 : ISerialBatch { }

    public class IAltStockCode : ChildRecord
    {
        public string ascAltCode { get; set; } = "";
        public string ascAltDesc { get; set; } = "";
        public string ascAcCode { get; set; } = "";
        public double ascReorderPrice { get; set; }
        public int ascReorderCurrency { get; set; }
        public double ascReorderQty { get; set; }
        public bool ascUseReorderPrice { get; set; }
        public bool ascUseReorderQty { get; set; }
        protected internal override string KeyOf(int index) { return ascAltCode; }
    }

    public class IAltStockCode2 : IAltStockCode { }
}
