namespace Telerik.WinForms.Documents.FormatProviders
{
    /// <summary>Compares the measures the OpenXML formats carry as doubles, with the layout's tolerance.</summary>
    internal static class OpenXmlNumberHelper
    {
        public static bool HasSameValue(double first, double second)
        {
            return DoubleUtil.AreClose(first, second);
        }
    }
}
