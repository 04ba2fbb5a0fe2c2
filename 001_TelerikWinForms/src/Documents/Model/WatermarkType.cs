namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// NoWatermark removes any watermark.
    /// </summary>
    public enum WatermarkType
    {
        NoWatermark,
        ImageWatermark,
        TextWatermark,
        // The name part of the code reads; the same as NoWatermark.
        None = NoWatermark,
    }
}
