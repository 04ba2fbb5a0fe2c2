namespace Telerik.WinForms.Documents.Lists
{
	public enum ListType
	{
		Bulleted,
		Numbered,
	}
}
