// Stand-in for Exchequer's COM toolkit (Enterprise04): the enumerations 011 names, with each spelling it uses.
namespace Enterprise04
{
    public enum TToolkitStatus { tkStatusClosed = 0, tkStatusOpen = 1, tkStatus_Closed = 0, tkStatus_Open = 1 }
    public enum TAccountIndex { acIdxCode = 0, accIdxCode = 0, acIdxOurRef = 2 }
    public enum TAccountStatus { asActive = 0, asOpen = 0, acOpen = 0, asOnHold = 1, acOnHold = 1, asOnStop = 2, asClosed = 3, acClosed = 3, accClosed = 3, asInActive = 4, asDeleted = 5 }
    public enum TCCDeptIndex { CostCCIdx = 0, cdIdxCode = 0, cdIdxName = 1 }
    // As 011 reads them: 0 a new price (band + price), 1 a band discount percentage, 2/3 a mark-up, 4 quantity breaks, 5 a value off.
    public enum TDiscountType { dtNewPrice = 0, dtPriceBand = 1, dtMarkUp = 2, dtMarkUpM = 3, dtQtyBreak = 4, dtValue = 5 }
    public enum TDocTypes
    {
        dtSIN = 0, dtSRC = 1, dtSCR = 2, dtSJI = 3, dtSJC = 4, dtSRF = 5, dtSRI = 6, dtSQU = 7, dtSOR = 8, dtSDN = 9,
        dtPIN = 10, dtPPY = 11, dtPCR = 12, dtPJI = 13, dtPJC = 14, dtPRF = 15, dtPPI = 16, dtPQU = 17, dtPOR = 18, dtPDN = 19,
        iSIN = dtSIN, iSRF = dtSRF, iSRI = dtSRI, iSOR = dtSOR, iSDN = dtSDN,
    }
    public enum TEnterpriseCurrencyVersion { ciVersionNonMC = 0, ciVersionMultiCurrency = 1, ciVersionEuro = 2 }
    public enum TGeneralLedgerIndex { glIdxCode = 0, glIdxName = 1 }
    public enum TGeneralLedgerType { glProfitLoss = 0, glBalanceSheet = 1, glControl = 2, glCarryForward = 3, glHeading = 4 }
    public enum TJobIndex { JobIdxCode = 0, jrIdxCode = 0, jrIdxName = 1 }
    public enum TJobAnalysisIndex { anIdxCode = 0 }
    public enum TJobTypeIndex { jtIdxCode = 0 }
    public enum TLocationIndex { loIdxCode = 0 }
    public enum TMatchingSubType { mstMatchPayment = 0, maSOR = 1, mtSOR = 1 }
    public enum TNotesType { ntTypeGeneral = 0, ntTypeDated = 1 }
    public enum TSerialBatchIndex { sbIdxNoLineNo = 0 }
    public enum TStockIndex { stIdxCode = 0, stIdxDesc = 1 }
    public enum TStockType
    {
        stTypeGroup = 0, stTypeProduct = 1, stTypeDiscontinued = 2, stTypeBillOfMaterials = 3, stTypeDescription = 4,
        stGroup = 0, stProduct = 1, stDiscontinued = 2, stBillOfMaterials = 3, stDescription = 4,
    }
    public enum TStockValuationMethod { stFIFO = 0, stLIFO = 1, stAverage = 2, stLastCost = 3, stStandard = 4, stSerialNo = 5, stBatchNo = 6 }
    public enum TTransTotalsType
    {
        ttNetTotal = 0, ttNetValue = 0, ttTotalVAT = 1, ttBaseCoTotalNet = 2, ttBaseCoTotalVAT = 3, thTotLeft = 4, thSettleDiscTaken = 5,
    }
    public enum TTransactionIndex { thIdxOurRef = 0, thIdxFolio = 1, thIdxAccount = 2, thIdxYourRef = 3, thIdxLongYourRef = 4, thIdxRunNo = 5, thIdxNone = 6 }
}
