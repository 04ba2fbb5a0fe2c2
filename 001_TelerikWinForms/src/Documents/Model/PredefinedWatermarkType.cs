/*
 * Built-in watermark presets; each of the six texts comes as a rotated and a plain member, listed
 * in pairs.
 */
namespace Telerik.WinForms.Documents.Model
{
    public enum PredefinedWatermarkType
    {
        ConfidentialRotated,
        Confidential,
        DoNotCopyRotated,
        DoNotCopy,
        DraftRotated,
        Draft,
        SampleRotated,
        Sample,
        AsapRotated,
        Asap,
        UrgentRotated,
        Urgent,
    }
}
