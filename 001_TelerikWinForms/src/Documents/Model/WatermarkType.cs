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
    }
}
