/*
 * Serializable record of a paragraph's list membership: the list's ID and the paragraph's level,
 * filled from ListSerializationData and a Paragraph, or set through its properties.
 */
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.Lists;

namespace Telerik.WinForms.Documents.Model
{
	public class ListItemSerializationData
	{
		[XamlSerializable]
		public int ListID
		{
			get;
			set;
		}

		[XamlSerializable]
		public int ListLevel
		{
			get;
			set;
		}

		public ListItemSerializationData()
		{

		}

		public ListItemSerializationData(ListSerializationData list, Paragraph paragraph)
		{
			this.ListID = list.ID;
			this.ListLevel = paragraph.ListLevel;
		}
	}
}
