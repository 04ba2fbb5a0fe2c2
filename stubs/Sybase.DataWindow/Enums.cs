// Stands in for DataWindow .NET (Sybase.DataWindow): the enumerations the suite uses.
namespace Sybase.DataWindow
{
    public enum DataBuffer { Primary = 0, Delete = 1, Filter = 2 }

    public enum RowStatus { NotModified = 0, DataModified = 1, New = 2, NewModified = 3 }

    public enum ItemStatus { NotModified = 0, DataModified = 1, New = 2, NewModified = 3 }

    /// <summary>Column data types. Holds both name sets the callers use (VB reads names without case).</summary>
    public enum DataType
    {
        Unknown = 0, Char, String, Number, Long, Real, Decimal, Date, DateType, DateTime, Time, Timestamp, ULong, Other,
        DateOnly, Double, LInt, UInt,
        StringTypeCode, DateTypeCode, LongTypeCode, DecimalTypeCode, DateTimeTypeCode, TimeTypeCode
    }

    public enum DbmsType { Odbc = 5, OleDb = 6 }

    public enum DataWindowStyle { TabularForm = 0, Grid = 1, Freeform = 2 }

    public enum FileSaveAsType { Excel = 0, Text = 1, CSV = 2, SYLK = 3, WKS = 4, WK1 = 5, DIF = 6, dBASE2 = 7, dBASE3 = 8, SQLInsert = 9, Clipboard = 10, PSReport = 11, WMF = 12, HTMLTable = 13, HTML40Table = 13, Excel5 = 14, XML = 15, XSLFO = 16, PDF = 17, Excel8 = 18, EMF = 19, XLSX = 20, XLSB = 21, XMLWithSchema = 22, HTML = 23 }

    public enum UpdateType { KeyColumnsOnly = 0, KeyAndUpdatable = 1, KeyAndModified = 2, KeyOnly = 0, KeyAndTimestamp = 2, KeySearchOnly = 0 }

    public enum BeginRetrieveAction { Continue = 0, CancelRetrieve = 1, Abort = 1, DontResetRows = 2 }

    public enum ItemChangedAction { Accept = 0, RejectChange = 1, RejectAndAllowFocusChange = 2, CancelChange = 1 }

    public enum DataWindowBorderStyle { None = 0, Fixed3D = 1, FixedSingle = 2 }

    public enum DataWindowScrollBars { None = 0, Horizontal = 1, Vertical = 2, Both = 3, AutoHorizontal = 4, AutoVertical = 5, AutoHorizontalVertical = 6, UserConfigurable = 7 }

    public enum Axis { X_Axis = 0, Y_Axis = 1, X = 0, Y = 1 }

    public enum BandType { Header = 0, Detail = 1, Summary = 2, Footer = 3, Group = 4, Unknown = 5 }
}
