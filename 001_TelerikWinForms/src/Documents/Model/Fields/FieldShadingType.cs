namespace Telerik.WinForms.Documents.Model.Fields
{
	/// <summary>
	/// When fields are shown shaded: never, or automatically while the caret is in them.
	/// </summary>
	public enum FieldShadingType
	{
		Never,
		AutoShade,
	}
}
