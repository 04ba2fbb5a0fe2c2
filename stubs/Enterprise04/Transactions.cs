// Stand-in for Exchequer's COM toolkit (Enterprise04): transactions (transactions.json): headers, lines, notes and
// matching; totals and VAT worked out from the lines and the setup's VAT rates; a new transaction gets the next
// reference of its document type (SOR0000001 ...).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Newtonsoft.Json;

namespace Enterprise04
{
    public class ITransaction : Record
    {
        public string thOurRef { get; set; } = "";
        public string thYourRef { get; set; } = "";
        public string thLongYourRef { get; set; } = "";
        public TDocTypes thDocType { get; set; }
        public string thAcCode { get; set; } = "";
        public int thRunNo { get; set; }
        public int thFolioNum { get; set; }
        public string thTransDate { get; set; } = "";
        public string thDueDate { get; set; } = "";
        public int thPeriod { get; set; }
        public int thYear { get; set; }
        public int thCurrency { get; set; }
        public double thCompanyRate { get; set; }
        public double thDailyRate { get; set; }
        public string thAnalysisCode { get; set; } = "";
        public string thJobCode { get; set; } = "";
        public int thHoldFlag { get; set; }
        public IAddress thDelAddress { get; set; } = new IAddress();
        public string thDeliveryPostcode { get; set; } = "";
        public string thUserField1 { get; set; } = "";
        public string thUserField2 { get; set; } = "";
        public string thUserField3 { get; set; } = "";
        public string thUserField4 { get; set; } = "";
        public string thUserField5 { get; set; } = "";
        public string thUserField6 { get; set; } = "";
        public string thUserField7 { get; set; } = "";
        public string thUserField8 { get; set; } = "";
        public string thUserField9 { get; set; } = "";
        public string thUserField10 { get; set; } = "";
        public double thAmountPaid { get; set; }
        public double thSettleDiscTaken { get; set; }
        public List<ITransactionLine9> Lines { get; set; } = new List<ITransactionLine9>();
        public List<INotes> Notes { get; set; } = new List<INotes>();
        public List<IMatching> Matching { get; set; } = new List<IMatching>();

        protected internal override string KeyOf(int index)
        {
            switch (index)
            {
                case 2: return thAcCode;
                case 3: return thYourRef;
                case 4: return thLongYourRef;
                case 5: return thRunNo.ToString("D10", CultureInfo.InvariantCulture);
                case 6: return "";
                default: return thOurRef;
            }
        }

        public string BuildLongYourRefIndex(string yourRef) { return yourRef ?? ""; }
        /// <summary>The run-number key of a ledger (S or P).</summary>
        public string BuildRunNoIndex(int runNo, string ledger) { return BuildRunNoIndex(runNo); }

        ITransaction Own { get { return mode == 0 && current != null ? (ITransaction)current : this; } }

        internal bool IsPurchase { get { return thDocType >= TDocTypes.dtPIN; } }
        internal bool IsOrder { get { return thDocType == TDocTypes.dtSOR || thDocType == TDocTypes.dtPOR || thDocType == TDocTypes.dtSDN || thDocType == TDocTypes.dtPDN || thDocType == TDocTypes.dtSQU || thDocType == TDocTypes.dtPQU; } }
        internal bool IsInvoice { get { var t = thDocType; return t == TDocTypes.dtSIN || t == TDocTypes.dtSJI || t == TDocTypes.dtSRI || t == TDocTypes.dtPIN || t == TDocTypes.dtPJI || t == TDocTypes.dtPPI; } }
        internal bool IsCredit { get { var t = thDocType; return t == TDocTypes.dtSCR || t == TDocTypes.dtSJC || t == TDocTypes.dtSRF || t == TDocTypes.dtPCR || t == TDocTypes.dtPJC || t == TDocTypes.dtPRF; } }
        /// <summary>
        /// The document's sign on its account's balance: a sales invoice or order adds to what the customer owes (+1),
        /// credits and receipts reduce it; on a supplier's account the company's debt is a credit balance, so purchase
        /// invoices and orders count -1 and purchase credits and payments +1.
        /// </summary>
        internal int Sign { get { int sign = IsInvoice || IsOrder ? 1 : -1; return IsPurchase ? -sign : sign; } }
        internal int Year { get { return thYear != 0 ? thYear : thTransDate.Length >= 4 ? int.Parse(thTransDate.Substring(0, 4)) : 0; } }
        internal int Period { get { return thPeriod != 0 ? thPeriod : thTransDate.Length >= 6 ? int.Parse(thTransDate.Substring(4, 2)) : 0; } }
        internal double NetTotal { get { return Own.Lines.Sum(l => l.LineNet); } }
        internal double VatTotal { get { return Own.Lines.Sum(l => l.tlVATAmount); } }

        public ITransaction10 Add(TDocTypes docType)
        {
            var t = NewRecord<ITransaction10>();
            t.thDocType = docType;
            t.thTransDate = DateTime.Today.ToString("yyyyMMdd");
            t.thDueDate = t.thTransDate;
            return t;
        }

        public ITransaction10 Update() { return EditCurrent<ITransaction10>(); }

        protected override void ApplyDefaults()
        {
            var account = thAcCodeI;
            if (account == null) return;
            if (thCurrency == 0) thCurrency = account.acCurrency;
            if (thDelAddress.Lines.All(string.IsNullOrEmpty)) thDelAddress = account.acDelAddress;
        }

        protected override int Validate()
        {
            if (thAcCodeI == null && thDocType != TDocTypes.dtSRF) return Fail(30002, "Invalid account code " + thAcCode);
            if (mode == 1)
            {
                // The document type's dt name (SOR of dtSOR; its i alias iSOR would name it "OR").
                string prefix = Enum.GetNames(typeof(TDocTypes)).First(n => n.StartsWith("dt") && (TDocTypes)Enum.Parse(typeof(TDocTypes), n) == thDocType).Substring(2);
                int next = rows.Cast<ITransaction>().Where(t => t.thOurRef.StartsWith(prefix)).Select(t => int.Parse(t.thOurRef.Substring(3))).DefaultIfEmpty(0).Max() + 1;
                thOurRef = prefix + next.ToString("D7", CultureInfo.InvariantCulture);
                thFolioNum = rows.Cast<ITransaction>().Select(t => t.thFolioNum).DefaultIfEmpty(0).Max() + 1;
                int line = 0;
                foreach (var l in Lines) { l.tlLineNo = ++line; l.tlFolioNum = thFolioNum; }
            }
            return 0;
        }

        [JsonIgnore] public IAccount10 thAcCodeI { get { return toolkit.FindAccount(thAcCode, IsPurchase); } }
        [JsonIgnore] public ITransactionLines thLines { get { return new ITransactionLines(this, Own.Lines); } }
        [JsonIgnore] public INotes thNotes { get { return Child("thNotes", () => ChildRecord.Over<INotes>(Own.Notes, this)); } }
        [JsonIgnore] public IMatching thMatching { get { return Child("thMatching", () => ChildRecord.Over<IMatching>(Own.Matching, this)); } }

        /// <summary>
        /// Net, the VAT-inclusive total (ttTotalVAT, as 011's order import reads it: tax = it less net) and their
        /// base-currency values; what is left to pay; the settlement discount taken.
        /// </summary>
        public double thTotals(TTransTotalsType type)
        {
            double rate = thCompanyRate != 0 ? thCompanyRate : toolkit.SystemSetup.ssCurrency(thCurrency).scCompanyRate;
            if (rate == 0) rate = 1;
            switch (type)
            {
                case TTransTotalsType.ttTotalVAT: return Math.Round(NetTotal + VatTotal, 2);
                case TTransTotalsType.ttBaseCoTotalNet: return Math.Round(NetTotal / rate, 2);
                case TTransTotalsType.ttBaseCoTotalVAT: return Math.Round((NetTotal + VatTotal) / rate, 2);
                case TTransTotalsType.thTotLeft: return Math.Round(NetTotal + VatTotal - Own.thAmountPaid, 2);
                case TTransTotalsType.thSettleDiscTaken: return Own.thSettleDiscTaken;
                default: return Math.Round(NetTotal, 2);
            }
        }
    }

    public class ITransaction5 : ITransaction { }
    public class ITransaction6 : ITransaction5 { }
    public class ITransaction10 : ITransaction6 { }

    /// <summary>A transaction's lines: thLines(n) / thLine(n) from 1, thLineCount, Add for a new line.</summary>
    public class ITransactionLines : IEnumerable
    {
        readonly ITransaction owner;
        readonly List<ITransactionLine9> lines;
        internal ITransactionLines(ITransaction owner, List<ITransactionLine9> lines) { this.owner = owner; this.lines = lines; }

        public int thLineCount { get { return lines.Count; } }
        public ITransactionLine9 this[int index] { get { return thLine(index); } }

        public ITransactionLine9 thLine(int index)
        {
            var l = lines[index - 1];
            l.header = owner; l.toolkit = owner.toolkit;
            return l;
        }

        public ITransactionLine9 Add()
        {
            var l = new ITransactionLine9 { header = owner, toolkit = owner.toolkit, lines = lines, tlLineDate = owner.thTransDate, tlCurrency = owner.thCurrency };
            return l;
        }

        public IEnumerator GetEnumerator() { return lines.GetEnumerator(); }
    }

    public class ITransactionLine
    {
        [JsonIgnore] internal ITransaction header;
        [JsonIgnore] internal Toolkit toolkit;
        [JsonIgnore] internal List<ITransactionLine9> lines;

        public int tlLineNo { get; set; }
        public int tlFolioNum { get; set; }
        public string tlStockCode { get; set; } = "";
        public string tlDescr { get; set; } = "";
        public double tlQty { get; set; }
        public double tlQtyMul { get; set; } = 1;
        public double tlQtyDel { get; set; }
        public double tlQtyWOFF { get; set; }
        public double tlNetValue { get; set; }
        public double tlDiscount { get; set; }
        public string tlDiscFlag { get; set; } = "";
        public double tlVATAmount { get; set; }
        public string tlVATCode { get; set; } = "";
        public double tlCost { get; set; }
        public int tlCurrency { get; set; }
        public double tlCompanyRate { get; set; }
        public double tlDailyRate { get; set; }
        public int tlGLCode { get; set; }
        public string tlCostCentre { get; set; } = "";
        public string tlDepartment { get; set; } = "";
        public string tlLocation { get; set; } = "";
        public string tlJobCode { get; set; } = "";
        public string tlAnalysisCode { get; set; } = "";
        public string tlLineDate { get; set; } = "";
        public int tlLineType { get; set; }
        public int tlBOMKitLink { get; set; }
        public bool tlPayment { get; set; }
        public string tlUserField1 { get; set; } = "";
        public string tlUserField2 { get; set; } = "";
        public string tlUserField3 { get; set; } = "";
        public string tlUserField4 { get; set; } = "";
        public string tlUserField5 { get; set; } = "";
        public string tlUserField6 { get; set; } = "";
        public string tlUserField7 { get; set; } = "";
        public string tlUserField8 { get; set; } = "";
        public string tlUserField9 { get; set; } = "";
        public string tlUserField10 { get; set; } = "";
        public IPayLine tlAsPayLine { get; set; } = new IPayLine();
        public ITransactionLineSerialBatch tlSerialBatch { get; set; } = new ITransactionLineSerialBatch();

        /// <summary>Quantity times unit net less the line discount (a percentage when tlDiscFlag is %).</summary>
        internal double LineNet
        {
            get
            {
                double gross = tlQty * tlQtyMul * tlNetValue;
                double disc = tlDiscFlag == "%" ? gross * tlDiscount : tlQty * tlDiscount;
                return Math.Round(gross - disc, 2, MidpointRounding.AwayFromZero);
            }
        }

        /// <summary>The line's value before VAT (its callers add the VAT): with or without its discount, less a settlement discount (a fraction).</summary>
        public double entLineTotal(bool applyDiscounts = false, double settleDisc = 0)
        {
            double total = applyDiscounts ? LineNet : Math.Round(tlQty * tlQtyMul * tlNetValue, 2, MidpointRounding.AwayFromZero);
            return Math.Round(total * (1 - settleDisc), 2, MidpointRounding.AwayFromZero);
        }

        [JsonIgnore] public IStock7 tlStockCodeI { get { return toolkit.FindStock(tlStockCode); } }

        /// <summary>VAT of the line at its VAT code's rate.</summary>
        public int CalcVATAmount()
        {
            double rate = toolkit.SystemSetup.ssVATRates(tlVATCode).svRate;
            tlVATAmount = Math.Round(LineNet * rate, 2, MidpointRounding.AwayFromZero);
            return 0;
        }

        /// <summary>Fills the line from its stock item: description, price (band A), cost, VAT code, GL code, location.</summary>
        public int ImportDefaults()
        {
            var stock = tlStockCodeI;
            if (stock == null) return 0;
            if (string.IsNullOrEmpty(tlDescr)) tlDescr = stock.stDesc[1];
            if (tlNetValue == 0) tlNetValue = stock.stSalesBands("A").stPrice;
            if (tlCost == 0) tlCost = stock.stCostPrice;
            if (string.IsNullOrEmpty(tlVATCode)) tlVATCode = stock.stVATCode;
            if (tlGLCode == 0) tlGLCode = header != null && header.IsPurchase ? stock.stCOSGL : stock.stSalesGL;
            if (string.IsNullOrEmpty(tlLocation)) tlLocation = stock.stLocation;
            if (string.IsNullOrEmpty(tlCostCentre)) tlCostCentre = stock.stCostCentre;
            if (string.IsNullOrEmpty(tlDepartment)) tlDepartment = stock.stDepartment;
            return 0;
        }

        /// <summary>Adds one line per bill-of-materials component after this (kit) line.</summary>
        public int ExplodeBOM()
        {
            var stock = tlStockCodeI;
            if (stock == null || lines == null) return 0;
            foreach (var c in stock.Components)
            {
                var l = new ITransactionLine9 { header = header, toolkit = toolkit, lines = lines, tlStockCode = c.StockCode, tlQty = c.Quantity * tlQty, tlBOMKitLink = tlFolioNum, tlLineDate = tlLineDate, tlLocation = tlLocation };
                l.ImportDefaults();
                l.tlNetValue = 0;
                l.Save();
            }
            return 0;
        }

        /// <summary>Adds the line to its transaction (saved with it).</summary>
        public int Save(bool lockRecord = false)
        {
            if (lines == null) return 30003;
            if (!lines.Contains(this)) { lines.Add((ITransactionLine9)this); tlLineNo = lines.Count; }
            return 0;
        }
    }

    public class ITransactionLine3 : ITransactionLine { }
    public class ITransactionLine4 : ITransactionLine3 { }
    public class ITransactionLine9 : ITransactionLine4 { }

    public class IPayLine
    {
        public double plAmount { get; set; }
        public string plChequeNo { get; set; } = "";
        public int plGLCode { get; set; }
    }

    public class ITransactionLineSerialBatch
    {
        public bool tlUsesSerialBatchNo { get; set; }
        public List<ISerialBatchDetails2> Used { get; set; } = new List<ISerialBatchDetails2>();
        [JsonIgnore] public int tlCount { get { return Used.Count; } }
        public ISerialBatchDetails2 tlUsedSerialBatch(int index) { return Used[index - 1]; }
    }

    public class ISerialBatchDetails : ISerialBatch { }
    public class ISerialBatchDetails2 : ISerialBatchDetails { }

    public class IMatching : ChildRecord
    {
        public string maPayRef { get; set; } = "";
        public string maDocYourRef { get; set; } = "";
        public TMatchingSubType maType { get; set; }
        /// <summary>Which matching is searched (011 asks for 1, the document's own); one list a transaction here.</summary>
        [JsonIgnore] public int maSearchType { get; set; }
        protected internal override string KeyOf(int index) { return maPayRef; }
    }
}
