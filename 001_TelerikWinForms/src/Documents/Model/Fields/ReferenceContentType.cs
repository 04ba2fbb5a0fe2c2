/*
 * What a cross-reference shows: whole content, label and number, caption, page, or relative
 * position.
 */
namespace Telerik.WinForms.Documents.Model.Fields
{
    public enum ReferenceContentType
    {
        EntireContent,
        OnlyLabelAndNumber,
        OnlyCaption,
        PageNumber,
        RelativePosition
    }
}
