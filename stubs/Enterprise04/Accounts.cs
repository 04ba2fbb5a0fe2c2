// Stand-in for Exchequer's COM toolkit (Enterprise04): customer and supplier accounts (customers.json, suppliers.json),
// their addresses, discounts and balance history (worked out from the account's transactions).
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;

namespace Enterprise04
{
    /// <summary>
    /// Holds account, address, discount and quantity-break records as JSON-serialised properties,
    /// with toolkit-side members marked JsonIgnore so that only the data is stored. KeyOf chooses
    /// the index key: index 1 gives the company name, index 2 the alternate code, and any other
    /// index the account code. Discounts key on stock code, and breaks key on the from-quantity
    /// padded to nine integer and four decimal digits. Add and Update copy the ledger letter onto
    /// the new or edited record, and Validate reports error 30001 for a blank or whitespace code.
    /// The history re-sums the account's transactions on every read, rounded to two decimals.
    /// </summary>
    public class IAccount : Record
    {
        [JsonIgnore] internal string Ledger = "C";
        public string acCode { get; set; } = "";
        public string acAltCode { get; set; } = "";
        public string acCompany { get; set; } = "";
        public string acContact { get; set; } = "";
        public IAddress acAddress { get; set; } = new IAddress();
        public IAddress acDelAddress { get; set; } = new IAddress();
        public string acPostCode { get; set; } = "";
        public string acDeliveryPostCode { get; set; } = "";
        public string acPhone { get; set; } = "";
        public string acPhone2 { get; set; } = "";
        public string acFax { get; set; } = "";
        public string acEmailAddr { get; set; } = "";
        public string acAccType { get; set; } = "";
        public TAccountStatus acAccStatus { get; set; }
        public string acArea { get; set; } = "";
        public string acCostCentre { get; set; } = "";
        public string acDepartment { get; set; } = "";
        public string acLocation { get; set; } = "";
        public double acCreditLimit { get; set; }
        public int acCurrency { get; set; }
        public int acDefSettleDays { get; set; }
        public double acDefSettleDisc { get; set; }
        public double acDiscount { get; set; }
        public string acDiscountBand { get; set; } = "";
        public bool acECMember { get; set; }
        public string acInvoiceTo { get; set; } = "";
        public int acPayTerms { get; set; }
        public int acSalesGL { get; set; }
        public string acSSDDeliveryTerms { get; set; } = "";
        public int acSSDModeOfTransport { get; set; }
        public string acUserDef1 { get; set; } = "";
        public string acUserDef2 { get; set; } = "";
        public string acUserDef3 { get; set; } = "";
        public string acUserDef4 { get; set; } = "";
        public string acVATCode { get; set; } = "";
        public string acVATRegNo { get; set; } = "";
        public List<IAccountDiscount2> Discounts { get; set; } = new List<IAccountDiscount2>();

        /// <summary>The delivery contact name (cdName of the toolkit's contact details).</summary>
        [JsonIgnore] public string cdName { get { return acContact; } }

        /// <summary>The account's key in the code index.</summary>
        [JsonIgnore] public string KeyString { get { return acCode; } }

        protected internal override string KeyOf(int index)
        {
            return index == 1 ? acCompany : index == 2 ? acAltCode : acCode;
        }

        public IAccount10 Add() { var r = NewRecord<IAccount10>(); r.Ledger = Ledger; return r; }
        public IAccount10 Update() { var r = EditCurrent<IAccount10>(); if (r != null) r.Ledger = Ledger; return r; }

        protected override int Validate()
        {
            if (string.IsNullOrWhiteSpace(acCode)) return Fail(30001, "Invalid account code");
            return 0;
        }

        [JsonIgnore] public IAccountHistory acHistory { get { return Child("history", () => new IAccountHistory(this)); } }

        [JsonIgnore] public IAccountDiscount2 acDiscounts
        {
            get { return Child("discounts", () => ChildRecord.Over<IAccountDiscount2>((mode == 0 && current != null ? (IAccount)current : this).Discounts, this)); }
        }
    }

    public class IAccount3 : IAccount { }

    /// <summary>A country of the setup's country list.</summary>
    public class ICountryDetails
    {
        public string cdCode2 { get; set; } = "";
        public string cdName { get; set; } = "";
    }
    public class IAccount10 : IAccount3 { }

    /// <summary>An address: Lines(1) to Lines(5) are Street1, Street2, Town, County, PostCode.</summary>
    public class IAddress
    {
        public string[] Lines { get { return lines; } set { lines = Record.Lines(value, 6); } }
        string[] lines = Record.Lines(null, 6);
        public ICountryDetails Country { get; set; } = new ICountryDetails();
        [JsonIgnore] public string Street1 { get { return Lines[1]; } set { Lines[1] = value; } }
        [JsonIgnore] public string Street2 { get { return Lines[2]; } set { Lines[2] = value; } }
        [JsonIgnore] public string Town { get { return Lines[3]; } set { Lines[3] = value; } }
        [JsonIgnore] public string County { get { return Lines[4]; } set { Lines[4] = value; } }
        [JsonIgnore] public string PostCode { get { return Lines[5]; } set { Lines[5] = value; } }
    }

    /// <summary>
    /// An account's history for acYear (0 this year, -1 last year ...) and acPeriod (0 the current period, 1 to 99 that
    /// period, 100 + n the year to period n, -99 the whole year). Sales are the net of invoices less credits in that
    /// window; the balance is what the account owed at the window's end (invoices less credits, receipts and payments,
    /// VAT included; a supplier's is negative, the company's debt); committed is the net of its orders, signed the same way.
    /// </summary>
    public class IAccountHistory
    {
        readonly IAccount account;
        internal IAccountHistory(IAccount account) { this.account = account; }
        public int acPeriod { get; set; }
        public int acYear { get; set; }

        int Year { get { return account.toolkit.SystemSetup.ssCurrentYear + acYear; } }
        int FirstPeriod { get { return acPeriod >= 100 || acPeriod == -99 ? 1 : LastPeriod; } }
        int LastPeriod
        {
            get
            {
                if (acPeriod >= 100) return acPeriod - 100;
                if (acPeriod == -99) return 99;
                return acPeriod == 0 ? account.toolkit.SystemSetup.ssCurrentPeriod : acPeriod;
            }
        }

        IEnumerable<ITransaction10> Own()
        {
            return account.toolkit.Transactions.Where(t => Record.CompareKeys(t.thAcCode, account.acCode) == 0);
        }

        public double acSales
        {
            get
            {
                return Math.Round(Own().Where(t => (t.IsInvoice || t.IsCredit) && t.Year == Year && t.Period >= FirstPeriod && t.Period <= LastPeriod)
                    .Sum(t => t.Sign * t.NetTotal), 2);
            }
        }

        public double acBalance
        {
            get
            {
                return Math.Round(Own().Where(t => !t.IsOrder && (t.Year < Year || (t.Year == Year && t.Period <= LastPeriod)))
                    .Sum(t => t.Sign * (t.NetTotal + t.VatTotal)), 2);
            }
        }

        public double acCommitted { get { return Math.Round(Own().Where(t => t.IsOrder).Sum(t => t.Sign * t.NetTotal), 2); } }
    }

    public class IAccountDiscount : ChildRecord
    {
        public string adStockCode { get; set; } = "";
        public TDiscountType adType { get; set; }
        public int adCurrency { get; set; }
        public double adPrice { get; set; }
        public string adPriceBand { get; set; } = "";
        public double adDiscPercent { get; set; }
        public double adDiscValue { get; set; }
        public double adMarkupMarginPercent { get; set; }
        public bool adUseEffectiveDates { get; set; }
        public string adDateEffectiveFrom { get; set; } = "";
        public string adDateEffectiveTo { get; set; } = "";
        public List<IQuantityBreak2> QtyBreaks { get; set; } = new List<IQuantityBreak2>();

        protected internal override string KeyOf(int index) { return adStockCode; }

        [JsonIgnore] public IStock7 adStockCodeI { get { return toolkit.FindStock(adStockCode); } }
        [JsonIgnore] public IQuantityBreak2 adQtyBreaks
        {
            get { return Child("breaks", () => Over<IQuantityBreak2>((current != null ? (IAccountDiscount)current : this).QtyBreaks, this)); }
        }
    }

    public class IAccountDiscount2 : IAccountDiscount { }

    public class IQuantityBreak : ChildRecord
    {
        public double qbQuantityFrom { get; set; }
        public double qbQuantityTo { get; set; }
        public TDiscountType qbType { get; set; }
        public int qbCurrency { get; set; }
        public double qbPrice { get; set; }
        public string qbPriceBand { get; set; } = "";
        public double qbDiscPercent { get; set; }
        public double qbDiscValue { get; set; }
        public double qbMarkupMarginPercent { get; set; }
        public bool qbUseEffectiveDates { get; set; }
        public string qbDateEffectiveFrom { get; set; } = "";
        public string qbDateEffectiveTo { get; set; } = "";

        protected internal override string KeyOf(int index) { return qbQuantityFrom.ToString("000000000.0000"); }
    }

    public class IQuantityBreak2 : IQuantityBreak { }
}
