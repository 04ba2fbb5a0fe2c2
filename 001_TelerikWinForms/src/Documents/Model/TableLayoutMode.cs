/*
 * Table layout modes; FixedWidth and Autofit are aliases that share the values of Fixed and
 * AutoFit.
 */
namespace Telerik.WinForms.Documents.Model {                                                                               
    public enum TableLayoutMode {
        AutoFit,
        Fixed,
        FixedWidth = Fixed,
        Autofit = AutoFit
    }

}
