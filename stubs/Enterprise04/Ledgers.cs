// Stand-in for Exchequer's COM toolkit (Enterprise04): cost centres and departments, general ledger codes, stock
// locations and job costing (jobs, job analyses, job types), each a JSON file in the data directory.
using Newtonsoft.Json;

namespace Enterprise04
{
    public class ICCDept : Record
    {
        public string cdCode { get; set; } = "";
        public string cdName { get; set; } = "";
        public bool cdInactive { get; set; }
        protected internal override string KeyOf(int index) { return index == 1 ? cdName : cdCode; }
    }

    public class ICCDept3 : ICCDept { }

    public class IGeneralLedger : Record
    {
        public int glCode { get; set; }
        public string glName { get; set; } = "";
        public TGeneralLedgerType glType { get; set; }
        public int glParent { get; set; }
        public int glCurrency { get; set; }
        public bool glInactive { get; set; }
        protected internal override string KeyOf(int index) { return index == 1 ? glName : glCode.ToString("D10"); }

        /// <summary>The code index key of a general ledger code.</summary>
        public string BuildCodeIndex(int code) { return code.ToString("D10"); }
    }

    public class IGeneralLedger2 : IGeneralLedger { }
    public class IGeneralLedger3 : IGeneralLedger2 { }

    public class ILocation : Record
    {
        public string loCode { get; set; } = "";
        public string loName { get; set; } = "";
        public bool loOverrideCCDept { get; set; }
        protected internal override string KeyOf(int index) { return loCode; }
    }

    public class ILocation2 : ILocation { }

    public class IJob : Record
    {
        public string jrCode { get; set; } = "";
        public string jrDesc { get; set; } = "";
        public string jrAcCode { get; set; } = "";
        public string jrAltCode { get; set; } = "";
        public int jrChargeType { get; set; }
        public bool jrCompleted { get; set; }
        public string jrContact { get; set; } = "";
        public string jrStartDate { get; set; } = "";
        public string jrEndDate { get; set; } = "";
        public string jrRevisedEndDate { get; set; } = "";
        public string jrJobType { get; set; } = "";
        public string jrManager { get; set; } = "";
        public string jrParent { get; set; } = "";
        public int jrQSCode { get; set; }
        public double jrQuotePrice { get; set; }
        public int jrQuotePriceCurr { get; set; }
        public string jrSORNumber { get; set; } = "";
        public int jrStatus { get; set; }
        public string jrType { get; set; } = "";
        public string jrUserField1 { get; set; } = "";
        public string jrUserField2 { get; set; } = "";
        public string jrUserField3 { get; set; } = "";
        public string jrUserField4 { get; set; } = "";
        public string jrUserField5 { get; set; } = "";
        public string jrUserField6 { get; set; } = "";
        public string jrUserField7 { get; set; } = "";
        public string jrUserField8 { get; set; } = "";
        public string jrUserField9 { get; set; } = "";
        public string jrUserField10 { get; set; } = "";
        protected internal override string KeyOf(int index) { return index == 1 ? jrDesc : jrCode; }

        public IJob7 Add() { return NewRecord<IJob7>(); }
        public IJob7 Update() { return EditCurrent<IJob7>(); }

        protected override int Validate()
        {
            if (string.IsNullOrWhiteSpace(jrCode)) return Fail(30001, "Invalid job code");
            return 0;
        }
    }

    public class IJob7 : IJob { }

    public class IJobAnalysis : Record
    {
        public string anCode { get; set; } = "";
        public string anDescription { get; set; } = "";
        public int anPandLGL { get; set; }
        public int anWIPGL { get; set; }
        public int anType { get; set; }
        public int anLineType { get; set; }
        protected internal override string KeyOf(int index) { return anCode; }
    }

    public class IJobAnalysis3 : IJobAnalysis { }

    public class IJobType : Record
    {
        public string jtCode { get; set; } = "";
        public string jtName { get; set; } = "";
        protected internal override string KeyOf(int index) { return jtCode; }
    }

    public class IJobType2 : IJobType { }
}
