namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Import
{
	/// <summary>
	/// Handles one control word of the RTF being imported.
	/// </summary>
	public delegate void ControlTagHandler(RtfTag tag, RtfImportContext context);

	/// <summary>
	/// Handles a group by its destination; true lets the importer go on into the group's children.
	/// </summary>
	public delegate bool ControlGroupHandler(RtfGroup group, RtfImportContext context);
}
